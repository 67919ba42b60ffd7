/*
 * Shows scrollable help text in a label taller than the form, with a vertical scroll bar moving
 * the label. On Load the text is built, its wrapped line count sets the label height, and the
 * scroll range is the overflow beyond the client area. Changing the scroll bar's value shifts the
 * label up by that many pixels. The Up and Down keys step the value by verticalIncrement, clamped
 * to the range. As in About, the form registers a message filter that closes it on WM_CLOSE or
 * WM_HIBERNATE and unregisters it in Dispose.
 */
using System;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for Help.
	/// </summary>
	public class Help : System.Windows.Forms.Form, IMessageFilter
	{

		#region Visual Components

		private System.Windows.Forms.MenuItem menuItemOK;
		private System.Windows.Forms.Label labelHelp;
        private System.Windows.Forms.VScrollBar vsb_Help;
        private System.Windows.Forms.MainMenu mainMenuHelp;
        /// <summary>
        /// This stays 0 until Help_Load sets it to 20, so the arrow keys only scroll once Load has
        /// run.
        /// </summary>
        private int verticalIncrement;

		#endregion //Visual Components

		#region Construction

		public Help()
		{
			InitializeComponent();
			ApplicationEx.AddMessageHandler(this);
		} //Help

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
			// Returning false passes every message on, so closing here does not stop other filters
			// or the window from seeing it.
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
            this.mainMenuHelp = new System.Windows.Forms.MainMenu();
            this.menuItemOK = new System.Windows.Forms.MenuItem();
            this.labelHelp = new System.Windows.Forms.Label();
            this.vsb_Help = new System.Windows.Forms.VScrollBar();
            // 
            // mainMenuHelp
            // 
            this.mainMenuHelp.MenuItems.Add(this.menuItemOK);
            // 
            // menuItemOK
            // 
            this.menuItemOK.Text = "Done";
            this.menuItemOK.Click += new System.EventHandler(this.MenuItemOK_Click);
            // 
            // labelHelp
            // 
            this.labelHelp.Font = new System.Drawing.Font("Nina", 9F, System.Drawing.FontStyle.Regular);
            this.labelHelp.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(153)), ((System.Byte)(0)), ((System.Byte)(0)));
            this.labelHelp.Size = new System.Drawing.Size(166, 172);
            this.labelHelp.Location = new System.Drawing.Point(0, 0);
            this.labelHelp.Text = "Help Text";
            // 
            // vsb_Help
            // 
            this.vsb_Help.LargeChange = 20;
            this.vsb_Help.Location = new System.Drawing.Point(170, 0);
            this.vsb_Help.Size = new System.Drawing.Size(6, 181);
            this.vsb_Help.SmallChange = 10;
            // 
            // Help
            // 
            this.BackColor = System.Drawing.Color.FromArgb(((System.Byte)(254)), ((System.Byte)(246)), ((System.Byte)(216)));
            this.ClientSize = new System.Drawing.Size(170, 172);
            this.Controls.Add(this.vsb_Help);
            this.Controls.Add(this.labelHelp);
            this.Menu = this.mainMenuHelp;
            this.Text = "ShopEdge";
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Help_KeyDown);
            this.Load += new System.EventHandler(this.Help_Load);

		}

        /// <summary>
        /// The Down key adds the increment, capped at Maximum: with Value 300, Maximum 308 and
        /// increment 20, pos is 320, so Value becomes 308. The Up key is floored at Minimum in the
        /// same way. Any exception from setting Value is swallowed.
        /// </summary>
        private void Help_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.Down)
                {
                    int pos = this.vsb_Help.Value + verticalIncrement;

                    if (pos < this.vsb_Help.Maximum)
                    {
                        this.vsb_Help.Value = pos;
                    }
                    else
                    {
                        this.vsb_Help.Value = this.vsb_Help.Maximum;
                    }
                }
                else if (e.KeyCode == Keys.Up)
                {
                    int pos = this.vsb_Help.Value - verticalIncrement;

                    if (pos > this.vsb_Help.Minimum)
                    {
                        this.vsb_Help.Value = pos;
                    }
                    else
                    {
                        this.vsb_Help.Value = this.vsb_Help.Minimum;
                    }
                }                
            }
            catch
            {
            }
        }

        /// <summary>
        /// Top is set to the negated value, so a value of 20 moves the label 20 pixels above the
        /// client area's top edge.
        /// </summary>
        private void Vsb_Help_ValueChanged(object sender, System.EventArgs e)
        {
            try
            {
                labelHelp.Top = -this.vsb_Help.Value;
            }
            catch
            {
            }
        }

		#endregion //Windows Form Designer generated code


		#region Event Handling

		private void MenuItemOK_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void Help_Load(object sender, System.EventArgs e)
		{
            //Create Wrapper
            TextWrapper helpWrapper = TextWrapper.InitializeWrapperNina9Bold();
            // The line count comes from the wrapper's own font settings, but the per-line height
            // uses the label's font size.
            float helpFontSize = labelHelp.Font.Size;

            //Calculate new height and width
            helpWrapper.Width = labelHelp.Width;

            string value = LoadHelpString();
            
            // Each line is estimated at the font size plus 7 pixels, so 30 lines at 9 points gives
            // 30 × 16 = 480 pixels.
            labelHelp.Height = Convert.ToInt32(helpWrapper.GetNumberOfLines(value) * (helpFontSize + 7f));

            //Set value
            labelHelp.Text = value;

            //Setup scrollbar
            vsb_Help.Minimum = 0;
            // The range equals the hidden overflow: a 480-pixel label in a 172-pixel client area
            // gives a Maximum of 308.
            vsb_Help.Maximum = labelHelp.Height - this.ClientSize.Height;

            // Subscribing after the range is set means the label moves only for value changes made
            // after Load.
            vsb_Help.ValueChanged += new EventHandler(Vsb_Help_ValueChanged);

            verticalIncrement = 20;
		}

        /// <summary>
        /// Help_Load sizes the label and scroll range from this string, so edits here change both
        /// on the next load.
        /// </summary>
        private string LoadHelpString()
        {
            System.Text.StringBuilder sb = new StringBuilder();

            sb.Append("Shop at Amazon.com with ShopEdge.");
            
            sb.Append("\n\nView item details, prices, ratings and read customer reviews. Check prices and ratings before you buy at a retail shop. Find books, movies, electronics, health/personal care, PC hardware, wireless, software, sporting goods, kitchenware, tools, toys, video games and more.");
            
            // Each section starts with an extra newline, so a blank line separates it from the
            // section before, and its instructions are indented with tabs.
            sb.Append("\n");
            sb.Append("\nFind an Item:");
            sb.Append("\n\tTo improve search results, search within a specific category instead of searching within 'All Products'");
            sb.Append("\n\tFor example, to get book details, specify title or author or ISBN. Similarly, to locate a restaurant, specify city and type of cuisine.");
            
            sb.Append("\n");
            sb.Append("\nSort the Results:");
            sb.Append("\n\tSpecify the sort order using the 'Sort By' option on the right menu.");
            
            sb.Append("\n");
            sb.Append("\nNavigating the Results:");
            sb.Append("\n\tThe search results are paginated for convenience. To navigate to a desired page, use the 'Goto Page' option on the right menu.");
            
            sb.Append("\n");
            sb.Append("\nView Item Details:");
            sb.Append("\n\tTo view the details, select an item from the search results and select ‘Get Details’ option from the search results page.");
            
            sb.Append("\n");
            sb.Append("\nManage your ‘Cart’:");
            sb.Append("\n\tTo add an item to the cart, use the 'Add to Cart' menu option from the ‘Item Details’ page.");
            sb.Append("\n\tTo view the cart, use the ‘Cart' option from right menu. Select an item from the cart and click ‘View Details’ to view its details.");
            sb.Append("\n\tAfter completing your shopping via ShopEdge, you can transfer the cart to Amazon by using right menu option ‘Transfer to Amazon’.");
            
            sb.Append("\n");
            sb.Append("\nDo a New Search:");
            sb.Append("\n\tTo specify a new search, use the 'New search' option from the right menu.");
            
            sb.Append("\n");
            sb.Append("\nChange your Locale:");
            sb.Append("\n\tUse the ‘Select Locale:’ menu option on right menu of the ‘Search’ page to switch between locales. Currently ShopEdge supports US, UK and Canada.");
            
            sb.Append("\n");
            sb.Append("\nFind a Wish List:");
            sb.Append("\n\tEnter the e-mail address of your friend or family member in the e-mail Id field. The wish list associated with the entered e-mail address will be retrieved.");
            
            sb.Append("\n");

            return sb.ToString();
        }            

		#endregion //Event Handling
	}
}
