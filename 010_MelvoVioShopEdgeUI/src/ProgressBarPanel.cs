/*
 * Panel that shows a title, a looping progress bar and a framed message, all driven by a timer.
 * Start resets the bar and enables the timer, each tick advances the bar through Progress, and
 * Stop disables the timer.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Summary description for ProgressBarPanel.
	/// </summary>
	public class ProgressBarPanel : Panel
	{
		private ProgressBar progressBar;
		private Label labelTitle;
		private Label labelMessageTitle;
		private Label labelMessageBody;
		private Panel panelMessage;
		private Panel panelMessageBorder;

		private int interval;
		private Timer timer;
	
		public string Title
		{
			set { labelTitle.Text = value; }
		}

		public string MessageTitle
		{
			set { labelMessageTitle.Text = value; }
		}

		public string MessageBody
		{
			set { labelMessageBody.Text = value; }
		}

		public int TimerInterval
		{
			set { this.interval = value; }
		}

		public int Duration
		{
			set { progressBar.Maximum = value; }
		}

		public ProgressBarPanel(int timerInterval, int maximum)
		{
			InitializeComponent();
			this.progressBar.Minimum = 0;
			this.progressBar.Maximum = maximum;
			this.interval = timerInterval;
			this.timer = new Timer();
			this.timer.Tick +=new EventHandler(Progress);
		}

		/// <summary>
		/// Each tick adds three times the interval and clamps the result at Maximum. On the tick
		/// after Maximum is reached, the bar resets to Minimum, so it cycles. With interval 100 and
		/// Maximum 1000, the values run 300, 600, 900, 1000, 0, 300.
		/// </summary>
		public void Progress(object sender, EventArgs e)
		{
			if (progressBar.Value >= progressBar.Maximum)
			{
				progressBar.Value = progressBar.Minimum;
				return;
			}

			int progressValue = (progressBar.Value + (this.interval * 3));

			if(progressValue >= progressBar.Maximum)
			{
				progressBar.Value = progressBar.Maximum;
				return;
			}
				
			else
			{
				progressBar.Value = progressValue;
			}
		}

		public void Start()
		{
			this.progressBar.Value = progressBar.Minimum;
			this.Refresh();
			this.timer.Enabled = true;
		}

		public void Stop()
		{
			this.timer.Enabled = false;
		}

		/// <summary>
		/// Builds the fixed layout. The black border panel extends one pixel beyond the message
		/// panel on every side, so it shows as a one-pixel frame around the message.
		/// </summary>
		private void InitializeComponent()
		{
	
			this.progressBar = new ProgressBar();
			this.labelTitle = new Label();
			this.labelMessageTitle = new Label();
			this.labelMessageBody = new Label();
			this.panelMessage = new Panel();
			this.panelMessageBorder = new Panel();
				
			// 
			// progressBar
			// 
			this.progressBar.Location = new Point(20, 40);
			this.progressBar.Height = 18;
			this.progressBar.Width = 136;
			// 
			// labelTitle
			// 
			this.labelTitle.ForeColor = Color.FromArgb(153, 0, 0);
			this.labelTitle.Text = "";
			this.labelTitle.Location = new Point(2, 16); 
			this.labelTitle.Size = new Size(172, 15);
			this.labelTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.labelTitle.Font = new Font("Nina", 9, FontStyle.Bold);
			// 
			// labelMessageTitle
			// 
			this.labelMessageTitle.ForeColor = Color.FromArgb(153, 0, 0);
			this.labelMessageTitle.Text = "";
			this.labelMessageTitle.Location = new Point(6, 6); 
			this.labelMessageTitle.Size = new Size(146, 15);
			this.labelMessageTitle.Font = new Font("Nina", 9, FontStyle.Bold);
			// 
			// labelMessageBody
			// 
			this.labelMessageBody.Font = new Font("Nina", 9, FontStyle.Regular);
			this.labelMessageBody.Text = "";
			this.labelMessageBody.Location = new Point(6, 20); 
			this.labelMessageBody.Size = new Size(146, 73);
			// 
			// panelMessage
			// 
			this.panelMessage.Location = new Point(9, 66);
			this.panelMessage.Size = new Size(158, 105);
			this.labelMessageTitle.Parent = this.panelMessage;
			this.labelMessageBody.Parent = this.panelMessage;
			// 
			// panelMessageBorder
			// 
			this.panelMessageBorder.BackColor = Color.Black;
			this.panelMessageBorder.Location= new Point(8, 65);
			this.panelMessageBorder.Size = new Size(160, 107);
					
			// 
			// Panel
			// 
			this.BackColor = Color.FromArgb(254, 246, 216);			
			this.labelTitle.Parent = this;
			this.progressBar.Parent = this;
			this.panelMessage.Parent = this;
			this.panelMessageBorder.Parent = this;
		}


	}
}
