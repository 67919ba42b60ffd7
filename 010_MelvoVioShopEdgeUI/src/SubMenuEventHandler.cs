/*
 * Declares a delegate with the usual sender and EventArgs signature.
 */
using System;

namespace MelvoVio.ShopEdge.UI
{

	public delegate void SubMenuEventHandler(object sender, EventArgs args);
}
