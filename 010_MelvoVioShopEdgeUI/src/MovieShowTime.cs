using System;
using System.Resources;
using System.Drawing;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using System.Text.RegularExpressions;

using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for MovieShowTime
	/// </summary>
	public class MovieShowTime : System.Windows.Forms.Form, IMessageFilter
	{
		private System.Windows.Forms.Label labelTitle;
		private System.Windows.Forms.TextBox textBoxZipCode;
		private System.Windows.Forms.MainMenu mainMenu;
		private System.Windows.Forms.MenuItem menuItemGo;
		private System.Windows.Forms.MenuItem menuItemCancel;
		private System.Windows.Forms.Label labelMessage;
		private System.Windows.Forms.Panel panelTop;
		private System.Windows.Forms.Label labelTop;
		private System.Windows.Forms.Panel panelBlackLine;
        private System.Windows.Forms.Panel panelMain;

		public MovieShowTime()
		{
			InitializeComponent();		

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

			// Returning false leaves the message for other handlers.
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
            this.panelMain = new System.Windows.Forms.Panel();
            this.panelBlackLine = new System.Windows.Forms.Panel();
            this.panelTop = new System.Windows.Forms.Panel();
            this.labelTop = new System.Windows.Forms.Label();
            this.labelMessage = new System.Windows.Forms.Label();
            this.textBoxZipCode = new System.Windows.Forms.TextBox();
            this.labelTitle = new System.Windows.Forms.Label();
            this.mainMenu = new System.Windows.Forms.MainMenu();
            this.menuItemGo = new System.Windows.Forms.MenuItem();
            this.menuItemCancel = new System.Windows.Forms.MenuItem();


            this.panelMain.BackColor = Color.FromArgb(254, 246, 216);
            this.panelMain.Controls.Add(this.panelBlackLine);
            this.panelMain.Controls.Add(this.panelTop);
            this.panelMain.Controls.Add(this.labelMessage);
            this.panelMain.Controls.Add(this.textBoxZipCode);
            this.panelMain.Controls.Add(this.labelTitle);
            this.panelMain.Size = new Size(176, 220);

            this.panelBlackLine.BackColor = Color.Black;
            this.panelBlackLine.Location = new Point(0, 22);
            this.panelBlackLine.Size = new Size(176, 1);

            this.panelTop.BackColor = Color.FromArgb(255, 204, 0);
            this.panelTop.Controls.Add(this.labelTop);
            this.panelTop.Size = new Size(176, 22);

            this.labelTop.Font = new Font("Nina", 9.75F, FontStyle.Bold);
            this.labelTop.Location = new Point(2, 4);
            this.labelTop.Size = new Size(188, 22);
            this.labelTop.Text = "Movie Showtimes in Your Area";

            this.labelMessage.Font = new Font("Nina", 9F, FontStyle.Regular);
            this.labelMessage.ForeColor = Color.Red;
            this.labelMessage.Location = new Point(2, 70);
            this.labelMessage.Size = new Size(172, 44);
            this.labelMessage.Text = "You have entered an invalid ZIP Code. Enter a valid ZIP Code. e.g. 98052";
            this.labelMessage.Visible = false;

            this.textBoxZipCode.Font = new Font("Nina", 9F, FontStyle.Regular);
            this.textBoxZipCode.Location = new System.Drawing.Point(95, 30);
            this.textBoxZipCode.MaxLength = 10;
            this.textBoxZipCode.Size = new System.Drawing.Size(70, 22);
            this.textBoxZipCode.Text = "Enter Zip Here";
            this.textBoxZipCode.KeyDown += new System.Windows.Forms.KeyEventHandler(this.TextBoxZipCode_KeyDown);

            this.labelTitle.Font = new Font("Nina", 9F, FontStyle.Bold);
            this.labelTitle.ForeColor = Color.FromArgb(153, 0, 0);
            this.labelTitle.Location = new Point(2, 32);
            this.labelTitle.Size = new Size(90, 22);
            this.labelTitle.Text = "Your ZIP Code:";

            this.mainMenu.MenuItems.Add(this.menuItemGo);
            this.mainMenu.MenuItems.Add(this.menuItemCancel);

            this.menuItemGo.Text = "Go";
            this.menuItemGo.Click += new System.EventHandler(this.MenuItemGo_Click);

            this.menuItemCancel.Text = "Cancel";
            this.menuItemCancel.Click += new System.EventHandler(this.MenuItemCancel_Click);

            this.BackColor = Color.FromArgb(254, 246, 216);
            this.Controls.Add(this.panelMain);
            this.Menu = this.mainMenu;
            this.Text = "ShopEdge";
            this.Load += new System.EventHandler(this.MovieShowTime_Load);
		}
		#endregion

		/// <summary>
		/// Validates a zip code against US zip code formats.
		/// </summary>
		/// <param name="inputZipCode">The input zip code string</param>
		/// <returns>True if it is valid, otherwise False.</returns>
		private static bool ValidateZipCode( string inputZipCode )
		{
			// Blank input and all-zero "00000" are rejected before the pattern check.
			if ( inputZipCode.Trim().Length == 0 || inputZipCode.Trim().Equals("00000") )
				return false;

			//The following regular expression matches formats:
			//(^\\d{5}$)               --       US 5-digit zip code
			//(^\\d{5}-\\d{4}$)        --       US 9-digit zip+4 code
			Regex r = new Regex( "(^\\d{5}$)|(^\\d{5}-\\d{4}$)" );
			Match m = r.Match( inputZipCode.Trim() );

			return m.Success;
		}

		/// <summary>
		/// Check if the input zip code is valid. Close the window when it is valid.
		/// </summary>
		private void CheckZipCode()
		{
			// Validate the zip code
			string zip = this.textBoxZipCode.Text.Trim();
			// An empty entry closes the form without saving or opening anything.
			if ( zip.Length == 0 )
			{
				this.Close();
				return;
			}

			if ( !(MovieShowTime.ValidateZipCode(zip)) )
			{
				// The error stays visible until the next key other than Enter or Escape, and the
				// text is selected so typing replaces it.
				this.labelMessage.Visible = true;
				this.textBoxZipCode.SelectAll();
				return ;
			}
			
			// Go ahead, open IE control with specified zip code
			if (zip.Length > 0)
			{
				// The ZIP is saved before the browser opens so it prefills this box next time.
				Preferences.ZipCodeValue = zip;

				// The ZIP is added to the query string as entered; only digits and one hyphen can
				// reach here.
				string sURL = "http://www.amazon.com/o/dt/upda-1.0-pocketpc/zip-and-continue/102-3424970-7620937?zip-code=" + zip + "&next-page=aa/upda/theat/theat-near.html";
				APIProvider.OpenIE(sURL);
				this.Close();
			}
		}

		/// <summary>
		/// Handler for MenuItemGo click
		/// </summary>
		/// <param name="sender">An object representing the control that fired the event.</param>
		/// <param name="e">Event parameter</param>
		private void MenuItemGo_Click(object sender, EventArgs e)
		{
			CheckZipCode();
		}

		/// <summary>
		/// Handler for MenuItemCancel click
		/// </summary>
		/// <param name="sender">An object representing the control that fired the event.</param>
		/// <param name="e">Event parameter</param>
		private void MenuItemCancel_Click(object sender, EventArgs e)
		{
			this.Close();
		}

		/// <summary>
		/// Handler for TextBoxZipCode key down
		/// </summary>
		/// <param name="sender">An object representing the control that fired the event.</param>
		/// <param name="e">Event parameter</param>
		private void TextBoxZipCode_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if ( e.KeyCode == Keys.Enter )
			{
				CheckZipCode();
			}
			else if ( e.KeyCode == Keys.Escape )
			{
				this.Close();
			}
			else
			{
				// Any other key hides the error message while the user edits.
				this.labelMessage.Visible = false;
				return;
			}
		}

		/// <summary>
		/// Handler for MovieShowTime Load event.
		/// </summary>
		/// <param name="sender">An object representing the control that fired the event.</param>
		/// <param name="e">Event parameter</param>
		private void MovieShowTime_Load(object sender, System.EventArgs e)
		{
			// Prefills the last saved ZIP, selected so typing replaces it.
			this.textBoxZipCode.Text = Preferences.ZipCodeValue;
			this.textBoxZipCode.SelectAll();
			this.textBoxZipCode.Focus();

			// Puts the text box in numeric input mode for ZIP entry.
			APIProvider.SetInputMode(this.textBoxZipCode, InputMode.Numbers);
		}
	}
}
