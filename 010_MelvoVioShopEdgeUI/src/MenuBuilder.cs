/*
 * Fills a parent menu item with child items built either from a list of strings or from sort
 * fields, and wires every child's Click to the same handler.
 */
using System;
using System.Windows.Forms;
using System.Collections;
using MelvoVio.ShopEdge.OM;

namespace MelvoVio.ShopEdge.UI
{
    /// <summary>
    /// Summary description for MenuBuilder.
    /// </summary>
    public class MenuBuilder
    {
        
        public static void BuildMenu(MenuItem parentMenuItem, SubMenuEventHandler subMenuEventHandler, ArrayList menuItemTextList)
        {
            MenuItem menuItem;

            // The list must hold only strings, because any other element makes the foreach cast
            // throw. New items are appended after any existing children.
            foreach (string menuItemText in menuItemTextList)
            {
                menuItem = new MenuItem();
                menuItem.Text = menuItemText;
                // Wrapping the handler's Invoke in an EventHandler lets one handler receive every
                // child's click, with the clicked MenuItem as sender.
                menuItem.Click +=new EventHandler(subMenuEventHandler.Invoke);
                parentMenuItem.MenuItems.Add(menuItem);
            }
        }

        public static void BuildMenu(MenuItem parentMenuItem, SubMenuEventHandler subMenuEventHandler, SortFieldList sortFieldList)
        {
            MenuItem menuItem;

            foreach (SortField sortField in sortFieldList)
            {
                menuItem = new MenuItem();
                menuItem.Text = sortField.DisplayName;
                menuItem.Click += new EventHandler(subMenuEventHandler.Invoke);
                // Only a KeyValue exactly equal to "Checked" shows the check mark; null or any
                // other value leaves the item unchecked.
                if (sortField.KeyValue != null && sortField.KeyValue.Equals("Checked"))
                    menuItem.Checked = true;
                parentMenuItem.MenuItems.Add(menuItem);
            }
        }
    }
}
