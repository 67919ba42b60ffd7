using System.Drawing;
using System.Windows.Forms;
using Sanktrum;
using Sanktrum.Shared;

namespace Sanktrum
{
/// <summary>
/// Castle build slot button, showing the unit's icon and remaining turns when pressed.
/// </summary>
public class BtnCastleBuild : SanktrumControls.BitmapButton
{
	private int _UnitType;
	public int UnitType
	{
		get { return _UnitType; }
		set { 
			_UnitType = value;
			Invalidate();
		}
	}

	private Font _font;
	public ushort x;
	public ushort y;
	public int UnitIndex; // для явной привязки к BuildInfo

	public BtnCastleBuild()
	{
		Image = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.btn_castle_build.gif"));
		_font = new Font("Verdana", 6.75f, FontStyle.Bold);
		_UnitType = -1;
		UnitIndex = -1; // none
		// Presses stay latched, so the slot remains down and keeps showing its unit.
		FixedClick = true;
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		base.OnPaint (e);

		// The icon and turns appear only while the button is held down, and only for a real unit
		// at or above UNIT_PEASANT.
		if (Down && _UnitType >= (int)TransmitTypes.Unit.Type.UNIT_PEASANT)
		{
			Graphics g = CreateGraphics();

			// UnitIndex picks the BuildInfo entry and must be set before the button is pressed; it
			// starts at -1.
			int UnitTurns = ShGui.BuildInfo[UnitIndex].UnitTurns;
			
			g.DrawImage(ShGui.pDrawFrm.Units[_UnitType], 
				new Rectangle(1, 1, 24, 24),
				new Rectangle(0, 0, 24, 24), GraphicsUnit.Pixel);
			g.DrawString(UnitTurns.ToString(), _font, new SolidBrush(Color.Black), new Rectangle(3, 16, 24, 8));
		}
	}
}
}
