/*
 * A multiline text box that treats Tab and Ctrl+D as input keys and raises an event on Ctrl+A
 * key-down while focused.
 */
using System;
using System.Windows.Forms;

public class SpecialTextbox : System.Windows.Forms.TextBox
{
	public delegate void CtrlAEventArgs();
	public event CtrlAEventArgs ctrl_a_pressed;
	public SpecialTextbox()
	{
		// A y of -30 puts the box above its parent's visible area.
		Location = new System.Drawing.Point(0, -30);
		Multiline = true;
	}
	protected override bool IsInputKey(Keys keyData)
	{
		if (keyData == Keys.Tab || keyData == (Keys.D | Keys.Control))
		{
			return true;
		}
		return base.IsInputKey(keyData);
	}
	protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
	{
		// Masking with KeyCode drops modifier bits from the key in WParam.
		Keys key = (Keys)(((int)msg.WParam) & Convert.ToInt32(Keys.KeyCode));
		// 0x100 is WM_KEYDOWN, and the equality check matches Control alone, so Ctrl+Shift+A falls
		// through.
		if (msg.Msg == 0x100 && key == Keys.A && ModifierKeys == Keys.Control && Focused)
		{
			ctrl_a_pressed?.Invoke();
			// Returning true marks the key handled, so base processing is skipped.
			return true;
		}
		return base.ProcessCmdKey(ref msg, keyData);
	}
}
