using System; 
using System.Runtime.InteropServices; 

namespace Schnaps
{ 
	/// <summary>
	/// Some global window APIs
	/// </summary>
	public class Utils
	{
		// FormBorderStyle = None apps no longer responds to 
		// mouse button 'down press' events.  For that reason, you need to
		// support dragging the window yourself.  This value is constant
		// for all windows/platforms, so placed here...
		public const int HTCAPTION = 2; 


		// Need the following APIs for this demo
		[DllImport("coredll")]
		public static extern IntPtr DeleteObject (IntPtr hObj); 

		[DllImport("coredll")]
		public static extern int SetWindowRgn(IntPtr hWnd, IntPtr hRgn, int bRedraw);

		/// <summary>
		/// The combined result is written to hrgnDest, which may be one of the two sources.
		/// </summary>
		[DllImport("coredll")]
		public static extern int CombineRgn(IntPtr hrgnDest, IntPtr hrgnSrc1, 
			IntPtr hrgnSrc2, RgnMode fnCombineMode);

		[DllImport("coredll")]
		public static extern IntPtr CreateRectRgn(int nLeftRect, int nTopRect, 
											 int nRightRect, int nBottomRect);

		[DllImport("coredll")]
		public static extern IntPtr ExtCreateRegion(IntPtr lpXform, 
										 int nCount, int[] lpRgnData);

		[DllImport("coredll")]
		public static extern int GetRgnBox(IntPtr hrgn, out RECT rc);

		[DllImport("coredll")]
		public static extern bool PtInRegion(IntPtr hrgn, int X, int Y); 


		/// <summary>
		/// Reads the BMP header at fixed offsets: 10 pixel data offset, 18 width, 22 height, 28
		/// bits per pixel; the fields at 14 and 26 are skipped.
		/// </summary>
		public static BitmapData GetBitmapData(System.IO.Stream st)
		{
			BitmapData bd = new BitmapData();

			System.IO.BinaryReader sr = new System.IO.BinaryReader(st);

			// Do a minimal signature check
			sr.BaseStream.Seek(0, System.IO.SeekOrigin.Begin);

			// Only streams starting with "BM" are accepted; anything else throws
			// ArgumentException.
			if (sr.ReadByte() != (byte)'B' || sr.ReadByte() != (byte)'M')
				throw new ArgumentException("Invalid bitmap. Only BMP files are accepted.");

			sr.BaseStream.Seek(10, System.IO.SeekOrigin.Begin);

			// Offset into data stream to start if 
			bd.Start = sr.ReadInt32(); 

			// Skip the header...just read what we need
			sr.ReadInt32(); 
			bd.Width = sr.ReadInt32(); 
			bd.Height = sr.ReadInt32(); 
			sr.ReadInt16(); 
			bd.BitCount = sr.ReadInt16();

			sr.BaseStream.Seek(bd.Start, System.IO.SeekOrigin.Begin);

			// Lines in a bmp are padded to a multiple of 4 bytes,
			// so store the padded scanline length

			bd.scLine = (((bd.Width * (bd.BitCount >> 3)) + 3) >> 2) << 2;

			// Rows are padded to 4 bytes; 227 pixels at 24 bpp is 681 bytes, padded to 684, so
			// Data holds 684 * Height bytes. Below 8 bpp, BitCount >> 3 is 0 and scLine becomes 0.
			bd.Data = sr.ReadBytes(bd.scLine * bd.Height); 

			return bd;
		}
	} 

	/// <summary>
	/// Struct that contains all the information about a bitmap...
	/// </summary>
	public struct BitmapData
	{
		public int Width,		// width of the image in pixels.  I-aligned
			scLine,		// number of bytes in a single scanline (I-aligned)
			Height,		// height of the image in pixels
			Start,		// iOffs to start of pixel data...
			BitCount;	// bits per pixel (8 or 24)

		public byte [] Data;	// all the raw pixel data...I-aligned on each scanline...

		/// <summary>
		/// Gets a specific pixel value from bitmap
		/// </summary>
		/// <param name="x">x coordinate</param>
		/// <param name="y">y coordinate</param>
		/// <returns>Color or palette index of the point</returns>
		public int GetPixel(int x, int y)
		{
			// Only 8 and 24 bpp return a value; every other bit count throws.
			switch (BitCount)
			{
				// Only 8 and 24 bpp bitmaps are supported.
				case 1:
				case 4:
				case 16:
				case 32:
					throw new System.NotSupportedException("Bitmap must be 8, or 24 bpp");

				// Get the 8 bit value at this location...
				case 8:
					// Rows are read bottom-up, so with Height 155, y = 0 reads stored row 154; the
					// value is a palette index.
					return Data[(Height - y - 1) * scLine + x];

				// Assemble the rgb value from it's components and return...
				case 24:
				{
					int iOffset = (Height - y - 1) * scLine + (x * 3);
					// The first stored byte lands in bits 16-23; BMP stores blue, green, red, so
					// the result is 0xBBGGRR and the mask colour must use that order.
					return (Data[iOffset] << 16) + (Data[iOffset + 1] << 8)
					+ Data[iOffset + 2];
				}

				case 2:
					throw new System.NotSupportedException("Bitmap must be 8, or 24 bpp");

				default:
					throw new System.NotSupportedException("Bitmap must be 8, or 24 bpp");
			}
		} 
	}
} 
