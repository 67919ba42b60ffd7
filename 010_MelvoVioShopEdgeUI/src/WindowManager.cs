using System;
using System.Windows.Forms;
using System.Collections;
using Microsoft.WindowsCE.Forms;

namespace MelvoVio.ShopEdge.UI
{
	/// <summary>
	/// Window/UI manager is used to manage the application windows. This Singleton class 
	/// provides functions to create new windows manage windows.
	/// </summary>
	public class WindowManager : IMessageFilter	
	{
	
		/// <summary>
		/// Shared instance used by every screen; constructing it registers it as a message handler,
		/// so static initialization hooks it into message dispatch.
		/// </summary>
		public static WindowManager Windows = new WindowManager();
		
		/// <summary>
		/// Maps a form's type name to the form; NewWindow keys by GetType().Name, so "Welcome" and
		/// "Search" must match the class names.
		/// </summary>
		private Hashtable windowTable = new Hashtable();
		private WhereFrom whereFrom = WhereFrom.None;
		private string whereAt = string.Empty;

		public WhereFrom WhereFrom
		{
			get { return whereFrom; }
			set { whereFrom = value; }
		}

		public string WhereAt
		{
			get { return whereAt; }
		}
	
		#region - constructors -
		
		public WindowManager(Form baseForm)
		{
			// initialize the window table
			windowTable["Welcome"] = baseForm;
			// initialize the where from value
			whereFrom = WhereFrom.None;
		}
	
		public WindowManager()
		{
			// initialize the where from value
			whereFrom = WhereFrom.None;
			ApplicationEx.AddMessageHandler(this);
		}
		
		#endregion
		
		#region - IMessageFilter - interface implementation

		/// <summary>
		/// Only WM_CLOSE has an effect, closing every tracked form; returning false lets other
		/// handlers still see the message.
		/// </summary>
		public bool PreFilterMessage(ref Microsoft.WindowsCE.Forms.Message m)
		{
			switch ((WindowMessage)m.Msg)
			{
				case WindowMessage.WM_CLOSE:
					DisposeWindows();
					break;

				case WindowMessage.WM_HIBERNATE:
					break;

				default:
					break;

			}
			// allow further message processing
			return false;
		}

		#endregion

		#region - Window creation / management -
					
		/// <summary>
		/// Creates a new window to be stored in the table.  
		/// </summary>
		/// <param name="window">Createed window</param>
		public void NewWindow(Form window)
		{
			try
			{
				string windowName = window.GetType().Name;
				
				// A type gets at most one tracked form: an existing instance of the same type is
				// closed before being replaced.
				if (windowTable[windowName] is Form)
				{				
					try 
					{ 
						((Form)windowTable[windowName]).Close(); 
					}
					catch (Exception) { }
				}
				
				// update the windows table with the new window
				windowTable[windowName] = window;
				// The form is shown only after it is stored, because ShowWindow looks it up by
				// name.
				ShowWindow(windowName);
			}
			catch (Exception) 
			{
			}
		}

		/// <summary>
		/// The origin is recorded before the window is created, so the new form can read WhereFrom
		/// while it is set up.
		/// </summary>
		public void NewWindow(Form window, WhereFrom whereFrom)
		{
			try
			{
				this.whereFrom = whereFrom;				
				NewWindow(window);
			}
			catch (Exception) 
			{
			}
		}
			
		
		/// <summary>
		/// Shows the window selected
		/// </summary>
		/// <param name="windowToShow"></param>
		public void ShowWindow(string windowToShow)
		{
			try
			{
				if (windowTable[windowToShow] is Form)
				{
					whereAt = windowToShow;
					Form form = (Form)windowTable[windowToShow];
					try 
					{ 
						form.Show(); 
						form.BringToFront();
						form.Activate();
						form.Focus();
						// The device raised the form's GotFocus here (the screens refresh their Cart menu in
						// it); the desktop gives focus to a child control instead, so it is raised directly.
						typeof(Control).GetMethod("OnGotFocus", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(form, new object[] { EventArgs.Empty });
					}
					catch (Exception) { }
				}
			}
			catch (Exception) 
			{
			}
		}

		public void ShowWindow(string windowToShow, WhereFrom whereFrom)
		{
			try
			{
				this.whereFrom = whereFrom;
				ShowWindow(windowToShow);
			}
			catch (Exception) 
			{
			}
		}

		#endregion

		#region - Window Manager helper methods -
		
		/// <summary>
		/// This method returns true if the specified window does exist.
		/// </summary>
		/// <param name="windowName">Name of the window to be searched for</param>
		public bool DoesWindowExist(string windowName)
		{
			try
			{
				if (windowTable[windowName] is Form)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
			catch (Exception) 
			{
			}
			return false;
		}
		

		/// <summary>
		/// This method returns the specified window, or null if it does not exist.
		/// </summary>
		/// <param name="windowName">Name of the window to be searched for</param>
		public Form GetWindow(string windowName)
		{
			try
			{
				if (this.DoesWindowExist(windowName))
				{
					return (Form)windowTable[windowName];
				}
				else
				{
					return null;
				}
			}
			catch (Exception) 
			{
			}
			return null;
		}

		/// <summary>
		/// This method should be called only when the locale is changed. It will destory all 
		/// the windows available except for the search and welcome window.
		/// </summary>
		public void LocaleChanged()
		{
			try
			{
				// Closing forms inside the enumeration assumes Close does not change windowTable;
				// an exception ends the loop silently.
				foreach (string windowKey in windowTable.Keys)
				{
					if (!(windowKey.Equals("Search"))
						&& !(windowKey.Equals("Welcome")))
					{
						((Form)windowTable[windowKey]).Close();
					}
				}

				// Only these four entries are dropped; any other closed form stays in the table
				// and is still reported by DoesWindowExist.
				windowTable.Remove("SearchResults");
				windowTable.Remove("ItemDetails");
				windowTable.Remove("ShoppingCart");
				windowTable.Remove("ItemReview");
			}
			catch
			{
			}
		}
	
		/// <summary>
		/// Disposes all the windows in the table.
		/// </summary>
		private void DisposeWindows()
		{
			try
			{
				// Any entry that is not a Form throws here, the catch swallows it and the table is
				// not cleared.
				foreach (string windowKey in windowTable.Keys)
				{
					((Form)windowTable[windowKey]).Close();
				}
				windowTable.Clear();
			}
			catch {}
		}
	
		#endregion
	}
}
