using System;
using System.Drawing;
using System.Windows.Forms;

namespace SanktrumControls
{
/// <summary>
/// Button drawn from its image. Down is the pressed state: an ordinary button is down while it is held,
/// a FixedClick button latches and flips Down on each click. Down changes before MouseUp is raised, so
/// MouseUp handlers read the new state. Tag is an index kept as int.
/// </summary>
public class BitmapButton : Control
{
	private Image _image;
	private bool _down;
	private bool _fixedClick;

	public new int Tag;

	public Image Image
	{
		get { return _image; }
		set { _image = value; Invalidate(); }
	}

	public bool Down
	{
		get { return _down; }
		set { _down = value; Invalidate(); }
	}

	public bool FixedClick
	{
		get { return _fixedClick; }
		set { _fixedClick = value; }
	}

	protected override void OnMouseDown(MouseEventArgs e)
	{
		if (!_fixedClick && Enabled)
			Down = true;
		base.OnMouseDown(e);
	}

	protected override void OnMouseUp(MouseEventArgs e)
	{
		if (Enabled)
			Down = _fixedClick ? !_down : false;
		base.OnMouseUp(e);
	}

	protected override void OnEnabledChanged(EventArgs e)
	{
		Invalidate();
		base.OnEnabledChanged(e);
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		Graphics g = e.Graphics;
		if (_image == null)
		{
			g.Clear(BackColor);
			TextRenderer.DrawText(g, Text, Font, ClientRectangle, ForeColor);
		}
		else if (Enabled)
			g.DrawImage(_image, 0, 0, _image.Width, _image.Height);
		else
			ControlPaint.DrawImageDisabled(g, _image, 0, 0, BackColor);
		if (_down)
			ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.SunkenInner);
		base.OnPaint(e);
	}
}
}
