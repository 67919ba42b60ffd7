// Stand-in for OpenNETCF.WindowsCE.Forms.InputModeEditor / InputMode: sets a phone keypad's input mode
// (T9, numbers, ...) for an edit control. A desktop keyboard types every character itself and has no
// such mode, so there is nothing to set.
using System.Windows.Forms;

namespace OpenNETCF.WindowsCE.Forms
{
	public enum InputMode { Spell, T9, Numbers, Text }

	public static class InputModeEditor
	{
		public static void SetInputMode(Control control, InputMode mode) { }
	}
}
