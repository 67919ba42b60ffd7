/*
 * Shows the categories of Feeds2 as owner-drawn rows. AddCategories wraps each Category in a row,
 * using a bold font when the category has new items. MeasureItem and DrawItem override the sizing
 * and drawing of one row. Drawing shifts the icon and the text left by the horizontal scroll
 * value.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.Reflection;
using MilaRa.Windows.Forms;

namespace SmartRss
{
	/// <summary>
	/// Owner-drawn list of the categories: an icon for new items and "(new/total) name".
	/// </summary>
	public class CategoryView : OwnerDrawnList
	{
		private Feeds2 _feeds2;

		public CategoryView(Feeds2 feeds2)
		{
			_feeds2 = feeds2;
		}

		public void AddCategories()
		{
			CategoryCollection cats = _feeds2.Categories;
			// A new collection is built on each call, and each row's Tag is the Category that
			// MeasureItem and DrawItem cast back.
			OwnerDrawnListItemCollection list = new OwnerDrawnListItemCollection();
			for (int i = 0; i < cats.Count; i++)
			{
				OwnerDrawnListItem item = new OwnerDrawnListItem(cats[i]);
				item.Font = new Font(this.Font.Name, this.Font.Size, cats[i].NewItemCount > 0 ? FontStyle.Bold : FontStyle.Regular);
				list.Add(item);
			}
			this.AddItems(list);
		}

		public int FindIndexByCatName(string name)
		{
			// Searches the list's rows rather than Feeds2, so the index matches the display order;
			// it gives -1 when no row matches.
			for (int i = 0; i < Items.Count; i++)
			{
				if (((Category)Items[i].Tag).CategoryName == name)
				{
					return i;
				}
			}
			return -1;
		}

		private static string RowText(Category cat)
		{
			return "(" + cat.NewItemCount + "/" + cat.TotalItemCount + ") " + cat.CategoryName;
		}

		protected override void MeasureItem(object sender, MeasureItemEventArgs e)
		{
			OwnerDrawnListItem item = Items[e.Index];
			// Width 0 marks an unmeasured row, so the size is computed once and kept after a
			// resize. The width leaves 24 pixels for the icon column and room for the vertical
			// bar.
			if (item.Width == 0)
			{
				item.Width = this.ClientSize.Width - 24 - this.vs.Width;
				SizeF size = e.Graphics.MeasureString(RowText((Category)item.Tag), item.Font);
				// A text height of 16 or less becomes 19, leaving room for the 16-pixel icon drawn
				// 3 pixels down; for example, 14 gives 19 and 20 stays 20.
				item.Height = ((int)size.Height > 16) ? (int)size.Height : 19;
			}
		}

		protected override void DrawItem(object sender, DrawItemEventArgs e)
		{
			Rectangle r = e.Bounds;
			OwnerDrawnListItem item = Items[e.Index];
			Category cat = (Category)item.Tag;
			Color c = this.ForeColor;
			if (e.State == MilaRa.Windows.Forms.DrawItemState.Selected)
			{
				using (SolidBrush hl = new SolidBrush(SystemColors.Highlight))
					e.Graphics.FillRectangle(hl, new Rectangle(r.X, r.Y, this.ClientSize.Width, r.Height));
				c = CalcTextColor(SystemColors.Highlight);
			}
			string name = Helper.GetImageResourcePath(cat.NewItemCount > 0 ? "NewItem.bmp" : "NoNewItem.bmp");
			using (Bitmap bitmap = new Bitmap(Assembly.GetExecutingAssembly().GetManifestResourceStream(name)))
			using (ImageAttributes ia = new ImageAttributes())
			{
				// Magenta pixels of the bitmap are not drawn, so the row behind shows through.
				ia.SetColorKey(Color.Magenta, Color.Magenta);
				e.Graphics.DrawImage(bitmap, new Rectangle(r.Left + 3 - this.HScrollBar.Value, r.Top + 3, 16, 16), 0, 0, bitmap.Width, bitmap.Height, GraphicsUnit.Pixel, ia);
			}
			using (Brush b = new SolidBrush(c))
				e.Graphics.DrawString(Helper.ShortString(RowText(cat), e.Graphics, item.Font, item.Width), item.Font, b, new RectangleF(r.X + 24 - this.HScrollBar.Value, r.Top, item.Width, r.Height));
			using (Pen p = new Pen(Color.DarkGray))
				e.Graphics.DrawLine(p, 1, r.Bottom, this.ClientSize.Width - (this.VScrollBar.Visible ? this.VScrollBar.Width : 2), r.Bottom);
		}
	}
}
