/*
 * Static helpers that fetch a localized string from the resource set named after the current
 * language, and post an input-mode message to the window that has focus.
 */
using System;
using System.Reflection;
using System.Resources;
using System.Runtime.InteropServices;
using Microsoft.WindowsCE.Forms;

namespace SPExcel
{
	public class Tools
	{
        [DllImport("coredll")]
        private static extern IntPtr GetFocus();

        private Tools() {	}

        /// <summary>
        /// As a side effect, this sets Config.CurrentLanguage to "fr" when it is empty.
        /// </summary>
        public static string GetText(string item)
		{
			string valeur="";

			// The null test comes before Length, so an unset language falls back to "fr".
			if (Config.CurrentLanguage==null || Config.CurrentLanguage.Length==0)
			{
				Config.CurrentLanguage="fr";
			}
			
			// On retourne le chaine correspondante à la langue courante
			Assembly assembly = Assembly.GetCallingAssembly();
			// A new ResourceManager is built on every call, from the assembly that called this
			// method.
			ResourceManager rm = new ResourceManager("SPExcel." + Config.CurrentLanguage, assembly);
			try
			{
				// A missing resource set throws and is caught, leaving "", while a missing key
				// returns null.
				valeur=rm.GetString(item);
			}
			catch{}

			return (valeur);

		}

        public static void SetInputMode(InputModes InputMode)
        {
            IntPtr wParam = IntPtr.Zero;
            IntPtr lParam = new IntPtr((int)InputMode);

            // The message goes to whichever window has focus when this is called, and the mode
            // value is passed in lParam.
            IntPtr hWnd = GetFocus();
            Message m = Message.Create(hWnd, 222, wParam, lParam);

            MessageWindow.PostMessage(ref m);
        }

        public enum InputModes : int
        {
            IM_SPELL = 0,
            IM_AMBIG = 1,
            IM_NUMBERS = 2
        }

        public enum DisplayMenu
        {
            Main,
            EditCell
        }
        public enum DataTypes : int
        {
            Formulas,
            Values
        }
	}
}
