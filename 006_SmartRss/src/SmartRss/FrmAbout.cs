/*
 * Builds an about box in code: one label shows the assembly version, a fixed description and the
 * localized demo notice, and a Done menu item closes the form. The English texts are then replaced
 * by the language chosen in config.
 */
using System;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace SmartRss
{
	/// <summary>
	/// About box: program name, version, maker and the demo notice; Done closes it.
	/// </summary>
	public class FrmAbout : System.Windows.Forms.Form
	{
		private Label lblAbout;
		private MainMenu mainMenu1;
		private MenuItem mnuDone;

		public FrmAbout(SmartRssConfig config, ResourceManager resManager)
		{
			this.mainMenu1 = new MainMenu();
			this.mnuDone = new MenuItem();
			this.lblAbout = new Label();
			this.mnuDone.Text = "Done";
			this.mnuDone.Click += new EventHandler(this.mnuDone_Click);
			this.mainMenu1.MenuItems.Add(this.mnuDone);
			this.Menu = this.mainMenu1;
			this.Text = "About";
			this.ClientSize = new Size(210, 233);
			this.lblAbout.Bounds = new Rectangle(5, 5, 200, 223);
			this.lblAbout.Text = "SmartRss " + typeof(FrmAbout).Assembly.GetName().Version + "\n\nRSS and RDF news reader and podcast catcher.\n\n(c) MilaRa\n\n"
				+ Helper.GetLocalizedString("msgDemo", config.Lang, "Demo version: setting changes are not saved.", resManager);
			this.Controls.Add(this.lblAbout);
			// Runs last so the label and the Done menu already exist; it throws
			// NotSupportedException for a language the string table lacks.
			Helper.TranslateForm(this, resManager, config.Lang);
		}

		private void mnuDone_Click(object sender, EventArgs e)
		{
			this.Close();
		}
	}
}
