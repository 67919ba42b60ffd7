/*
 * Shows files and folders as owner-drawn rows, each with the file's associated icon followed by
 * its display name. Each row's Tag holds a FileListItem. MeasureItem must run for a row before
 * DrawItem, because it loads the icon onto that item and sizes the row, and DrawItem only paints
 * what was loaded there. Painting follows the horizontal scroll bar, so wide names can be scrolled
 * into view.
 */
using System;
using System.Drawing;

namespace MilaRa.Windows.Forms
{	
	public class FileList: OwnerDrawnList
    {
        /// <summary>
        /// Icon size in pixels. It is used to reserve space when measuring a row and to offset the
        /// text when drawing it.
        /// </summary>
        private int _iconWidth = 16;
        private int _iconHeight = 16;

        public FileList() 
		{
		}

        protected override void MeasureItem(object sender, MeasureItemEventArgs e) {
            int index = e.Index;
            // The row's Tag is cast straight to FileListItem, so every row added to this list must
            // carry one.
            FileListItem fileListItem = (FileListItem)this.Items[index].Tag;
            // 获取item关联的IconEx
            if (fileListItem.FileIcon == null) {
                // The icon is looked up once per item and kept on the FileListItem, so later
                // measurements reuse it.
                MilaRa.Drawing.IconEx iconEx = new MilaRa.Drawing.IconEx();
                Icon icon = iconEx.GetAssociagedIcon(fileListItem.FullPathName);   
                ((FileListItem)(this.Items[index].Tag)).FileIcon = icon;
            }

            // A width of zero marks a row that has not been sized yet. A nonzero width is kept as
            // it is, so a name changed later will not resize its row.
            if (this.Items[index].Width == 0)
            {
                SizeF extent = e.Graphics.MeasureString(fileListItem.FileName, Font);
                int fileNameWidth = (int)extent.Width + 1;
                int fileNameHeight = (int)extent.Height + 1;
                // Worked example: a name measured at 50.3 by 14.2 gives 51 by 15. The row is then
                // 16 + 4 + 51 = 71 wide and max(15, 16) = 16 high.
                this.Items[index].Width = _iconWidth + 4 + fileNameWidth;
                this.Items[index].Height = (fileNameHeight > _iconHeight ? fileNameHeight : _iconHeight);
            }
        }

        protected override void DrawItem(object sender, DrawItemEventArgs e) 
        {
            Rectangle rectangle = e.Bounds;
            Color color;
            if (e.State == DrawItemState.Selected) 
            {
                SolidBrush selectedBrush = new SolidBrush(System.Drawing.SystemColors.Highlight);
                // The highlight is filled across the whole client width, not just the item bounds,
                // so the selection bar reaches the right edge.
                e.Graphics.FillRectangle(selectedBrush, new Rectangle(rectangle.X, rectangle.Y, ClientSize.Width, rectangle.Height));
                // The text color is derived from the highlight color so the name stays readable on
                // the selection bar.
                color = base.CalcTextColor(System.Drawing.SystemColors.Highlight);
                selectedBrush.Dispose();
            }
            else
            {
                color = ForeColor;
            }			
            Brush itemPainter = new SolidBrush(color);
            FileListItem item = (FileListItem)Items[e.Index].Tag;
            // The icon sits 2 pixels in from the row's left edge and shifts left by the scroll
            // offset.
            e.Graphics.DrawIcon(item.FileIcon, rectangle.X + 2 - this.HScrollBar.Value, rectangle.Y);
            // The text starts past the icon and its 4-pixel gap, shifted by the same scroll offset
            // as the icon.
            rectangle.X = rectangle.X + _iconWidth + 4 - this.HScrollBar.Value;
            rectangle.Width = rectangle.Width - _iconWidth - 4;
            e.Graphics.DrawString(item.FileName, e.Font, itemPainter, rectangle);
            itemPainter.Dispose();
        }
	}
}
