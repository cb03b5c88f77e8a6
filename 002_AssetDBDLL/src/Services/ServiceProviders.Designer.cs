using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.ApplicationServices;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic.MyServices;
using Microsoft.VisualBasic.MyServices.Internal;
#pragma warning disable 1591
using AssetDBDLL;
namespace AssetDBDLL.Services
{
	[StandardModule]
	[HideModuleName]
	[GeneratedCode("MyTemplate", "8.0.0.0")]
	internal sealed class ServiceProviders
	{
		private readonly static ThreadSafeObjectProvider<global::AssetDBDLL.Devices.ComputerHost> 
			computerProvider;
		private readonly static ThreadSafeObjectProvider<global::AssetDBDLL.Application.ApplicationHost> 
			applicationProvider;
		private readonly static ThreadSafeObjectProvider<global::Microsoft.VisualBasic.ApplicationServices.User> 
			userProvider;
		private readonly static ThreadSafeObjectProvider<WebServiceGroup> 
			webServicesProvider;
		[DebuggerHidden]
		static ServiceProviders()
		{
			computerProvider = 
				new ThreadSafeObjectProvider<global::AssetDBDLL.Devices.ComputerHost>();
			applicationProvider = 
				new ThreadSafeObjectProvider<global::AssetDBDLL.Application.ApplicationHost>();
			userProvider = 
				new ThreadSafeObjectProvider<global::Microsoft.VisualBasic.ApplicationServices.User>();
			webServicesProvider = 
				new ThreadSafeObjectProvider<WebServiceGroup>();
		}
		[HelpKeyword("My.Computer")]
		internal static global::AssetDBDLL.Devices.ComputerHost Computer
		{
			[DebuggerHidden]
			get
			{
				return computerProvider.GetInstance;
			}
		}
		[HelpKeyword("My.Application")]
		internal static global::AssetDBDLL.Application.ApplicationHost Application
		{
			[DebuggerHidden]
			get
			{
				return applicationProvider.GetInstance;
			}
		}
		[HelpKeyword("My.User")]
		internal static global::Microsoft.VisualBasic.ApplicationServices.User User
		{
			[DebuggerHidden]
			get
			{
				return userProvider.GetInstance;
			}
		}
		[HelpKeyword("My.WebServices")]
		internal static WebServiceGroup WebServices
		{
			[DebuggerHidden]
			get
			{
				return webServicesProvider.GetInstance;
			}
		}
		[EditorBrowsable(EditorBrowsableState.Never)]
		[ComVisible(false)]
		internal sealed class ThreadSafeObjectProvider<T>
			where T: new()
		{
			private readonly ContextValue<T> m_Context;
			internal T GetInstance
			{
				[DebuggerHidden]
				get
				{
					T m_Instance;

					m_Instance = m_Context.Value;
					if (m_Instance == null)
					{
						m_Instance = new T();
						m_Context.Value = m_Instance;
					}
					return m_Instance;
				}
			}
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden]
			public ThreadSafeObjectProvider()
			{
				m_Context = new ContextValue<T>();
			}
		}
		[MyGroupCollection
			("System.Web.Services.Protocols.SoapHttpClientProtocol", 
			"Create__Instance__", 
			"Dispose__Instance__", 
			"")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		internal sealed class WebServiceGroup
		{
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden]
			public WebServiceGroup()
			{
			}
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden]
			public override bool Equals(object o)
			{
				return base.Equals(RuntimeHelpers.GetObjectValue(o));
			}
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden]
			public override int GetHashCode()
			{
				return base.GetHashCode();
			}
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden]
			internal Type GetGroupType()
			{
				return typeof(WebServiceGroup);
			}
			[EditorBrowsable(EditorBrowsableState.Never)]
			[DebuggerHidden]
			public override string ToString()
			{
				return base.ToString();
			}
			[DebuggerHidden]
			private static T Create__Instance__<T>(T instance) where T: new()
			{
				return instance == null ? new T() : instance;
			}
			[DebuggerHidden]
			private void Dispose__Instance__<T>(ref T instance)
			{
				instance = default;
			}
		}
	}
}
#pragma warning restore 1591
