// Stand-in for SPInputMode, the SmartPhone helper that switches a text box's keypad input mode
// (EM_SETINPUTMODE through coredll on the device). A desktop keyboard has no keypad modes: the
// nearest plain work is the control's IME mode, which Numbers turns off.
using System.Windows.Forms;

public class SPInputMode
{
    public enum InputMode { Spell = 0, T9 = 1, Numbers = 2, Text = 3 }

    public static void SetInputMode(Control ctrl, InputMode mode)
    {
        ctrl.ImeMode = mode == InputMode.Numbers ? ImeMode.Disable : ImeMode.NoControl;
    }
}
