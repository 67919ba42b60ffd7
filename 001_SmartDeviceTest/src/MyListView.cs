using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace SmartDeviceTest
{
	/// <summary>
	/// The listing: one row per TVItem ("HH:MM title", a mark when it has info). Selecting a row
	/// makes it ViewForm.CurSel; Up/Down move the selection.
	/// </summary>
	public class MyListView : Control
	{
		public List<TVItem> Items = new List<TVItem>();
		private int selected = -1;
		private int top = 0;

		public MyListView()
		{
			this.BackColor = Color.White;
			this.SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.Selectable, true);
		}

		private int RowHeight
		{
			get { return this.Font.Height + 4; }
		}

		public int SelectedIndex
		{
			get { return selected; }
			set
			{
				selected = Math.Max(-1, Math.Min(value, Items.Count - 1));
				if (selected >= 0)
				{
					TVItem it = Items[selected];
					ViewForm vf = this.Parent as ViewForm;
					ViewForm.CurSel.Channel = vf != null ? vf.sCurChannel : null;
					ViewForm.CurSel.Time = it.Time;
					ViewForm.CurSel.Text = it.Prog;
					ViewForm.CurSel.fInfo = it.fInfo;
					EnsureVisible(selected);
				}
				Invalidate();
			}
		}

		/// <summary>
		/// Scrolls so the row is shown; an index past the end shows the last row.
		/// </summary>
		public void EnsureVisible(int index)
		{
			int rows = Math.Max(1, this.ClientSize.Height / RowHeight);
			index = Math.Max(0, Math.Min(index, Items.Count - 1));
			if (index < top) top = index;
			else if (index >= top + rows) top = index - rows + 1;
			Invalidate();
		}

		protected override bool IsInputKey(Keys keyData)
		{
			return keyData == Keys.Up || keyData == Keys.Down || base.IsInputKey(keyData);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Down && selected < Items.Count - 1) SelectedIndex = selected + 1;
			if (e.KeyCode == Keys.Up && selected > 0) SelectedIndex = selected - 1;
			base.OnKeyDown(e);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			this.Focus();
			int i = top + e.Y / RowHeight;
			if (i < Items.Count) SelectedIndex = i;
			base.OnMouseDown(e);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			int h = RowHeight;
			for (int i = top; i < Items.Count && (i - top) * h < this.ClientSize.Height; i++)
			{
				Rectangle row = new Rectangle(0, (i - top) * h, this.ClientSize.Width, h);
				bool sel = i == selected;
				if (sel) e.Graphics.FillRectangle(SystemBrushes.Highlight, row);
				Brush fore = sel ? SystemBrushes.HighlightText : SystemBrushes.WindowText;
				e.Graphics.DrawString(Items[i].ToString(), this.Font, fore, 2, row.Y + 2);
				// Programmes with more to read carry a mark at the right.
				if (Items[i].fInfo)
					e.Graphics.FillEllipse(sel ? Brushes.White : Brushes.SteelBlue, row.Right - h + 4, row.Y + 4, h - 8, h - 8);
			}
			base.OnPaint(e);
		}

		protected override void OnResize(EventArgs e)
		{
			Invalidate();
			base.OnResize(e);
		}
	}
}
