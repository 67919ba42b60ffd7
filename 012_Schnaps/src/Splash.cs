using System;
using System.Drawing;
using System.ComponentModel; 
using System.Windows.Forms; 
using OpenNETCF.Windows.Forms; 
using System.Reflection; 

namespace Schnaps
{
	/// <summary>
	/// Summary description for Splash.
	/// </summary>
	public class Splash : Form
	{

		Shape shape = null;
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.Windows.Forms.Timer timer1;
		
		public Splash()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) => base.Dispose( disposing );

		#region Windows Form Designer Splash generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.timer1 = new System.Windows.Forms.Timer();
			// 
			// pictureBox1
			// 
			this.pictureBox1.Location = new Point(-1, -1);
			this.pictureBox1.Size = new Size(227, 155);
			// 
			// timer1
			// 
			this.timer1.Interval = 1000;
			this.timer1.Tick += new EventHandler(this.timer1_Tick);
			// 
			// Splash
			// 
			this.FormBorderStyle = FormBorderStyle.None;
			this.ClientSize = new Size(227, 155);
			this.Controls.Add(this.pictureBox1);
			this.StartPosition = FormStartPosition.Manual;
			this.Location = new Point(6, 82);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Text = @"Schnaps";
			this.Load += new EventHandler(this.Splash_Load);
		}
		#endregion

		// Called after the constructors, but before anything is shown
		private void Splash_Load(object sender, EventArgs e)
		{
			//load the background picture from the resources within the assembly and open
			System.IO.Stream resourceStream = Assembly.GetExecutingAssembly().GetManifestResourceStream("Schnaps.splash.bmp");
			// Pixels equal to 0x00FF00 are cut out; Shape seeks the stream back to the start, so
			// the Bitmap below can read it again.
			shape = new Shape(resourceStream, 0x00FF00); 
			pictureBox1.Image = new Bitmap(resourceStream);
			shape.Apply(this); 
			pictureBox1.Visible = true;
			// Paints the splash before the nested loop below takes over.
			Refresh();
			// Blocks until Form1 closes, then exits the whole application; the splash form is
			// passed to Form1's constructor.
			Application.Run(new Form1(this));
			ApplicationEx.Exit();


		}

		static void Main()
		{
			ApplicationEx.Run(new Splash());
		}

		private void timer1_Tick(object sender, EventArgs e)
		{
			timer1.Enabled = false;
		}
	}
} 
