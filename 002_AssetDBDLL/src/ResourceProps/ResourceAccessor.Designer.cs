using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Resources;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
namespace AssetDBDLL.ResourceProps
{
	[HideModuleName]
	[DebuggerNonUserCode]
	[StandardModule]
	[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
	internal sealed class ResourceAccessor
	{
		private static System.Resources.ResourceManager resourceManager;
		private static CultureInfo resourceCulture;
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static ResourceManager Manager
		{
			get
			{
				if (object.ReferenceEquals(resourceManager, null))
				{
					var manager = new System.Resources.ResourceManager("AssetDBDLL.Resources", typeof(ResourceAccessor).Assembly);
					resourceManager = manager;
				}
				return resourceManager;
			}
		}
		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static CultureInfo Culture
		{
			get => resourceCulture;
			set => resourceCulture = value;
		}
	}
}
