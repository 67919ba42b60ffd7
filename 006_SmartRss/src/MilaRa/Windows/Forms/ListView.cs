using System.Windows.Forms;

namespace MilaRa.Windows.Forms
{
	public delegate void DrawItemEventHandler(object sender, DrawItemEventArgs e);
	public delegate void MeasureItemEventHandler(object sender, MeasureItemEventArgs e);

	/// <summary>
	/// Defines the state of the list view item
	/// </summary>
	public enum DrawItemState
	{
		/// <summary>
		/// Bit values, so states combine, e.g. Selected | Focus = 0x11.
		/// </summary>
		None = 0,
		Selected = 0x1,
		Disabled = 0x4,
		Focus = 0x10
	}
	


}
