using System;
using System.Drawing;

namespace MilaRa.Windows.Forms
{
    /// <summary>
    /// Asks a subclass to size row Index (it sets the row's Width and Height).
    /// </summary>
    public class MeasureItemEventArgs : EventArgs
    {
        public readonly Graphics Graphics;
        public readonly int Index;

        public MeasureItemEventArgs(Graphics graphics, int index)
        {
            Graphics = graphics;
            Index = index;
        }
    }

    /// <summary>
    /// Asks a subclass to draw row Index inside Bounds.
    /// </summary>
    public class DrawItemEventArgs : EventArgs
    {
        public readonly Graphics Graphics;
        public readonly Font Font;
        public readonly Rectangle Bounds;
        public readonly int Index;
        public readonly DrawItemState State;

        public DrawItemEventArgs(Graphics graphics, Font font, Rectangle bounds, int index, DrawItemState state)
        {
            Graphics = graphics;
            Font = font;
            Bounds = bounds;
            Index = index;
            State = state;
        }
    }
}
