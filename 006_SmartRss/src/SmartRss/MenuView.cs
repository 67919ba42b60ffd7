/*
 * Draws a menu of centered bold text entries on the owner-drawn list base. AddMenuItems gives each
 * string its own bold font, and MeasureItem sizes every item to 134 by 35 once. DrawItem paints a
 * button bitmap behind the selected entry before drawing its text, and the finalizer disposes the
 * per-item fonts.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Reflection;
using System.Drawing.Imaging;
using MilaRa.Windows.Forms;

namespace SmartRss
{
	public class MenuView : OwnerDrawnList
	{
		public MenuView()
		{
		}

		~MenuView()
		{
			for (int i = 0; i < items.Count; i++)
			{
				items[i].Font.Dispose();
			}
		}

		public void AddMenuItems(string[] menuText)
		{
			MilaRa.Windows.Forms.OwnerDrawnListItemCollection items = new OwnerDrawnListItemCollection();
			Font font = null;
			for (int i = 0; i < menuText.Length; i++)
			{
				// Each entry gets a new bold font, so the finalizer can dispose each one
				// individually.
				font = new Font(this.Font.Name, this.Font.Size, FontStyle.Bold);
				OwnerDrawnListItem tvi = new OwnerDrawnListItem(menuText[i]);
				tvi.Font = font;
				items.Add(tvi);
			}
			AddItems(items);
		}
	
		protected override void MeasureItem(object sender, MilaRa.Windows.Forms.MeasureItemEventArgs e)
		{
			int itemIndex = e.Index;
			// A width of 0 marks an unmeasured item, so the fixed size is assigned only once.
			if (this.Items[itemIndex].Width == 0)
			{
				this.Items[itemIndex].Width = 134;
				this.items[itemIndex].Height = 35;
			}
		}

		protected override void DrawItem(object sender, MilaRa.Windows.Forms.DrawItemEventArgs e)
		{
			Rectangle rectBound = e.Bounds;
			Font font = this.Items[e.Index].Font;
			Color color;
			if (e.State == MilaRa.Windows.Forms.DrawItemState.Selected)
			{
				color = CalcTextColor(SystemColors.Highlight);
			}
			else
			{
				color = Color.Gray;
			}
			Brush brush;
			brush = new SolidBrush(color);
			string menu = (string) this.Items[e.Index].Tag;
			
			
			string fileName;
			Bitmap image;
			ImageAttributes imageAtt;
			Rectangle rect;
			if (e.State == MilaRa.Windows.Forms.DrawItemState.Selected)
			{
				fileName = Helper.GetImageResourcePath("button.bmp");
				image = new Bitmap(Assembly.GetExecutingAssembly().GetManifestResourceStream(fileName));
				imageAtt = new ImageAttributes();
				// Magenta bitmap pixels are drawn transparent.
				imageAtt.SetColorKey(Color.Magenta, Color.Magenta);
				// The button is centered and starts 2 pixels below the item top; the text, 12
				// pixels down, falls inside it.
				rect = new Rectangle((ClientSize.Width - image.Width) / 2, rectBound.Top + 2, 
					image.Width, image.Height);
				e.Graphics.DrawImage(image, rect, 0, 0, image.Width, image.Height, 
					GraphicsUnit.Pixel, imageAtt);
				image.Dispose();
			}

			SizeF	szText = e.Graphics.MeasureString(menu, font);
			RectangleF	rectDraw = new Rectangle((ClientSize.Width - (int)szText.Width) / 2, rectBound.Top + 12, 
				(int)szText.Width, (int)szText.Height);
			e.Graphics.DrawString(menu, font, brush, rectDraw);

			brush.Dispose();
		}
	}
}
