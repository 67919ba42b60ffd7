/*
 * Shows channel links in an owner-drawn list: AddFeeds builds one row per link, optionally limited
 * to one category, with a bold font for channels that have new items. MeasureItem sizes a row once
 * from its "(new/total) title" text, and DrawItem paints the selection, a status icon, an optional
 * podcast icon, the text and a separator line, with all of it shifted by the horizontal scroll
 * position.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;

using MilaRa.Windows.Forms;

namespace SmartRss
{
	public class FeedsView : OwnerDrawnList
	{
		/// <summary>
		/// Each row owns the Font that AddFeeds created for it, so the fonts are disposed here.
		/// </summary>
		~FeedsView()
		{
			for(int i = 0; i < items.Count; i ++)
			{
				items[i].Font.Dispose();
			}
		}
		bool _wrapText = false;
		public bool WrapText
		{
			get{ return _wrapText;}
			set{_wrapText = value;}
		}

		/// <summary>
		/// A null pCategory shows every link; otherwise only links whose Category matches exactly
		/// are shown.
		/// </summary>
		public void AddFeeds(ChannelLinkCollection feeds, string pCategory)
		{
			OwnerDrawnListItemCollection items = new OwnerDrawnListItemCollection();
			Font f;
			for(int i = 0; i < feeds.List.Count; i++)
			{
				ChannelLink channel = (ChannelLink)feeds.List[i];
				if(pCategory == null || channel.Category == pCategory)
				{
					if(channel.NewItemCount > 0)
					{
						// A new Font is created per row rather than shared, which is why the
						// finalizer disposes each row's font.
						f = new Font(this.Font.Name, this.Font.Size, FontStyle.Bold);
					}
					else
					{
						f = new Font(this.Font.Name, this.Font.Size, FontStyle.Regular);
					}

					OwnerDrawnListItem item = new OwnerDrawnListItem(channel);
					item.Font = f;
					items.Add(item);
				}
			}
			this.AddItems(items);
		}

		protected override void MeasureItem(object sender, MilaRa.Windows.Forms.MeasureItemEventArgs e)
		{
			int i  = e.Index;
			// Width 0 marks a row that has not been measured, so each row is sized only once and
			// keeps that size until it is rebuilt.
			if (Items[i].Width == 0) 
			{
				// The text width is the client width less 24 pixels and the width of vs.
				Items[i].Width = this.ClientSize.Width - 24 - this.vs.Width;
				ChannelLink channel = (ChannelLink)Items[i].Tag;
				string channelText = "(" + channel.NewItemCount + "/" + channel.TotalItemCount + ") " + channel.Title;

				if(_wrapText)
				{
					SizeF stringSize = Helper.MeasureStringExtend(e.Graphics, channelText, Items[i].Font, Items[i].Width);
					// Rows shorter than 17 pixels are raised to 19; for example, a measured height
					// of 15 gives 19, while a wrapped height of 32 stays 32.
					Items[i].Height = ((int)stringSize.Height > 16)? (int)stringSize.Height : 19;
				}
				else
				{
					SizeF stringSize = e.Graphics.MeasureString(channelText, Items[i].Font);
					Items[i].Height = ((int)stringSize.Height > 16)? (int)stringSize.Height : 19;
				}
			}
		}

		protected override void DrawItem(object sender, MilaRa.Windows.Forms.DrawItemEventArgs e)
		{
			Rectangle r = e.Bounds;
			Font f = Items[e.Index].Font;
			int w = Items[e.Index].Width;
			int h = Items[e.Index].Height;
			Color c;
			// The highlight is filled across the full client width, not just the item bounds, and
			// the text colour is then chosen against the highlight colour.
			if(e.State == MilaRa.Windows.Forms.DrawItemState.Selected)
			{
				SolidBrush dashBrush = new SolidBrush(SystemColors.Highlight);
				e.Graphics.FillRectangle(dashBrush, new Rectangle(r.X, r.Y, this.ClientSize.Width, r.Height));                
				c = CalcTextColor(SystemColors.Highlight);
				dashBrush.Dispose();
			}
			else
			{
				c = this.ForeColor;
			}
			Brush brush = new SolidBrush(c);

			ChannelLink channel = (ChannelLink)Items[e.Index].Tag;
			string bitmapFileName;
			if(channel.NewItemCount > 0)
			{
				bitmapFileName = Helper.GetImageResourcePath("NewItem.bmp");
			}
			else
			{
				bitmapFileName = Helper.GetImageResourcePath("NoNewItem.bmp");
			}
			// Icons come from embedded resources, with magenta treated as transparent by the
			// colour key.
			Bitmap bitmap = new Bitmap(Assembly.GetExecutingAssembly().GetManifestResourceStream(bitmapFileName));
			System.Drawing.Imaging.ImageAttributes imgAttr = new System.Drawing.Imaging.ImageAttributes();
			imgAttr.SetColorKey(Color.Magenta, Color.Magenta);
			// The icon sits 3 pixels in from the left and top and moves with horizontal scrolling.
			Rectangle rect = new Rectangle(r.Left + 3 - this.HScrollBar.Value, r.Top + 3, bitmap.Width, bitmap.Height);
			e.Graphics.DrawImage(bitmap, rect, 0, 0, bitmap.Width, bitmap.Height, GraphicsUnit.Pixel, imgAttr);
			int bitmapWidth = bitmap.Width;
			bitmap.Dispose();

			if(channel.PodcastShowCount > 0)
			{
				bitmap = new Bitmap(Assembly.GetExecutingAssembly().GetManifestResourceStream(Helper.GetImageResourcePath("audioSpeaker.bmp")));
				// The speaker icon is drawn in the same rectangle as the status icon, on top of
				// it.
				e.Graphics.DrawImage(bitmap, rect, 0, 0, bitmap.Width, bitmap.Height, GraphicsUnit.Pixel, imgAttr);
				bitmap.Dispose();
			}

			string channelText = "(" + channel.NewItemCount + "/" + channel.TotalItemCount + ") " + channel.Title;
			if(!_wrapText)
			{
				// Without wrapping, the text is shortened to fit the row width measured earlier.
				channelText = Helper.ShortString(channelText, e.Graphics, f, w);
			}
			// The text starts 8 pixels after the icon's width and uses the height computed in
			// MeasureItem.
			RectangleF stringRectangle = new Rectangle(r.X + bitmapWidth + 8 - this.HScrollBar.Value, r.Top, w, h);
			e.Graphics.DrawString(channelText, f, brush, stringRectangle);
			Pen grayPen = new Pen(Color.DarkGray);
			// The separator runs along the bottom of the row and stops short of the vertical
			// scrollbar when it is visible, otherwise 2 pixels from the right edge.
			e.Graphics.DrawLine(grayPen, 1, r.Top + r.Height, this.ClientSize.Width - (this.VScrollBar.Visible? this.VScrollBar.Width : 2), r.Top + r.Height);
			grayPen.Dispose();
			brush.Dispose();
		}
	}
}
