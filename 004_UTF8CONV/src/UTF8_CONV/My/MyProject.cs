using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;

namespace UTF8_CONV.My
{
	[GeneratedCode("MyTemplate", "8.0.0.0")]
	[EditorBrowsable(EditorBrowsableState.Never)]
	internal static class MyProject
	{
		private static readonly MyApplication m_AppObjectProvider = new MyApplication();

		internal static MyApplication Application
		{
			[DebuggerHidden]
			get
			{
				return m_AppObjectProvider;
			}
		}
	}
}
