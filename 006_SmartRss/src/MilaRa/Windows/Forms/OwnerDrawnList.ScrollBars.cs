using System;
using System.Windows.Forms;

namespace MilaRa.Windows.Forms
{
    /// <summary>
    /// Scroll bar half of OwnerDrawnList: lays out the bars from the rows the last paint could fit.
    /// </summary>
    public partial class OwnerDrawnList
    {
        private bool scrollHooked = false;

        /// <summary>
        /// Called at the end of OnPaint. vs.Maximum is the index of the last row and LargeChange the
        /// number of rows that fit, so OnKeyDown and DrawCount work in rows.
        /// </summary>
        protected void setupScrollBars()
        {
            if (!scrollHooked)
            {
                vs.ValueChanged += new EventHandler(scrollBar_ValueChanged);
                hs.ValueChanged += new EventHandler(scrollBar_ValueChanged);
                scrollHooked = true;
            }

            int w = this.ClientSize.Width;
            int h = this.ClientSize.Height;
            bool needV = topIndex > 0 || viewableItemCount < items.Count;
            int textWidth = w - (needV ? vs.Width : 0);
            bool needH = maxItemWidth > textWidth;

            vs.Minimum = 0;
            vs.Maximum = Math.Max(0, items.Count - 1);
            vs.LargeChange = Math.Max(1, viewableItemCount);
            if (vs.Visible != needV)
                vs.Visible = needV;
            vs.Bounds = new System.Drawing.Rectangle(w - vs.Width, 0, vs.Width, h - (needH ? hs.Height : 0));

            hs.Maximum = Math.Max(0, maxItemWidth - textWidth) + hs.LargeChange;
            if (hs.Visible != needH)
                hs.Visible = needH;
            if (!needH)
                hs.Value = 0;
            hs.Bounds = new System.Drawing.Rectangle(0, h - hs.Height, textWidth, hs.Height);

            viewableRect = new System.Drawing.Rectangle(0, 0, textWidth, h - (needH ? hs.Height : 0));
        }

        private void scrollBar_ValueChanged(object sender, EventArgs e)
        {
            this.Invalidate();
        }

        /// <summary>
        /// On the desktop the arrows are dialog keys; the list takes them itself so OnKeyDown sees
        /// them. An empty list leaves them to the form.
        /// </summary>
        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData)
            {
                case Keys.Up:
                case Keys.Down:
                case Keys.Left:
                case Keys.Right:
                    return items.Count > 0;
            }
            return base.IsInputKey(keyData);
        }
    }
}
