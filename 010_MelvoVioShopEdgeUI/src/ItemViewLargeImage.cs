using System;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using System.Net;
using System.Threading;

using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for ItemView
	/// </summary>
	public class ItemViewLargeImage : System.Windows.Forms.Form, IMessageFilter
	{
		private System.Windows.Forms.PictureBox pictureBoxLargeImage;
		private System.Windows.Forms.MenuItem menuItemOK;
		private System.Windows.Forms.MainMenu mainMenuViewLargeImage;
        private ProgressBarPanel progressBarPanel;
		private Uri largeImageUri;
		
		public ItemViewLargeImage(Uri uri)
		{
			// The panel is created and shown before InitializeComponent so something is on screen
			// while the form is still being built.
			progressBarPanel = new ProgressBarPanel(100, 10000);
			progressBarPanel.Bounds = new Rectangle(0, 0, 176, 220);
			progressBarPanel.Parent = this;
			progressBarPanel.Title = "Getting data from Amazon...";
			progressBarPanel.Visible = true;
			progressBarPanel.BringToFront();
			// Pumps pending messages so the panel paints before the rest of construction.
			ApplicationEx.DoEvents();

			InitializeComponent();

			this.Text = "ShopEdge";

			largeImageUri = uri;

			// Registers for the filtered messages, so WM_CLOSE and WM_HIBERNATE close this form.
			ApplicationEx.AddMessageHandler(this);
		}

		public bool PreFilterMessage(ref Microsoft.WindowsCE.Forms.Message m)
		{
			switch ((WindowMessage)m.Msg)
			{
				case WindowMessage.WM_CLOSE:
					this.Close();					
					break;
				case WindowMessage.WM_HIBERNATE:
					this.Close();
					break;
			}

			// Returning false lets the message continue to other handlers.
			return false;
		}

		protected override void Dispose( bool disposing )
		{
			if (disposing)
			{
				ApplicationEx.RemoveMessageHandler(this);
			}
			base.Dispose( disposing );
		}

#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.mainMenuViewLargeImage = new System.Windows.Forms.MainMenu();
			this.menuItemOK = new System.Windows.Forms.MenuItem();
			this.pictureBoxLargeImage = new System.Windows.Forms.PictureBox();
			
			this.mainMenuViewLargeImage.MenuItems.Add(this.menuItemOK);
			this.menuItemOK.Text = "Done";
			this.menuItemOK.Click += new System.EventHandler(this.OK_Click);
			
			this.pictureBoxLargeImage.Size = new System.Drawing.Size(176, 220);
			this.pictureBoxLargeImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			
			this.BackColor = Color.FromArgb(254, 246, 216);
			this.ClientSize = new System.Drawing.Size(170, 171);
			this.Controls.Add(this.pictureBoxLargeImage);
			this.Menu = this.mainMenuViewLargeImage;
			this.Text = "ShopEdge";
			this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.ItemViewLargeImage_KeyPress);
			this.Load += new System.EventHandler(this.ItemViewLargeImage_Load);	
		}
#endregion

		#region EventHandler

		/// <summary>
		/// Handler for key press event
		/// </summary>
		/// <param name="sender">An object representing the control that fired the event.</param>
		/// <param name="e">Event parameter</param>
		private void ItemViewLargeImage_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			try
			{
				if ( e.KeyChar == (char)Keys.Escape || e.KeyChar == (char)Keys.Enter )
				{
					this.Close();
				}		
			}
			catch ( Exception )
			{
				MessageBox.Show( Config.OperationErrorMessage, Config.ApplicationName );
			}
		}

		/// <summary>
		/// Handler for load event
		/// </summary>
		/// <param name="sender">An object representing the control that fired the event.</param>
		/// <param name="e">Event parameter</param>
		private void ItemViewLargeImage_Load(object sender, System.EventArgs e)
		{
			try
			{
				this.ShowProgressBar();
				// The download runs on a separate thread so the progress panel keeps animating
				// while the image loads.
				new Thread(new ThreadStart(this.DisplayImage)).Start();
			}
			catch ( Exception )
			{
				MessageBox.Show( Config.OperationErrorMessage, Config.ApplicationName );
			}
		}

		/// <summary>
		/// Handler for OK Click
		/// </summary>
		/// <param name="sender">An object representing the control that fired the event.</param>
		/// <param name="e">Event parameter</param>
		private void OK_Click(object sender, System.EventArgs e)
		{
			try
			{
				this.Close();
			}
			catch ( Exception )
			{
				MessageBox.Show( Config.OperationErrorMessage, Config.ApplicationName );
			}
		}

		#endregion

		/// <summary>
		/// Display large image
		/// </summary>
		private void DisplayImage()
		{
			DisplayImage(largeImageUri);
			// The panel and menu belong to the UI thread, so hiding must be marshalled through
			// Invoke after the download ends; a form closed meanwhile has nothing left to hide.
			try
			{
				this.Invoke(new EventHandler(this.HideProgressBar));
			}
			catch (InvalidOperationException)
			{
			}
		}

		/// <summary>
		/// Display large image
		/// </summary>
		/// <param name="uri">The image uri to be displayed</param>
		private void DisplayImage(Uri uri)
		{
			HttpWebResponse httpRes = null;
			try
			{
				HttpWebRequest httpReq = (HttpWebRequest) HttpWebRequest.Create(uri.ToString());
				httpRes=(HttpWebResponse) httpReq.GetResponse();
			
				if ( httpRes.StatusCode == HttpStatusCode.OK )
				{
					Bitmap image = new Bitmap(httpRes.GetResponseStream());

					// This runs on the worker thread started in the Load handler, so the picture
					// box is changed through Invoke on the UI thread.
					this.Invoke(new EventHandler(delegate(object sender, EventArgs e)
					{
					pictureBoxLargeImage.Image = image;

					// Width over height; e.g. a 300x200 image gives 1.5. The larger of this and
					// the screen ratio decides which side fills the form.
					double imageRatio = (double)(image.Width)/(double)(image.Height);
					double screenRatio = (double)(this.Width)/(double)(this.Height);

					// A wider image fills the form's width and is centred vertically; e.g. width
					// 176 and ratio 1.5 give height 117.
					if ( imageRatio > screenRatio )
					{
						pictureBoxLargeImage.Width = this.Width;
						pictureBoxLargeImage.Height = (int)(this.Width/(double)imageRatio);
						pictureBoxLargeImage.Location = new Point(0, (this.Height/2 - pictureBoxLargeImage.Height/2) );
					}
					else
					{
						// A taller or equal image fills the form's height and is centred
						// horizontally, so the aspect ratio is kept.
						pictureBoxLargeImage.Height = this.Height;
						pictureBoxLargeImage.Width = (int)(this.Height*imageRatio);
						pictureBoxLargeImage.Location = new Point(this.Width/2 - pictureBoxLargeImage.Width/2, 0);
					}
					}));
				}
			}
			catch
			{
			}
			finally
			{
				// Closed on every path, a picture that fails or a closed form included, so the
				// connection is freed.
				if ( httpRes != null )
				{
					httpRes.Close();
				}
			}
		}

		/// <summary>
		/// Show progress bar while this page is loading
		/// </summary>
		private void ShowProgressBar()
		{
			progressBarPanel.Visible = true;
			progressBarPanel.BringToFront();
			
			// Done stays disabled until HideProgressBar turns it back on.
			this.menuItemOK.Enabled = false;
			
			progressBarPanel.Start();

			Factoid fact = Factoids.GetFact();
			progressBarPanel.MessageTitle = fact.Title;
			progressBarPanel.MessageBody = fact.Fact;

			ApplicationEx.DoEvents();
		}

		/// <summary>
		/// Hide progress bar after this page is loaded
		/// </summary>
		/// <param name="sender">An object representing the control that fired the event.</param>
		/// <param name="e">Event Parameter</param>
		private void HideProgressBar(object sender, EventArgs e)
		{
			progressBarPanel.Stop();

			progressBarPanel.Visible = false;
			progressBarPanel.SendToBack();
			
			this.menuItemOK.Enabled = true;
			ApplicationEx.DoEvents();
		}
	}
}
