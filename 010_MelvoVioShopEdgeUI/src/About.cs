/*
 * Shows a fixed About screen whose two version labels are filled in at load time from a
 * comma-separated pair returned by Config. The constructor registers the form with ApplicationEx
 * as a message filter so that WM_CLOSE or WM_HIBERNATE closes it, and Dispose unregisters it. Each
 * version part is reordered into month/day/year text, so "20041213" becomes "12/13/2004".
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for About.
	/// </summary>
	public class About : System.Windows.Forms.Form, IMessageFilter
	{
		#region Visual Components

		private System.Windows.Forms.MenuItem menuItemOK;
		private System.Windows.Forms.Label labelAbout;
		private System.Windows.Forms.Label labelApplicationVersionHeader;
		private System.Windows.Forms.Label labelConfigVersionHeader;
		private System.Windows.Forms.Label labelApplicationVersion;
		private System.Windows.Forms.Label labelConfigVersion;
		private System.Windows.Forms.Label labelMiddle;
		private System.Windows.Forms.Label labelBottom;
		private System.Windows.Forms.MainMenu mainMenuAbout;

		#endregion //Visual Components


		#region Construction

		public About()
		{
			InitializeComponent();
			// This registration is paired with RemoveMessageHandler in Dispose; without that
			// removal the filter would keep this form referenced after it closes.
			ApplicationEx.AddMessageHandler(this);
		} //About

		#endregion //Construction


		#region IMessageFilter Members

		public bool PreFilterMessage(ref Microsoft.WindowsCE.Forms.Message m)
		{
			switch ((WindowMessage)m.Msg)
			{
				case WindowMessage.WM_CLOSE:
				case WindowMessage.WM_HIBERNATE:
					this.Close();
					break;
			}
			// Returning false lets every message continue to its normal target, including the
			// close messages handled above.
			return false;
		}

		#endregion //IMessageFilter Members


		#region Dispose

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				ApplicationEx.RemoveMessageHandler(this);
			}
			base.Dispose(disposing);
		}

		#endregion //Dispose


		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.mainMenuAbout = new System.Windows.Forms.MainMenu();
			this.menuItemOK = new System.Windows.Forms.MenuItem();
			this.labelAbout = new System.Windows.Forms.Label();
			this.labelApplicationVersionHeader = new System.Windows.Forms.Label();
			this.labelMiddle = new System.Windows.Forms.Label();
			this.labelConfigVersionHeader = new System.Windows.Forms.Label();
			this.labelApplicationVersion = new System.Windows.Forms.Label();
			this.labelConfigVersion = new System.Windows.Forms.Label();
			this.labelBottom = new System.Windows.Forms.Label();
			// 
			// mainMenuAbout
			// 
			this.mainMenuAbout.MenuItems.Add(this.menuItemOK);
			// 
			// menuItemOK
			// 
			this.menuItemOK.Text = "Done";
			this.menuItemOK.Click += new System.EventHandler(this.MenuItemOK_Click);
			// 
			// labelAbout
			// 
			this.labelAbout.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Bold);
			this.labelAbout.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.labelAbout.Location = new System.Drawing.Point(8, 0);
			this.labelAbout.Size = new System.Drawing.Size(60, 16);
			this.labelAbout.Text = "ShopEdge";
			// 
			// labelApplicationVersionHeader
			// 
			this.labelApplicationVersionHeader.Font = new System.Drawing.Font("Nina", 7.25F, System.Drawing.FontStyle.Regular);
			this.labelApplicationVersionHeader.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.labelApplicationVersionHeader.Location = new System.Drawing.Point(72, 12);
			this.labelApplicationVersionHeader.Size = new System.Drawing.Size(48, 12);
			this.labelApplicationVersionHeader.Text = "Application: ";
			this.labelApplicationVersionHeader.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// labelMiddle
			// 
			this.labelMiddle.Font = new System.Drawing.Font("Nina", 8.25F, System.Drawing.FontStyle.Regular);
			this.labelMiddle.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.labelMiddle.Location = new System.Drawing.Point(6, 36);
			this.labelMiddle.Size = new System.Drawing.Size(164, 64);
			this.labelMiddle.Text = "Copyright © 2005 MelvoVio. All rights reserved. Please provide us feedback at" +
				" products@MelvoVio.com or visit us at www.MelvoVio.com ";
			// 
			// labelConfigVersionHeader
			// 
			this.labelConfigVersionHeader.Font = new System.Drawing.Font("Nina", 7.25F, System.Drawing.FontStyle.Regular);
			this.labelConfigVersionHeader.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.labelConfigVersionHeader.Location = new System.Drawing.Point(88, 24);
			this.labelConfigVersionHeader.Size = new System.Drawing.Size(32, 12);
			this.labelConfigVersionHeader.Text = "Config: ";
			this.labelConfigVersionHeader.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// labelApplicationVersion
			// 
			this.labelApplicationVersion.Font = new System.Drawing.Font("Nina", 7F, System.Drawing.FontStyle.Regular);
			this.labelApplicationVersion.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.labelApplicationVersion.Location = new System.Drawing.Point(124, 12);
			this.labelApplicationVersion.Size = new System.Drawing.Size(48, 12);
			this.labelApplicationVersion.Text = "12/13/2004";
			// 
			// labelConfigVersion
			// 
			this.labelConfigVersion.Font = new System.Drawing.Font("Nina", 7F, System.Drawing.FontStyle.Regular);
			this.labelConfigVersion.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.labelConfigVersion.Location = new System.Drawing.Point(124, 24);
			this.labelConfigVersion.Size = new System.Drawing.Size(48, 12);
			this.labelConfigVersion.Text = "12/13/2004";
			// 
			// labelBottom
			// 
			this.labelBottom.Font = new System.Drawing.Font("Nina", 7F, System.Drawing.FontStyle.Regular);
			this.labelBottom.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
			this.labelBottom.Location = new System.Drawing.Point(6, 108);
			this.labelBottom.Size = new System.Drawing.Size(164, 68);
			this.labelBottom.Text = "THIS PRODUCT IS PROVIDED “AS IS” WITHOUT WARRANTY OF ANY KIND INCLU" +
				"DING BUT NOT LIMITED TO, THE IMPLIED WARRANTIES OF TITLE," +
				"NON-INFRINGEMENT, MERCHANTABILITY AND FITNESS FOR A SPECIFIC PURPOSE.";
			// 
			// About
			// 
			this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
			this.ClientSize = new System.Drawing.Size(170, 171);
			this.Controls.Add(this.labelBottom);
			this.Controls.Add(this.labelConfigVersion);
			this.Controls.Add(this.labelApplicationVersion);
			this.Controls.Add(this.labelConfigVersionHeader);
			this.Controls.Add(this.labelMiddle);
			this.Controls.Add(this.labelApplicationVersionHeader);
			this.Controls.Add(this.labelAbout);
			this.Menu = this.mainMenuAbout;
			this.Text = "ShopEdge";
			this.Load += new System.EventHandler(this.About_Load);

		}
		#endregion //Windows Form Designer generated code


		#region Event Handling
		private void MenuItemOK_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void About_Load(object sender, System.EventArgs e)
		{
            // Reads the version pair for the folder holding the executing assembly. Location is
            // passed through Path.GetDirectoryName as is, so the value handed to Config is a
            // directory path, not the assembly file.
            string currentVersion = Config.GetCurrentVersion(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location));
            // The returned value must contain at least one comma, or reading versions[1] throws
            // IndexOutOfRangeException.
            string[] versions = currentVersion.Split(new char[] { ','});

            string applicationVersion = versions[0];
            string configVersion = versions[1];


            // Characters 4–5 become the month, 6–7 the day and 0–3 the year, so each part needs at
            // least 8 characters or Substring throws.
            labelApplicationVersion.Text = applicationVersion.Substring(4, 2) + "/" + applicationVersion.Substring(6, 2) + "/" + applicationVersion.Substring(0, 4);
            labelConfigVersion.Text = configVersion.Substring(4, 2) + "/" + configVersion.Substring(6, 2) + "/" + configVersion.Substring(0, 4);
		}

		#endregion //Event Handling
	}
}
