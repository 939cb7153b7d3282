// Stand-in for MainForm until MainForm.cs compiles (it needs the device SDK of the later font-device
// issue, which brings MainForm.cs into the build and deletes this file): only the trace switch that
// the helpers and dialogs read, declared as MainForm.cs declares it.
namespace TeldaDor
{
	public class MainForm
	{
		public static System.Diagnostics.TraceSwitch TrcSwitch = new System.Diagnostics.TraceSwitch("TraceLevelSwitch", "TeldaDor", "Info");
	}
}
