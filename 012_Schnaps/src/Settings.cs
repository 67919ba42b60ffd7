using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using SchnapsLibrary;

namespace Schnaps
{
	/// <summary>
	/// The settings dialog: the seven lines of Schnaps.config (names, link ports, suit set, card back,
	/// card border) and the registration. PrikaziFormu ("show the form") opens it modally; DialogResult
	/// tells Form1 what happened: OK saved, Yes registered, Retry invalid code, No closed unregistered.
	/// </summary>
	public class Settings : Form
	{
		private Form1 frm;
		private SerialPortInfos ports = new SerialPortInfos();
		private TextBox txtP1, txtP2, txtUser, txtCode;
		private ComboBox cmbIn, cmbOut, cmbBack;
		private CheckBox chkGerman, chkBorder;
		private Button btnSave, btnRegister, btnClose;

		public Settings(Form1 forma)
		{
			frm = forma;
			InitializeComponent();
			ports.Refresh();
			foreach (SerialPortInfo port in ports)
			{
				cmbIn.Items.Add(port);
				cmbOut.Items.Add(port);
			}
			// A registration that was accepted is kept as lines 8 and 9 of the settings file.
			string[] lines = File.Exists(Config.Path + "Schnaps.config") ? File.ReadAllLines(Config.Path + "Schnaps.config") : new string[0];
			if (lines.Length >= 9)
			{
				Config.UserName = lines[7];
				Config.RegCode = lines[8];
				Config.DeviceID = Form1.GetDeviceID();
			}
		}

		/// <summary>
		/// Shows the current settings and waits for the user.
		/// </summary>
		public void PrikaziFormu()
		{
			txtP1.Text = Config.P1name;
			txtP2.Text = Config.P2name;
			cmbIn.SelectedIndex = ports.IndexOf(Config.InPort);
			cmbOut.SelectedIndex = ports.IndexOf(Config.OutPort);
			chkGerman.Checked = Config.GermanSuit == "True";
			cmbBack.SelectedItem = Config.BackgroundPath;
			chkBorder.Checked = Config.CardBorder;
			txtUser.Text = Config.UserName;
			txtCode.Text = "";
			ShowDialog();
		}

		/// <summary>
		/// "COMx: FriendlyName", the form SerialPortInfos.IndexOf finds again; the old value when none is chosen.
		/// </summary>
		private static string PortLine(ComboBox cmb, string old)
		{
			SerialPortInfo port = (SerialPortInfo)cmb.SelectedItem;
			return port == null ? old : port.Port + " " + port.Name;
		}

		private void btnSave_Click(object sender, EventArgs e)
		{
			string[] lines = { txtP1.Text, txtP2.Text, PortLine(cmbIn, Config.InPort), PortLine(cmbOut, Config.OutPort),
				chkGerman.Checked.ToString(), cmbBack.SelectedItem == null ? Config.BackgroundPath : (string)cmbBack.SelectedItem,
				chkBorder.Checked.ToString() };
			string text = string.Join("\n", lines) + "\n";
			if (Config.Registered) text += Config.UserName + "\n" + Config.RegCode + "\n";
			Config.SaveSettings(text);
			DialogResult = DialogResult.OK;
		}

		/// <summary>
		/// The code is checked against the user name and this device's id; only an accepted one is saved.
		/// </summary>
		private void btnRegister_Click(object sender, EventArgs e)
		{
			Config.UserName = txtUser.Text;
			Config.RegCode = txtCode.Text;
			Config.DeviceID = Form1.GetDeviceID();
			if (Config.Registered)
			{
				btnSave_Click(sender, e);
				DialogResult = DialogResult.Yes;
			}
			else
			{
				Config.RegCode = "";
				DialogResult = DialogResult.Retry;
			}
		}

		private void btnClose_Click(object sender, EventArgs e)
		{
			DialogResult = Config.Registered ? DialogResult.Cancel : DialogResult.No;
		}

		private void InitializeComponent()
		{
			txtP1 = new TextBox(); txtP2 = new TextBox(); txtUser = new TextBox(); txtCode = new TextBox();
			cmbIn = new ComboBox(); cmbOut = new ComboBox(); cmbBack = new ComboBox();
			chkGerman = new CheckBox(); chkBorder = new CheckBox();
			btnSave = new Button(); btnRegister = new Button(); btnClose = new Button();
			// One row per setting: a label on the left, its control on the right.
			string[] labels = { "Player 1", "Player 2", "In port", "Out port", "German suits", "Card back", "Card border", "", "User", "Code" };
			Control[] fields = { txtP1, txtP2, cmbIn, cmbOut, chkGerman, cmbBack, chkBorder, null, txtUser, txtCode };
			for (int i = 0; i < labels.Length; i++)
			{
				if (fields[i] == null) continue;
				Label label = new Label();
				label.Text = labels[i];
				label.Location = new Point(6, 8 + i * 26);
				label.Size = new Size(76, 20);
				fields[i].Location = new Point(84, 6 + i * 26);
				fields[i].Size = new Size(150, 22);
				Controls.Add(label);
				Controls.Add(fields[i]);
			}
			cmbIn.DropDownStyle = cmbOut.DropDownStyle = cmbBack.DropDownStyle = ComboBoxStyle.DropDownList;
			cmbBack.Items.AddRange(new object[] { "Back1", "Back2" });
			btnSave.Text = "Save";
			btnSave.Location = new Point(84, 186);
			btnSave.Size = new Size(150, 22);
			btnSave.Click += new EventHandler(btnSave_Click);
			btnRegister.Text = "Register";
			btnRegister.Location = new Point(84, 266);
			btnRegister.Size = new Size(150, 22);
			btnRegister.Click += new EventHandler(btnRegister_Click);
			btnClose.Text = "Close";
			btnClose.Location = new Point(84, 294);
			btnClose.Size = new Size(150, 22);
			btnClose.Click += new EventHandler(btnClose_Click);
			Controls.Add(btnSave);
			Controls.Add(btnRegister);
			Controls.Add(btnClose);
			BackColor = Color.FromArgb(217, 179, 108);
			FormBorderStyle = FormBorderStyle.None;
			ControlBox = false;
			StartPosition = FormStartPosition.Manual;
			Location = new Point(0, 0);
			ClientSize = new Size(240, 320);
			Text = "Settings";
		}
	}
}
