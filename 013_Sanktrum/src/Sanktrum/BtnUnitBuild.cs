using System.Drawing;
using System.Windows.Forms;
using Sanktrum;
using Sanktrum.Shared;

namespace Sanktrum
{
/// <summary>
/// Button offering a unit to build, showing its icon and cost.
/// </summary>
public class BtnUnitBuild : SanktrumControls.BitmapButton
{
	private int _UnitType;
	public int UnitType
	{
		get { return _UnitType; }
		set { 
			_UnitType = value;
			// Repaints so the icon and cost follow the new unit at once.
			Invalidate();
		}
	}

	private Font _font;

	// additional info
	public int UnitCost;
	public int UnitTurns;

	public BtnUnitBuild()
	{
		Image = new Bitmap(this.GetType().Module.Assembly.GetManifestResourceStream("SanktrumNET.pics.btn_unit_build.gif"));
		_font = new Font("Times New Romans", 7, FontStyle.Bold);
		_UnitType = -1;
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		base.OnPaint (e);

		// Draws only while enabled and only for a real unit: any value below UNIT_PEASANT, including
		// -1, leaves the plain button image.
		if (Enabled && _UnitType >= (int)TransmitTypes.Unit.Type.UNIT_PEASANT)
		{
			Graphics g = CreateGraphics();
			g.DrawImage(ShGui.pDrawFrm.Units[_UnitType], 
				new Rectangle(3, 3, 24, 24),
				new Rectangle(0, 0, 24, 24), GraphicsUnit.Pixel);
			g.DrawString(UnitCost.ToString(), _font, new SolidBrush(Color.White), 31, 17);
		}
	}
}
}
