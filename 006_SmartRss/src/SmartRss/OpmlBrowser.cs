/*
 * Shows a subscription tree fetched from an OPML browsing service, lets the user tick feeds, and
 * passes the ticked feeds to RetrieveFeeds for import. When a login is required, a login panel is
 * shown first and the Import menu item reads "Login". A successful load hides the panel, shows the
 * tree and saves the credentials to the config. Without a login, the tree loads from the form's
 * Load event. Tick state is kept only in each node's image index (1 ticked, 0 not), and DoImport
 * reads it back by walking the tree.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using SmartRss;
using System.Reflection;

using System.Net;

namespace SmartRss
{
	/// <summary>
	/// Summary description for OpmlBrowser.
	/// </summary>
	public class OpmlBrowser : System.Windows.Forms.Form
	{
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem mnuImport;
		private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.MenuItem mnuMenu;
		private System.Windows.Forms.MenuItem mnuCancel;
		private System.Windows.Forms.MenuItem mnuSelectAll;
		private System.Windows.Forms.MenuItem mnuUnSelectAll;
		private System.Windows.Forms.TreeView bloglinesTree;
        private bool _selectMode;
        private Feeds2 _feeds2;
        private SmartRssConfig _config;
        private ResourceManager _resManager;
        private System.Windows.Forms.Panel loginPanel;
        private System.Windows.Forms.Label lblUsername;
        private System.Windows.Forms.TextBox txtUsername;
        private System.Windows.Forms.Label lblPassword;
        private System.Windows.Forms.Label lblBloglinesMsg1;
        private System.Windows.Forms.Label lblBloglinesMsg2;
        private System.Windows.Forms.TextBox txtPwd;
        private System.Windows.Forms.MenuItem mnuRefresh;
        /// <summary>
        /// Becomes true once any import run from this form reports a change, and stays true after
        /// later runs.
        /// </summary>
        private bool _dirty=false;
        /// <summary>
        /// Decides which flow is used: login panel first, or an immediate load on form Load.
        /// </summary>
        private bool _loginRequired;
        private string _serviceUrl;

        /// <summary>
        /// LoadImages and LayoutControls must run after InitializeComponent has created the
        /// controls they touch. LayoutControls also reads _loginRequired and _config, so the fields
        /// are assigned first.
        /// </summary>
        public OpmlBrowser(
            Feeds2 feeds2,
            SmartRssConfig config,
            ResourceManager resManager,
            string url,
            bool loginRequired)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            _feeds2 = feeds2;
            _config = config;
            _resManager=resManager;
            _serviceUrl=url;
            _loginRequired=loginRequired;

            LoadImages();
            LayoutControls();
		}

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.bloglinesTree = new System.Windows.Forms.TreeView();
            this.imageList1 = new System.Windows.Forms.ImageList();
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.mnuImport = new System.Windows.Forms.MenuItem();
            this.mnuMenu = new System.Windows.Forms.MenuItem();
            this.mnuSelectAll = new System.Windows.Forms.MenuItem();
            this.mnuUnSelectAll = new System.Windows.Forms.MenuItem();
            this.mnuRefresh = new System.Windows.Forms.MenuItem();
            this.mnuCancel = new System.Windows.Forms.MenuItem();
            this.loginPanel = new System.Windows.Forms.Panel();
            this.lblBloglinesMsg1 = new System.Windows.Forms.Label();
            this.lblUsername = new System.Windows.Forms.Label();
            this.txtUsername = new System.Windows.Forms.TextBox();
            this.lblPassword = new System.Windows.Forms.Label();
            this.txtPwd = new System.Windows.Forms.TextBox();
            this.lblBloglinesMsg2 = new System.Windows.Forms.Label();

            this.bloglinesTree.ImageList = this.imageList1;
            this.bloglinesTree.Location = new System.Drawing.Point(16, 104);
            this.bloglinesTree.Size = new System.Drawing.Size(80, 64);

            this.imageList1.ImageSize = new System.Drawing.Size(16, 16);

            this.mainMenu1.MenuItems.Add(this.mnuImport);
            this.mainMenu1.MenuItems.Add(this.mnuMenu);

            this.mnuImport.Text = "Import";
            this.mnuImport.Click += new System.EventHandler(this.mnuImport_Click);
            this.mnuMenu.MenuItems.Add(this.mnuSelectAll);
            this.mnuMenu.MenuItems.Add(this.mnuUnSelectAll);
            this.mnuMenu.MenuItems.Add(this.mnuRefresh);
            this.mnuMenu.MenuItems.Add(this.mnuCancel);
            this.mnuMenu.Text = "Menu";
            this.mnuMenu.Popup += new System.EventHandler(this.mnuMenu_Popup);
            this.mnuMenu.Click += new System.EventHandler(this.mnuCancel_Click);
            this.mnuSelectAll.Text = "Select";
            this.mnuSelectAll.Click += new System.EventHandler(this.mnuSelectAll_Click);
            this.mnuUnSelectAll.Text = "Unselect";
            this.mnuUnSelectAll.Click += new System.EventHandler(this.mnuUnSelectAll_Click);
            this.mnuRefresh.Text = "Refresh";
            this.mnuRefresh.Click += new System.EventHandler(this.mnuRefresh_Click);
            this.mnuCancel.Text = "Cancel";
            this.mnuCancel.Click += new System.EventHandler(this.mnuCancel_Click);

            this.loginPanel.Controls.Add(this.lblBloglinesMsg1);
            this.loginPanel.Controls.Add(this.lblUsername);
            this.loginPanel.Controls.Add(this.txtUsername);
            this.loginPanel.Controls.Add(this.lblPassword);
            this.loginPanel.Controls.Add(this.txtPwd);
            this.loginPanel.Controls.Add(this.lblBloglinesMsg2);
            this.loginPanel.Location = new System.Drawing.Point(48, 24);
            this.loginPanel.Size = new System.Drawing.Size(120, 144);
            this.lblBloglinesMsg1.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
            this.lblBloglinesMsg1.Location = new System.Drawing.Point(24, 80);
            this.lblBloglinesMsg1.Size = new System.Drawing.Size(160, 32);
            this.lblUsername.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
            this.lblUsername.Location = new System.Drawing.Point(8, 8);
            this.lblUsername.Size = new System.Drawing.Size(120, 22);
            this.txtUsername.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
            this.txtUsername.Location = new System.Drawing.Point(40, 16);
            this.txtUsername.Size = new System.Drawing.Size(152, 23);
            this.txtUsername.Text = "";
            this.lblPassword.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
            this.lblPassword.Location = new System.Drawing.Point(0, 48);
            this.lblPassword.Size = new System.Drawing.Size(152, 22);
            this.txtPwd.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
            this.txtPwd.Location = new System.Drawing.Point(32, 48);
            this.txtPwd.PasswordChar = '*';
            this.txtPwd.Size = new System.Drawing.Size(152, 23);
            this.txtPwd.Text = "";
            this.lblBloglinesMsg2.Font = new System.Drawing.Font("Nina", 9.75F, System.Drawing.FontStyle.Regular);
            this.lblBloglinesMsg2.Location = new System.Drawing.Point(40, 96);
            this.lblBloglinesMsg2.Size = new System.Drawing.Size(152, 32);

            this.Controls.Add(this.loginPanel);
            this.Controls.Add(this.bloglinesTree);
            this.Font = new System.Drawing.Font("Nina", 8.25F, System.Drawing.FontStyle.Regular);
            this.Menu = this.mainMenu1;
            this.Text = "SmartRss";
            this.Load += new System.EventHandler(this.OpmlBrowser_Load);

		}
		#endregion

        /// <summary>
        /// Lets the caller see whether importing changed the feeds; the caller can also set or
        /// clear the flag.
        /// </summary>
        public bool Dirty
        {
            get
            {
                return _dirty;
            }
            set
            {
                _dirty = value;
            }
        }

        /// <summary>
        /// Wording for the top message label of the login panel. LayoutControls positions this
        /// label but never sets its text, so the caller supplies it.
        /// </summary>
        public string IntroText
        {
            get
            {
                return this.lblBloglinesMsg1.Text;
            }
            set
            {
                this.lblBloglinesMsg1.Text = value;
            }
        }


        #region Form Events

        /// <summary>
        /// One menu item serves both stages: while the login panel is visible it loads the
        /// subscriptions, and once the tree is visible it imports. If neither control is visible,
        /// nothing happens.
        /// </summary>
        private void mnuImport_Click(object sender, System.EventArgs e)
        {
            if (this.loginPanel.Visible == true)
            {
                //Let's try get the feed list using the username and password
                DoLoadSubs();
                return;
            }

            if (this.bloglinesTree.Visible == true)
            {
                DoImport();
                return;
            }
        }

        private void mnuCancel_Click(object sender, System.EventArgs e)
        {
            Close();
        }

        private void mnuSelectAll_Click(object sender, System.EventArgs e)
        {
            SelectNodeAndChildrenNodes(this.bloglinesTree.SelectedNode, true);
        }

        private void mnuUnSelectAll_Click(object sender, System.EventArgs e)
        {
            SelectNodeAndChildrenNodes(this.bloglinesTree.SelectedNode, false);
        }

        /// <summary>
        /// All three items start disabled on each popup and are re-enabled only when the tree is
        /// visible and holds at least one node.
        /// </summary>
        private void mnuMenu_Popup(object sender, System.EventArgs e)
        {
            mnuSelectAll.Enabled = false;
            mnuUnSelectAll.Enabled = false;
            mnuRefresh.Enabled = false;

            if (this.bloglinesTree.Visible == false)
                return;

            if (this.bloglinesTree.Nodes.Count == 0)
                return;

            mnuSelectAll.Enabled = true;
            mnuUnSelectAll.Enabled = true;
            mnuRefresh.Enabled = true;
        }

        private void mnuRefresh_Click(object sender, System.EventArgs e)
        {
            RefreshTreeView();
        }

        /// <summary>
        /// When a login is required, nothing loads here; the user must press Login, which reaches
        /// DoLoadSubs through mnuImport_Click.
        /// </summary>
        private void OpmlBrowser_Load(object sender, System.EventArgs e)
        {
            if (_loginRequired == false)
            {
                //no credentials needed, load directly
                this.DoLoadSubs();
            }
        }

        #endregion

        #region Functions

        /// <summary>
        /// Load images into image list and associate them with tree nodes
        /// </summary>
        private void LoadImages()
        {
            // The order of the adds fixes the image indices used elsewhere. SelectNode assigns 0
            // and 1, and GetChannelLinkFromNodeAndChildrenNodes treats 1 as ticked; the third icon
            // gets index 2.
            System.Drawing.Icon icon;
            icon = new Icon(Assembly.GetExecutingAssembly().GetManifestResourceStream(Helper.GetImageResourcePath("Empty.ico")));
            imageList1.Images.Add(icon);

            icon = new Icon(Assembly.GetExecutingAssembly().GetManifestResourceStream(Helper.GetImageResourcePath("check.ico")));
            imageList1.Images.Add(icon);

            icon = new Icon(Assembly.GetExecutingAssembly().GetManifestResourceStream(Helper.GetImageResourcePath("folderfile.ico")));
            imageList1.Images.Add(icon);
        }

        /// <summary>
        /// Stores tick state as the node's image. SelectedImageIndex is set too, so the icon stays
        /// the same when the node gets focus. Nodes with a null Tag are left untouched.
        /// </summary>
        private void SelectNode(
            TreeNode node, 
            bool selected)
        {
            if (node != null && node.Tag != null)
            {
                if (selected)
                {
                    node.SelectedImageIndex = 1;
                    node.ImageIndex = 1;
                }
                else
                {
                    node.SelectedImageIndex = 0;
                    node.ImageIndex = 0;
                }
            }
        }

        /// <summary>
        /// Applies the same state depth-first to the node and every descendant. For example, a root
        /// with two children that each hold three tagged leaves ticks all six leaves, plus any
        /// tagged parents.
        /// </summary>
        private void SelectNodeAndChildrenNodes(
            TreeNode node,
            bool selected)
        {
            SelectNode(node, selected);
            for (int i = 0;i<node.Nodes.Count; i++)
            {
                SelectNodeAndChildrenNodes(node.Nodes[i], selected);
            }
        }

        /// <summary>
        /// Collects ChannelLinks in pre-order from nodes whose Tag is a ChannelLink and whose
        /// ImageIndex is 1. Nodes tagged with other types are walked but not added. Recursion goes
        /// on regardless of the parent's state, so a ticked child under an unticked parent is still
        /// collected.
        /// </summary>
        private void GetChannelLinkFromNodeAndChildrenNodes(TreeNode startNode, ChannelLinkCollection linkCollection)
        {
            ChannelLink channelLink;

            channelLink = startNode.Tag as ChannelLink;
            if (channelLink != null)
            {
                if (startNode.ImageIndex == 1)
                    linkCollection.Add(channelLink);
            }

            for (int i=0; i<startNode.Nodes.Count; i++)
            {
                GetChannelLinkFromNodeAndChildrenNodes(startNode.Nodes[i], linkCollection);
            }
        }

        private void DoImport()
        {
            ChannelLinkCollection cl = new ChannelLinkCollection();

            int i;
            // Walks every root, not just the selected node, so every tick in the tree counts.
            for (i = 0; i < this.bloglinesTree.Nodes.Count; i++)
            {
                GetChannelLinkFromNodeAndChildrenNodes(this.bloglinesTree.Nodes[i], cl);
            }

            string message;
            // With nothing ticked, the user is told and the form stays open.
            if (cl.Count == 0)
            {
                //No Channel Selected
                message = "There is no channel selected to import.";
                Helper.ShowInfoMsg(message, "msgNoChannel", _config, _resManager);
                return;
            }

            RetrieveFeeds r;
            r = new RetrieveFeeds(_config, _resManager, cl, _feeds2, false);
            // ShowDialog blocks until the retrieval dialog closes, so Dirty and HasError are final
            // when read.
            r.ShowDialog();

            // Combining with OR keeps a change recorded by an earlier, aborted run even if a retry
            // reports none.
            _dirty = _dirty || r.Dirty;
            bool aborted=r.HasError;
            r = null;

            // On success the browser closes. On error it stays open with the ticks kept, so the
            // user can retry or cancel.
            if (!aborted)
            {
                this.Close();
                return;
            }
            
            //Abort
            message = 
                "The importing process was aborted or complected with error(s), " +
                "you might want try it again or cancel it from the menu.";
            Helper.ShowInfoMsg(message, "msgImportAborted", _config, _resManager);
        }

        //Load subscriptions, if _loginRequired then gets credential from user else 
        //load the default list which provide to users that can't have a Bloglines account.
        private void DoLoadSubs()
        {
            // Both values stay null when no login is required, and the service is then created
            // without credentials.
            string username=null;
            string pwd=null;
            if (_loginRequired==true)
            {
                //Get Credentials
                if (this.txtUsername.Text.Trim()=="" || this.txtPwd.Text.Trim()=="")
                {
                    string msg = 
                            "Please provide an username and password.";
                    Helper.ShowInfoMsg(msg, "msgNeedUsername", _config, _resManager);
                    return;   
                }
                username = this.txtUsername.Text.Trim();
                pwd = this.txtPwd.Text.Trim();
            }
            
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                //username and pwd can be null
                OpmlBrowsingServices ws = new OpmlBrowsingServices(_serviceUrl, username, pwd);
                TreeNode node = ws.GetSubs();
                // A null root leaves the form as it was and shows no message.
                if (node != null)
                {
                    this.bloglinesTree.Nodes.Add(node);
                    node.ExpandAll();

                    if (this.bloglinesTree.Nodes.Count > 0)
                    {
                        this.bloglinesTree.SelectedNode = this.bloglinesTree.Nodes[0];
                    }

                    // Switching the label back to "Import" and making the tree visible sends the
                    // next click of the same item to DoImport.
                    this.mnuImport.Text = "Import"; 
                    this.loginPanel.Visible = false;
                    this.bloglinesTree.Visible = true;

                    this.bloglinesTree.Focus();

                    // Credentials are saved only after a load that returned a tree. A failed login
                    // never overwrites the stored values.
                    if (_loginRequired == true)
                    {
                        _config.BloglinesUsername = username;
                        _config.BloglinesPwd = pwd;
                        _config.SaveConfigToFile();
                    }
                }
            }
            catch (WebException wex)
            {
                Cursor.Current = Cursors.Default;
                // A WebException with no response is reported with its raw message below.
                HttpWebResponse hwr = (HttpWebResponse) wex.Response;
                if (hwr != null)
                {
                    // A 401 response gets a login-specific message. Any other status shows its
                    // enum name and description, for example "NotFound - Not Found." with key
                    // "httpCodeNotFound".
                    if (hwr.StatusCode == HttpStatusCode.Unauthorized)
                    {
                        string msg = "Cannot login, incorrect Username and Password combination.";
                        Helper.ShowInfoMsg(msg, "msgCannotLogin", _config, _resManager);
                        return;
                    }

                    string msg2 = hwr.StatusCode + " - " + hwr.StatusDescription + ".";
                    Helper.ShowInfoMsg(msg2,
                        "httpCode"+hwr.StatusCode, _config, _resManager);
                    return;
                }

                Helper.ErrorMsg(wex.Message, "SmartRss");
                return;
            }
            catch (Exception ex)
            {
                Cursor.Current = Cursors.Default;
                Helper.ErrorMsg(ex.Message, "SmartRss");
                return;
            }
            finally
            {
                // Restores the cursor on every path, including the early returns inside the catch
                // blocks.
                Cursor.Current = Cursors.Default;
            }
        }

        private void LayoutControls()
        {
            this.bloglinesTree.Indent = 15;
            // The tree fills the client area. The designer size is only a placeholder.
            this.bloglinesTree.Bounds=base.ClientRectangle;
            this.bloglinesTree.Font = this.Font;

            if (_loginRequired == true)
            {
                this.loginPanel.Visible = true;
                this.bloglinesTree.Visible = false;
                this.mnuImport.Text = "Login"; 

                // Fills the boxes with previously saved credentials, so a returning user can press
                // Login straight away.
                if (_config.BloglinesUsername != null)
                    this.txtUsername.Text = _config.BloglinesUsername;
                if (_config.BloglinesPwd != null)
                    this.txtPwd.Text = _config.BloglinesPwd;

                // Insets the panel by 5 pixels on each side. For example, a 240x268 client area
                // gives a panel at (5,5) sized 230x258.
                this.loginPanel.Bounds = 
                    new Rectangle(5, 5, base.ClientSize.Width - 10, base.ClientSize.Height - 10);
                this.lblBloglinesMsg1.Top = 0;
                this.lblBloglinesMsg1.Left = 0;
                this.lblBloglinesMsg1.Width = this.loginPanel.Width;

                // Stacks the controls down the panel, each placed at the previous control's
                // Bottom, with a 1-pixel gap after the message label and each text box. The text
                // boxes keep their designer width of 152.
                this.lblUsername.Top = this.lblBloglinesMsg1.Bottom + 1;
                this.lblUsername.Left = 0;
                this.lblUsername.Width = this.loginPanel.Width;
                this.lblUsername.Text = "User name:";

                this.txtUsername.Top = this.lblUsername.Bottom;
                this.txtUsername.Left = 0;

                this.lblPassword.Top = this.txtUsername.Bottom + 1;
                this.lblPassword.Left = 0;
                this.lblPassword.Width = this.loginPanel.Width;
                this.lblPassword.Text = "Password:";

                this.txtPwd.Top = this.lblPassword.Bottom;
                this.txtPwd.Left = 0;

                this.lblBloglinesMsg2.Top = this.txtPwd.Bottom + 1;
                this.lblBloglinesMsg2.Left = 0;
                this.lblBloglinesMsg2.Width = this.loginPanel.Width;
                this.lblBloglinesMsg2.Text = "Demo version will not save your Username and Password";
            }
            else
            {
                this.loginPanel.Visible = false;
                this.bloglinesTree.Visible = true;
            }
        }

        /// <summary>
        /// Reloads using the credentials stored in the config, not the text boxes; those hold the
        /// values saved by the last successful login.
        /// </summary>
        private void RefreshTreeView()
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;

                string username=null;
                string pwd=null;
                if (_loginRequired == true)
                {
                    //Get Credentials
                    username = _config.BloglinesUsername;
                    pwd = _config.BloglinesPwd;
                }

                OpmlBrowsingServices ws = new OpmlBrowsingServices(_serviceUrl, username, pwd);
                TreeNode node = ws.GetSubs();
                if (node != null)
                {
                    // The old nodes are cleared only after a non-null result arrives, so a failed
                    // refresh keeps the current tree. Ticks set on the old nodes are discarded
                    // along with them.
                    this.bloglinesTree.Nodes.Clear();
                    this.bloglinesTree.Nodes.Add(node);
                    node.ExpandAll();

                    if (this.bloglinesTree.Nodes.Count > 0)
                    {
                        this.bloglinesTree.SelectedNode = this.bloglinesTree.Nodes[0];
                    }

                    this.bloglinesTree.Focus();
                }
            }
            catch (WebException wex)
            {
                Cursor.Current = Cursors.Default;
                HttpWebResponse hwr2 = (HttpWebResponse) wex.Response;
                if (hwr2 != null)
                {
                    if (hwr2.StatusCode == HttpStatusCode.Unauthorized)
                    {
                        string msg = "Cannot login, incorrect Username and Password combination.";
                        Helper.ShowInfoMsg(msg, "msgCannotLogin", _config, _resManager);
                        return;
                    }

                    string msg2 = hwr2.StatusCode + " - " + hwr2.StatusDescription + ".";
                    Helper.ShowInfoMsg(msg2, "httpCode" + hwr2.StatusCode, _config, _resManager);
                    return;
                }

                // Unlike DoLoadSubs, a WebException without a response is reported through the
                // message key, using the WebExceptionStatus name, for example
                // "httpCodeConnectFailure".
                string msg3 = "UnKnown WebException.";
                Helper.ShowInfoMsg(msg3, "httpCode" + wex.Status, _config, _resManager);
                return;
            }
            catch (Exception ex)
            {
                Cursor.Current = Cursors.Default;
                Helper.ErrorMsg(ex.Message, "SmartRss");
                return;
            }
            finally
            {
                // Restores the cursor on every path, including the early returns inside the catch
                // blocks.
                Cursor.Current = Cursors.Default;
            }
        }
        #endregion
	}
}
