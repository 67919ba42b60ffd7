/*
 * Builds a list of serial ports from the Windows CE active-driver registry. Each port is held as a
 * SerialPortInfo pairing a display name with the driver's port name. Refresh fills the list and
 * sets Initialized, and IndexOf looks an entry up by a combined "Port Name" string.
 */
using System;
using System.IO.Ports;

namespace Schnaps
{
    /// <summary>
    /// Summary description for SerialPortInfo.
    /// </summary>
    public class SerialPortInfo
    {
        /// <summary>
        /// Both fields start as empty strings, and the constructor overwrites them with whatever it
        /// is given.
        /// </summary>
        protected string fName = "";
        protected string fPort = "";

        public override string ToString()
        {
            // Display form is "Name (Port)"; for example, name Modem and port COM1 give "Modem
            // (COM1)".
            return fName + " (" + fPort + ")";
        }

        /// <summary>
        /// Constuctor
        /// </summary>
        public SerialPortInfo(string aName, string aPort)
        {
            fName = aName;
            fPort = aPort;
        }

        public string Name
        {
            get { return fName; }
        }

        public string Port
        {
            get { return fPort; }
        }
    }

    
    /// <summary>
    /// Summary description for SerialPortInfos.
    /// </summary>
    public class SerialPortInfos : System.Collections.ArrayList
    {
        public bool Initialized = false;

        /// <summary>
        /// Matches on "Port Name" joined by one space, not on the ToString format: port COM1 with
        /// name Modem matches only "COM1 Modem". Every item is cast to SerialPortInfo, and a value
        /// that is not a string throws on the cast; no match returns -1.
        /// </summary>
        public override int IndexOf(object value)
        {
            for (int i = 0; i < this.Count; i++)
                if (((SerialPortInfo)this[i]).Port + " " +((SerialPortInfo)this[i]).Name == (string)value)
                        return i;
            return -1;
        }

        /// <summary>
        /// Enumerates the subkeys of HKLM\Drivers\Active, one per loaded driver. Results are
        /// appended to whatever the list already holds.
        /// </summary>
        public void Refresh()
        {
            OpenNETCF.Win32.RegistryKey R;
            OpenNETCF.Win32.RegistryKey R2 = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey("Drivers\\Active", false);
            string[] keyNames = R2.GetSubKeyNames();
            for (int i = 0; i < keyNames.Length; i++)
            {
                R = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey("Drivers\\Active\\" + keyNames[i], false);
                string Name = R.GetValue("Name", "").ToString();
                string Key = R.GetValue("Key", "").ToString();
                R.Close(); 
                R.Dispose();
                // A driver is kept only if its Name contains COM, it has a non-empty Key path, and
                // that key's Prefix starts with COM. The entry uses FriendlyName as its name and
                // the active Name as its port.
                if (Name.IndexOf("COM") != -1)
                    if (Key != "")
                    {
                        R = OpenNETCF.Win32.Registry.LocalMachine.OpenSubKey(Key, false);
                        string Prefix = R.GetValue("Prefix", "").ToString();
                        string FriendlyName = R.GetValue("FriendlyName", "").ToString();
                        R.Close(); 
                        R.Dispose();
                        if (Prefix.StartsWith("COM"))
                            this.Add(new SerialPortInfo(FriendlyName, Name));
                    }
            }

            // Set once the scan finishes, whether or not any port was found.
            Initialized = true;
        }
    }
}
