/*
 * Shows per-channel download progress as an owner-drawn list. AddChannelLinks adds one item per
 * link, with a Tag holding a ChannelRetrieveStatus that carries the title and a localized queued
 * message. MeasureItem sizes each item once to its wrapped title and message and stores both
 * heights in SubItemHeight. DrawItem reads those heights back to place a state icon, the title,
 * the message and a separator line.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Reflection;
using System.Drawing.Imaging;
using MilaRa.Windows.Forms;
using System.Resources;

namespace SmartRss
{
	public class RetrieveFeedsView : OwnerDrawnList
	{
		#region constructor

		~RetrieveFeedsView() 
		{
			// Each item holds its own font from AddChannelLinks; the font is released here along
			// with the status tag.
			for (int i = 0; i < items.Count; i++)
			{
				items[i].Font.Dispose();
				items[i].Tag = null;
			}
			items.Clear();
		}

		#endregion

		#region add channel links

		public void AddChannelLinks(ChannelLinkCollection channelLinks, string lang)
		{
			ResourceManager resManager = Helper.GetResManager();
			MilaRa.Windows.Forms.OwnerDrawnListItemCollection items = new OwnerDrawnListItemCollection();

			for (int i = 0; i < channelLinks.Count; i++)
			{
				ChannelLink channelLink = channelLinks[i];
				ChannelRetrieveStatus status = new ChannelRetrieveStatus();

				string s;
				// The message is looked up under "msgQueued." plus the language code; if that
				// resource is missing, the status keeps its default message.
				if((s = resManager.GetString("msgQueued." + lang)) != null)
				{
					status.Message = s;
				}
				status.Title = channelLink.Title;
				OwnerDrawnListItem oitem = new OwnerDrawnListItem(status);
				oitem.Font = new Font(this.Font.Name, this.Font.Size, FontStyle.Regular);
				items.Add(oitem);
			}

			AddItems(items);
		}
		#endregion

		#region override base methods

		protected override void MeasureItem(object sender, MilaRa.Windows.Forms.MeasureItemEventArgs e)
		{
			int itemIndex = e.Index;
			// A width of 0 marks an unmeasured item, so measuring runs once and the stored heights
			// are reused afterwards.
			if (Items[itemIndex].Width == 0)
			{
				Items[itemIndex].Width = ClientSize.Width - 24 - vs.Width;
				ChannelRetrieveStatus status = (ChannelRetrieveStatus) Items[itemIndex].Tag;

				SizeF szText = Helper.MeasureStringExtend(e.Graphics, status.Title, Items[itemIndex].Font,
					Items[itemIndex].Width);
				SizeF szMessage = Helper.MeasureStringExtend(e.Graphics, status.Message, Items[itemIndex].Font,
					Items[itemIndex].Width);
				int itemMessageHeight = (int) szMessage.Height;
				int itemTitleHeight = (int) szText.Height;
				Items[itemIndex].SubItemHeight = new int[2];
				Items[itemIndex].SubItemHeight[0] = itemTitleHeight;
				Items[itemIndex].SubItemHeight[1] = itemMessageHeight;
				// For example, a title wrapping to 28 pixels and a 14-pixel message give
				// SubItemHeight {28, 14} and a height of 42.
				Items[itemIndex].Height = itemMessageHeight + itemTitleHeight;
			}
		}

		protected override void DrawItem(object sender, MilaRa.Windows.Forms.DrawItemEventArgs e)
		{
			Rectangle rectBound = e.Bounds;
			Font font = this.Items[e.Index].Font;
			int itemWidth = this.Items[e.Index].Width;
			// MeasureItem must have filled SubItemHeight before the item is drawn.
			int itemTitleHeight = this.Items[e.Index].SubItemHeight[0];
			int itemMessageHeight = this.Items[e.Index].SubItemHeight[1];
			ChannelRetrieveStatus status = (ChannelRetrieveStatus) this.Items[e.Index].Tag;

			Color color;
			//draw background
			if (e.State == MilaRa.Windows.Forms.DrawItemState.Selected)
			{
				SolidBrush backBrush = new SolidBrush(SystemColors.Highlight);
				// The highlight spans the full client width, not just the item bounds.
				e.Graphics.FillRectangle(backBrush, new Rectangle(rectBound.X, rectBound.Y, 
					ClientSize.Width, rectBound.Height));
				color = CalcTextColor(SystemColors.Highlight);
				backBrush.Dispose();
			}
			else if (status.State == RetrieveState.Queued)
			{
				color = Color.DarkGray;
			}
			else
			{
				color = this.ForeColor;
			}

			Brush brush;
			//text brush
			brush = new SolidBrush(color);

			//draw icon
			string fileName;
			if (status.State == RetrieveState.Queued)
			{
				fileName = Helper.GetImageResourcePath("queued.bmp");
			}
			else if (status.State == RetrieveState.Retrieving)
			{
				fileName = Helper.GetImageResourcePath("retrieving.bmp");
			}
			else if (status.State == RetrieveState.Succeed)
			{
				fileName = Helper.GetImageResourcePath("check.bmp");
			}
			else
			{
				// Any other state shows the x icon.
				fileName = Helper.GetImageResourcePath("x.bmp");
			}
			
			Bitmap image = new Bitmap(Assembly.GetExecutingAssembly().GetManifestResourceStream(fileName));
			ImageAttributes imageAtt = new ImageAttributes();
			// Magenta pixels are drawn transparent.
			imageAtt.SetColorKey(Color.Magenta, Color.Magenta);
			// The icon and the text shift left by the horizontal scroll position.
			Rectangle rect = new Rectangle(rectBound.Left + 3 - HScrollBar.Value, rectBound.Top + 3, image.Width, image.Height);
			e.Graphics.DrawImage(image, rect, 0, 0, image.Width, image.Height, 
				GraphicsUnit.Pixel, imageAtt);
			
			RectangleF	rectDraw;

			//draw title
			rectDraw = new Rectangle(rectBound.X + image.Width + 8 - this.HScrollBar.Value, rectBound.Top, 
				itemWidth, itemTitleHeight);
			e.Graphics.DrawString(status.Title, font, brush, rectDraw);

			//draw status
			rectDraw = new Rectangle(rectBound.X + image.Width + 8 - this.HScrollBar.Value, 
				rectBound.Top + itemTitleHeight, itemWidth, itemMessageHeight);
			e.Graphics.DrawString(status.Message, font, brush, rectDraw);

			//draw down line
			Pen pen = new Pen(Color.DarkGray);
			// The separator runs along the item's bottom edge and stops at the vertical scroll bar
			// when it is visible, otherwise 2 pixels short of the right edge.
			e.Graphics.DrawLine(pen,
				1, rectBound.Top + rectBound.Height,
				this.ClientSize.Width - (this.VScrollBar.Visible ? this.VScrollBar.Width : 2), rectBound.Top + rectBound.Height);
			pen.Dispose();

			image.Dispose();
			brush.Dispose();
		}

		#endregion
	}
}
