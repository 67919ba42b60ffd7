using System;
using System.ComponentModel;
using System.Configuration.Install;
using System.IO;
using Microsoft.Win32;
using System.Reflection;
using System.Diagnostics;
using System.Runtime.Remoting.Messaging;
using System.Windows.Forms;

namespace CustomInstaller
{
	[RunInstaller(true)]
	public class Installer : System.Configuration.Install.Installer
	{
		private System.ComponentModel.Container components = null;

		public Installer()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent ()
		{
			this.AfterUninstall += new InstallEventHandler(Installer_AfterUninstall);
			this.AfterInstall += new InstallEventHandler(Installer_AfterInstall);
		}

		private void Installer_AfterInstall(object sender,System.Configuration.Install.InstallEventArgs e)
		{
			try 
			{
				// The settings file is expected beside this installer assembly.
				String arg = System.IO.Path.Combine(
					System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location),"ShopEdge.ini");
				this.RunAppManager(arg);
			}
			catch (Exception)
			{
				MessageBox.Show("Microsoft ActiveSync was not found on this computer. You can download the latest version from Microsoft at www.microsoft.com. Setup cannot continue and will now exit. Please run the installation again after you have ActiveSync installed.", "ShopEdge");
				return;
			}
		}

		private void Installer_AfterUninstall(object sender,System.Configuration.Install.InstallEventArgs e)
		{
			try
			{
				// RunAppManager handles its own failures, so the registry entry is still removed
				// when the sync tool is missing.
				RunAppManager(null);

				RegistryKey swRegistry = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows CE Services\AppMgr\Apps", true);
				// This throws if the Apps key or this subkey is absent, which shows the failure
				// message.
				swRegistry.DeleteSubKeyTree("TELTARO Software ShopEdge 3.0");//name of cab file in registry on pc, used by appmgr on uninstall. no effect if not chosen to be uninstalled in ativesync.
			}
			catch (Exception)
			{
				MessageBox.Show("Uninstall failed!", "ShopEdge");
			}
		}

		/// <summary>
		/// Run Microsoft ActiveSync Application manager
		/// </summary>
		/// <param name="arg"> the argument to be passed to appmgr when running, to do silent install/uninstall that user wont have to pick a station to load.</param>
		private void RunAppManager(string arg)
		{
			try
			{
				RegistryKey swRegistry = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"Software\Microsoft\Windows\CurrentVersion\App Paths\CEAppMgr.exe");
				// The empty name reads the key's default value. If the key is absent, swRegistry
				// is null and the exception lands in the catch below.
				string filePath = swRegistry.GetValue("") as string;
				if (filePath != null)
					//is full path of active sync appmanager.
				{
					// The argument is quoted so spaces survive as one argument (the program path is
					// passed bare: Mono finds no file by a quoted name). A null arg
					// gives an empty argument string, so the app manager starts with no settings
					// file.
					System.Diagnostics.Process.Start(filePath, arg==null?"":string.Format("\"{0}\"", arg));
					//install path is sent to the appmanager to do install and uninstall.
				}
				else
					MessageBox.Show("Microsoft ActiveSync was not found on this computer. You can download the latest version from Microsoft at www.microsoft.com. Setup cannot continue and will now exit. Please run the installation again after you have ActiveSync installed.", "ShopEdge");
			}
			catch (Exception)
			{
				MessageBox.Show("Microsoft ActiveSync was not found on this computer. You can download the latest version from Microsoft at www.microsoft.com. Setup cannot continue and will now exit. Please run the installation again after you have ActiveSync installed.", "ShopEdge");
			}
		}

	}
}
