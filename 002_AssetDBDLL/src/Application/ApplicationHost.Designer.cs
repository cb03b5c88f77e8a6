using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using Microsoft.VisualBasic.ApplicationServices;
using Microsoft.VisualBasic.CompilerServices;
namespace AssetDBDLL.Application
{
	[GeneratedCode("MyTemplate", "8.0.0.0")]
	[EditorBrowsable(EditorBrowsableState.Never)]
	internal class ApplicationHost : ApplicationBase
	{
		[DebuggerNonUserCode]
		public ApplicationHost()
		{
		}
	}
}
