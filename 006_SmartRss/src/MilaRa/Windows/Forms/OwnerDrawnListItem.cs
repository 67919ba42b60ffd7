using System.Drawing;

namespace MilaRa.Windows.Forms
{
    /// <summary>
    /// One row of an OwnerDrawnList: the object it shows and the size its MeasureItem gave it
    /// (Width 0 means not measured yet).
    /// </summary>
    public class OwnerDrawnListItem
    {
        public object Tag;
        public Font Font;
        public int Width;
        public int Height;
        public int Index;
        public int[] SubItemHeight;

        public OwnerDrawnListItem(object tag)
        {
            Tag = tag;
        }
    }
}
