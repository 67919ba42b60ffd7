/*
 * Paints a scrollable list of variable-height rows by calling the overridable MeasureItem and
 * DrawItem hooks for each row. Rows are drawn into an off-screen bitmap, which is then copied to
 * the screen in one step. The vertical scrollbar's Value sets the first row painted, and painting
 * stops at the first row whose bottom would pass the client height. Arrow keys change the
 * selection and scroll through EnsureVisible, or move the horizontal scrollbar. Subclasses must
 * override both hooks, because the base versions throw and every paint that has items calls them.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace MilaRa.Windows.Forms
{

    /// <summary>
    /// A UserControl that implements owner-drawn rows with a vertical scrollbar.
    /// IMPORTANT: This control does not paint rows that are only partially 
    /// viewable. Rows are either fully viewable or not painted at all.
    /// </summary> 
    public partial class OwnerDrawnList : Control
    {

        /// <summary>
        /// Taken from a new VScrollBar's default width before it is parented, so it is the
        /// scrollbar's standard width.
        /// </summary>
        protected int scrollWidth;
        protected VScrollBar vs;
        protected HScrollBar hs;
        protected OwnerDrawnListItemCollection items;
        /// <summary>
        /// -1 means no row is selected; paintItem compares each index with this value to choose the
        /// Selected state.
        /// </summary>
        protected int selectedIndex = -1;
        protected int topIndex = 0;
        protected Rectangle viewableRect;
        protected int maxItemWidth = 0;
        protected int viewableItemCount = 0;
        protected int totalViewableItemHeight = 0;
        /// <summary>
        /// Created on first paint and replaced by OnResize, so its size follows the client area.
        /// </summary>
        protected Bitmap offScreen = null;

        public OwnerDrawnList()
        {
            vs = new VScrollBar();
            this.scrollWidth = vs.Width;
            vs.Parent = this;
            vs.Visible = false;
            // The vertical scrollbar counts rows, not pixels, so one arrow click moves one row;
            // EnsureVisible and DrawCount use its Value as a row index.
            vs.SmallChange = 1;

            hs = new HScrollBar();
            hs.Parent = this;
            hs.Visible = false;
            // The horizontal scrollbar counts pixels; the Left and Right keys move it by
            // LargeChange, 20 pixels per press.
            hs.SmallChange = 20;
            hs.LargeChange = 20;

            items = new OwnerDrawnListItemCollection();
        }

        protected override void Dispose(bool disposing)
        {
            if (OffScreen != null)
                OffScreen.Dispose();
            HScrollBar.Dispose();
            VScrollBar.Dispose();
            base.Dispose(disposing);
        }

        public OwnerDrawnListItemCollection Items
        {
            get { return items; }
            set { items = value; }
        }

        protected Bitmap OffScreen
        {
            get { return offScreen; }
            set { offScreen = value; }
        }

        protected VScrollBar VScrollBar
        {
            get { return vs; }
        }

        protected HScrollBar HScrollBar
        {
            get { return hs; }
        }

        public int SelectedIndex
        {
            get { return selectedIndex; }
            set
            {
                selectedIndex = value;

                // The event is raised on every assignment, even when the value does not change,
                // and ++ or -- in OnKeyDown raises it too.
                if (this.SelectedIndexChanged != null)
                    this.SelectedIndexChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Number of rows we are to draw when painting.
        /// </summary>
        protected int DrawCount
        {
            // Counts rows in scrollbar units, not pixels. With Maximum 9 and LargeChange 5, Value
            // 6 gives 6+5 > 9, so 9-6+1 = 4 rows (6 to 9); Value 2 gives 5.
            get
            {
                if (items.Count == 0)
                    return 0;

                if (vs.Value + vs.LargeChange > vs.Maximum)
                    return vs.Maximum - vs.Value + 1;

                return vs.LargeChange;
            }
        }

        /// <summary>
        /// The top-most item's index in the collection which is visible.
        /// </summary>
        public int TopIndex
        {
            get { return this.topIndex; }
            set { topIndex = value; }
        }

        /// <summary>
        /// Maximum row width. Updaed when each row is painted.
        /// </summary>
        public int MaxItemWidth
        {
            get { return this.maxItemWidth; }
            set { this.maxItemWidth = value; }
        }


        
        protected virtual void DrawItem(object sender, DrawItemEventArgs e)
        {
            // Both hooks throw unless a subclass overrides them, since paintItem calls each one
            // for every row it paints.
            throw new MissingMethodException("Need Override.");
        }

        protected virtual void MeasureItem(object sender, MeasureItemEventArgs e)
        {
            throw new MissingMethodException("Need Override.");
        }




        public event EventHandler SelectedIndexChanged;

        protected virtual void OnSelectedIndexChanged(EventArgs e)
        {
            if (this.SelectedIndexChanged != null)
                this.SelectedIndexChanged(this, e);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Down:
                    // The selection stops at the scrollbar's Maximum, so the scroll range has to
                    // match the last item index.
                    if (this.SelectedIndex < this.VScrollBar.Maximum)
                    {
                        this.EnsureVisible(++this.SelectedIndex);
                        this.Refresh();
                    }
                    return;
                case Keys.Up:
                    if (this.SelectedIndex > this.VScrollBar.Minimum)
                    {
                        this.EnsureVisible(--this.SelectedIndex);
                        this.Refresh();
                    }
                    return;
                case Keys.Left:
                    if (this.HScrollBar.Visible && this.hs.Value > 0)
                    {
                        // Clamped at 0 so a step smaller than LargeChange does not set a negative
                        // Value.
                        this.hs.Value = Math.Max(0, this.hs.Value - this.hs.LargeChange);
                        this.Refresh();
                    }
                    return;
                case Keys.Right:
                    // Moves right only while a full LargeChange step still fits under Maximum -
                    // LargeChange.
                    if (this.HScrollBar.Visible && this.hs.Value < (this.hs.Maximum - this.hs.LargeChange))
                    {
                        this.hs.Value += this.hs.LargeChange;
                        this.Refresh();
                    }
                    return;
            }

            base.OnKeyDown(e);
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            // If we aren't scrolled off the top where no VSCroll anywhere 
            // visible, topIndex needs to move with it.
            if (vs.Visible)
                this.topIndex = vs.Value;
            else
                this.topIndex = 0;

            // Created lazily because the client size may not be known when the constructor runs.
            if (offScreen == null)
                offScreen = new Bitmap(this.ClientSize.Width, this.ClientSize.Height);

            Graphics offScreenGraphicsDevice = Graphics.FromImage(offScreen);
            offScreenGraphicsDevice.Clear(this.BackColor);

            maxItemWidth = 0;
            viewableItemCount = 0;
            totalViewableItemHeight = 0;

            int i = 0;

            // Example: rows 20 px high, client height 70, topIndex 0. Rows 0 to 2 total 60; row 3
            // makes 80 > 70, so 20 is taken back and the loop breaks with i = 3, leaving
            // viewableItemCount 3.
            for (i = topIndex; i < items.Count; i++)
            {
                paintItem(offScreenGraphicsDevice, i);

                // The width and height are read after paintItem, which runs MeasureItem for this
                // row first.
                if (maxItemWidth < this.Items[i].Width)
                    maxItemWidth = this.Items[i].Width;

                this.totalViewableItemHeight += this.Items[i].Height;

                // Exits loop when we have no room for the bottom of a row to be visible.
                if (this.totalViewableItemHeight > this.ClientSize.Height)
                {
                    // The overflowing row has already been drawn on the bitmap, but its height is
                    // not counted.
                    this.totalViewableItemHeight -= items[i].Height; // Just painted which didn't qualify.
                    break;
                }
            }

            // After a break, i is the row that did not fit; if the loop ran out, i is items.Count.
            // In both cases the difference counts only rows that fit fully.
            viewableItemCount = i - topIndex;

            // Called only after maxItemWidth, viewableItemCount and totalViewableItemHeight hold
            // the values from this pass.
            setupScrollBars();
            // Copies the viewableRect part of the bitmap to the control's top-left corner.
            e.Graphics.DrawImage(offScreen, 0, 0, this.viewableRect, GraphicsUnit.Pixel);

            offScreenGraphicsDevice.Dispose();
        }

        protected override void OnPaintBackground(PaintEventArgs paintg)
        {
            // Noop - we cannot depend on PaintBackground() ever firing, therefore
            // all code depends on Paint() event firing.
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            // The bitmap is replaced so it matches any non-empty client size.
            if (this.ClientSize.Width > 0 && this.ClientSize.Height > 0)
                offScreen = new Bitmap(this.ClientSize.Width, this.ClientSize.Height);
        }

        /// <summary>
        /// Scrolls as little as possible. Example: Value 3 and DrawCount 5 show rows 3 to 7; index
        /// 9 sets Value to 9-5+1 = 5, showing 5 to 9, and index 1 sets Value to 1 so it becomes the
        /// top row.
        /// </summary>
        public void EnsureVisible(int index)
        {
            if (index < vs.Value)
            {
                vs.Value = index;
                return;
            }

            if (index >= vs.Value + this.DrawCount)
                vs.Value = index - DrawCount + 1;
        }

        protected Color CalcTextColor(Color backgroundColor)
        {
            // Color.Empty has zero channels and would give White, so it is mapped to Black first.
            if (backgroundColor.Equals(Color.Empty))
                return Color.Black;

            else
            {
                // Example: (100,100,100) sums to 300 > 256, giving Black; (0,0,128) sums to 128,
                // giving White.
                int additiveColor = backgroundColor.R + backgroundColor.G + backgroundColor.B;

                if (additiveColor > 256)
                    return Color.Black;
                else
                    return Color.White;
            }
        }

        public virtual void AddItems(OwnerDrawnListItemCollection items)
        {
            // Replaces the current rows; the items are copied one by one into the existing
            // collection rather than swapping the collection reference.
            this.items.Clear();

            for (int i = 0; i < items.Count; i++)
                this.items.Add(items[i]);
        }



        protected virtual void paintItem(Graphics graphics, int Index)
        {
            // Measuring happens before the rectangle is built, so the Width and Height read below
            // can come from MeasureItem.
            MeasureItemEventArgs mie = new MeasureItemEventArgs(graphics, Index);
            this.MeasureItem(this, mie);

            int itemTop = 0;

            // The row's top is the sum of the heights of the rows above it, starting at TopIndex.
            // Example: TopIndex 4 and Index 6 with heights 20 and 30 give itemTop 50. The work
            // grows with the row's distance from the top.
            for (int i = this.TopIndex; i < Index; i++)
                itemTop += this.Items[i].Height;

            Rectangle rect = new Rectangle(0, itemTop, this.Items[Index].Width, this.Items[Index].Height);

            DrawItemState dis;

            if (Index == this.selectedIndex)
                dis = DrawItemState.Selected;
            else
                dis = DrawItemState.None;

            DrawItemEventArgs drai = new DrawItemEventArgs(graphics, this.Font, rect, Index, dis);
            this.DrawItem(this, drai);
        }

    }
}
