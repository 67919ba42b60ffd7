// Stand-in for OpenNETCF.Windows.Forms.ButtonEx: an image button. It draws its image (the pressed image
// while the mouse is held on it) and, with BorderStyle.FixedSingle, a 1-pixel frame in BorderColor.
using System.Drawing;
using System.Windows.Forms;

namespace OpenNETCF.Windows.Forms
{
	public class ButtonEx : Control
	{
		Image pressedImage;
		BorderStyle borderStyle = BorderStyle.FixedSingle;
		Color borderColor = Color.Black;
		bool pressed;

		public ButtonEx()
		{
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
		}

		public Image BackgroundImagePressed
		{
			get { return pressedImage; }
			set { pressedImage = value; Invalidate(); }
		}

		public BorderStyle BorderStyle
		{
			get { return borderStyle; }
			set { borderStyle = value; Invalidate(); }
		}

		public Color BorderColor
		{
			get { return borderColor; }
			set { borderColor = value; Invalidate(); }
		}

		public OpenNETCF.Drawing.ContentAlignment ImageAlign { get; set; }

		/// <summary>When true, the colour of the image's top-left pixel is not drawn.</summary>
		public bool TransparentImage { get; set; }

		protected override void OnMouseDown(MouseEventArgs e)
		{
			pressed = true;
			Invalidate();
			base.OnMouseDown(e);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			pressed = false;
			Invalidate();
			base.OnMouseUp(e);
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
			using (SolidBrush brush = new SolidBrush(BackColor))
				e.Graphics.FillRectangle(brush, ClientRectangle);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Image image = pressed && pressedImage != null ? pressedImage : BackgroundImage;
			if (image != null)
			{
				// MiddleCenter, the only alignment there is.
				Rectangle dest = new Rectangle((Width - image.Width) / 2, (Height - image.Height) / 2, image.Width, image.Height);
				System.Drawing.Imaging.ImageAttributes attributes = new System.Drawing.Imaging.ImageAttributes();
				Bitmap bitmap = image as Bitmap;
				if (TransparentImage && bitmap != null)
					attributes.SetColorKey(bitmap.GetPixel(0, 0), bitmap.GetPixel(0, 0));
				e.Graphics.DrawImage(image, dest, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes);
			}
			if (borderStyle == BorderStyle.FixedSingle)
				using (Pen pen = new Pen(borderColor))
					e.Graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1);
			base.OnPaint(e);
		}
	}
}
