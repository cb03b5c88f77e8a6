using System.Configuration;
namespace AssetDBDLL.My
{
	[global::System.ComponentModel.EditorBrowsable(global::System.ComponentModel.EditorBrowsableState.Advanced)]
	[global::System.CodeDom.Compiler.GeneratedCodeAttribute(
		"Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0")]
	internal sealed class MySettings : global::System.Configuration.ApplicationSettingsBase
	{
		private static MySettings defaultInstance = ((MySettings)(global::System.Configuration.ApplicationSettingsBase
			.Synchronized(new MySettings())));
		[global::System.Diagnostics.DebuggerNonUserCode]
		public MySettings()
		{
		}
		public static MySettings Default => defaultInstance;
	}
}
namespace AssetDBDLL.Shortcuts
{
	[global::Microsoft.VisualBasic.CompilerServices.StandardModule]
	[global::Microsoft.VisualBasic.HideModuleName]
	[global::System.Diagnostics.DebuggerNonUserCode]
	internal sealed class SettingsAccess
	{
		[global::System.ComponentModel.Design.HelpKeyword("My.Settings")]
		internal static global::AssetDBDLL.My.MySettings Settings => global::AssetDBDLL.My.MySettings.Default;
	}
}
