/*
 * Declares the message filter contract that Welcome and WindowManager implement.
 */
using Microsoft.WindowsCE.Forms;

namespace MelvoVio.ShopEdge.UI
{
	public interface IMessageFilter
	{
		bool PreFilterMessage(ref Message m);
	}
}
