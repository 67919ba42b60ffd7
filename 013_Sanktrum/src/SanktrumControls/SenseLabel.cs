using System.Drawing;
using System.Windows.Forms;

namespace SanktrumControls
{
/// <summary>
/// Label that can be marked as selected; a selected label is drawn in the highlight colours.
/// </summary>
public class SenseLabel : Label
{
	private bool _selected;

	public bool Selected
	{
		get { return _selected; }
		set { _selected = value; Invalidate(); }
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		if (!_selected)
		{
			base.OnPaint(e);
			return;
		}
		e.Graphics.FillRectangle(SystemBrushes.Highlight, ClientRectangle);
		TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, SystemColors.HighlightText, TextFormatFlags.Left);
	}
}
}
