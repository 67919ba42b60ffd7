/*
 * Loads bitmaps by name, ignoring case, from the assembly's embedded SchnapsLibrary2.Images
 * resources through one shared static ResourceManager, and can also return a copy turned by 180
 * degrees.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;
using System.Resources;

namespace SchnapsLibrary2
{
    public class Resources
    {
        static ResourceManager rm = new ResourceManager("SchnapsLibrary2.Images", Assembly.GetExecutingAssembly());

        public Resources(){}

        public static Bitmap GetImage(String resourceName)
        {
            rm.IgnoreCase = true;
            return (Bitmap)rm.GetObject(resourceName);
        }
        public static Bitmap GetRotatedImage(String resourceName)
        {
            rm.IgnoreCase = true;
            Bitmap orig = (Bitmap)rm.GetObject(resourceName);

            Bitmap cloned = new Bitmap(orig.Width, orig.Height);

            int width = orig.Width;
            int height = orig.Height;

            for(int x=0;x<width;x++)
                for (int y = 0; y < height; y++)
                    cloned.SetPixel(x, y, orig.GetPixel(width - x - 1, height - y - 1));
            return cloned;
        }
    }
}
