using System; 
using System.IO; 
using System.Windows.Forms; 
using OpenNETCF.Win32; 

namespace Schnaps
{
	/// <summary>
	/// The Basis class is used to help create non rectangular windows.
	/// </summary>
	public class Shape: IDisposable
	{
		// The region for shaping the form...
		private IntPtr m_hRgn; 

		public IntPtr Region { get { return m_hRgn; } }

        /// <summary>
        /// Creates a shape (used for window masking) from a monochrome BMP object...
        /// The transparent color is passed in as an indexed value to tell which color in
        /// the palette we should use as the mask indicator
        /// </summary>
        /// <param name="st">Color mask</param>
        /// <param name="color">Transpart mask color</param>
		public Shape(Stream st, int color) => RebuildRegion(st, color);

		// This is it.. The fun one...
		private void RebuildRegion(Stream st, int color)
		{
			// Destroy the existing one 
			if (m_hRgn != IntPtr.Zero)
				Utils.DeleteObject(m_hRgn);

			// x and y are offsets added to every rectangle; both stay zero, so the region uses the
			// bitmap's own pixel coordinates.
			int x = 0, y = 0; 

			if (st == null)
				throw new System.NullReferenceException(); 

			// GetBitmapData leaves the stream after the pixel data, so the seek below returns it
			// to the start for the caller to read again.
			BitmapData bd = Utils.GetBitmapData(st);

			// reset the stream position...
			st.Seek(0, SeekOrigin.Begin);

			// Loop through the rows, and start building up a region
			// of rectangles that fill all the non-transparant pixels
			for (int i = 0; i < bd.Height; i++)
			{
				// Each run of non-transparent pixels in a row becomes
				// a one pixel tall rectangle that is added to the region
				int iStart = 0; 

				int j = 0; 

				while (j < bd.Width)
				{
					// Get rid of the transparent pixels at the beginning...
					while (j < bd.Width && bd.GetPixel(j, i) == color)
						j++;

					// A row that ends in transparent pixels adds nothing more.
					if (j >= bd.Width)
						break; 

					// save off the x start point
					iStart = j; 

					// Get all the pixels until we run into a transparent pixel
					while (j < bd.Width && bd.GetPixel(j, i) != color)
						j++;

					// Is this the first time through?  Create a new region 
					if (m_hRgn == IntPtr.Zero)
					{
						// CreateRectRgn excludes the right and bottom edges; a run with iStart 3
						// and j 7 on row 5 gives the rectangle (2,4)-(6,5).
						m_hRgn = Utils.CreateRectRgn(x + iStart - 1, y + i - 1, x + j - 1, y + i);
					}
					// Add the 1 pix tall region to the current one...
					else
					{
						IntPtr tmp = Utils.CreateRectRgn(x + iStart - 1, y + i - 1, x + j - 1, y + i);
						// The result goes back into m_hRgn, which is also a source; tmp is no
						// longer needed afterwards and is deleted.
						Utils.CombineRgn(m_hRgn, m_hRgn, tmp, RgnMode.RGN_OR); 
						Utils.DeleteObject(tmp); 
					}
				} // while 
			} // for 
		} 

		/// <summary>
		/// Used to actually apply this region to the indicated window.
		/// </summary>
		/// <param name="ctrl">Control to apply region</param>
		public void Apply(Control ctrl)
		{
			// Get the HWND of the form...
			if (ctrl == null)	
				throw new ArgumentException();
			
			// Taking the capture makes the control's window the capture window, so GetCapture
			// returns its handle; capture is released once the handle is read.
			ctrl.Capture = true;
	
			IntPtr hForm = Win32Window.GetCapture();

			// Zero means no window holds the capture, so there is no handle to shape.
			if (hForm == IntPtr.Zero)
				throw new InvalidOperationException("Could not obtain HWND of the given control");

			ctrl.Capture = false;
		
			// Set the form region (and disable it's ability to redraw....this prevents flicker in PPC)
			Utils.SetWindowRgn(hForm, Region, 1);
			// The window now owns the region.
			m_hRgn = IntPtr.Zero;
		}

		public void Dispose()
		{
			if (m_hRgn != IntPtr.Zero)
				Utils.DeleteObject(m_hRgn);
			m_hRgn = IntPtr.Zero;
		}
    } 
} 
