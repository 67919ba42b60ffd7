/*
 * A borderless, fixed-position 140x88 message box that paints a background bitmap from embedded
 * resources and shows text above an image button. ShowMess sizes the font to the message length
 * and opens the form modally, and the OK button's click sets DialogResult to close it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SchnapsLibrary2
{
    public class Info : Form
    {
        private Bitmap back = Resources.GetImage("infoBack");
        private Label label1;
        private OpenNETCF.Windows.Forms.ButtonEx btnOk;

        public Info()
        {
            InitializeComponent();
            Init();
            BringToFront();
        }

        private void Init()
        {
            BackColor = Color.FromArgb(193, 137, 100);
            // The label takes the form's colour so its box blends into the painted background.
            label1.BackColor = BackColor;
            btnOk.BackgroundImage = Resources.GetImage("ok");
            btnOk.BackgroundImagePressed = Resources.GetImage("okDown");
        }

        protected override void Dispose(bool disposing) 
        {
            base.Dispose(disposing);
        }

        /// <summary>
        /// Draws only the background bitmap at the origin, and the label and button paint
        /// themselves on top.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.DrawImage(back, 0, 0);
        }

        public void ShowMess(String mess)
        {
            BringToFront();
            // Messages over 49 characters get a smaller regular 7-point font to fit the 106x55
            // label; a 60-character text gets 7 pt, a 20-character one 8 pt bold.
            if (mess.Length > 49)
                label1.Font = new Font(label1.Font.Name, 7, FontStyle.Regular);
            else
                label1.Font = new Font(label1.Font.Name, 8, FontStyle.Bold);

            label1.Text = mess;
            // Blocks until the OK button sets DialogResult.
            ShowDialog();
        }
        private void ShowMessage(String mess)
        {
            if (mess.Length > 49)
                label1.Font = new Font(label1.Font.Name, label1.Font.Size, FontStyle.Regular);
            else
                label1.Font = new Font(label1.Font.Name, label1.Font.Size, FontStyle.Bold);

            label1.Text = mess;
        }
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.btnOk = new OpenNETCF.Windows.Forms.ButtonEx();
            // 
            // label1
            // 
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.label1.Location = new System.Drawing.Point(18, 17);
            this.label1.Size = new System.Drawing.Size(106, 55);
            this.label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // 
            // buttonEx1
            // 
            this.btnOk.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.btnOk.ImageAlign = OpenNETCF.Drawing.ContentAlignment.MiddleCenter;
            this.btnOk.Location = new System.Drawing.Point(63, 73);
            this.btnOk.Size = new System.Drawing.Size(18, 12);
            this.btnOk.Click += new System.EventHandler(this.buttonEx1_Click);
            // 
            // Info
            // 
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.ClientSize = new System.Drawing.Size(140, 88);
            this.ControlBox = false;
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.label1);
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Location = new System.Drawing.Point(50, 116);

        }

        private void buttonEx1_Click(object sender, EventArgs e)
        {
            // Setting DialogResult on a modally shown form closes it, and ShowDialog returns OK.
            DialogResult = DialogResult.OK;
        }
    }
}
