using System;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;

namespace MelvoVio.ShopEdge.UI
{
	internal struct SystemMessage
	{
		public IntPtr hwnd;
		public int message;
		public IntPtr wParam;
		public IntPtr lParam;
		public int time;
		public int pt_x;
		public int pt_y;
	}

	/// <summary>
	/// Input modes for the device keypad; the numeric values must stay as they are.
	/// </summary>
	public enum InputMode
	{
		Spell = 0,
		T9 = 1,
		Numbers = 2,
		Text = 3
	}

	// The window messages the program's filters handle (device values).
	public enum WindowMessage
	{
		WM_CLOSE = 0x0010,
		WM_HOTKEY = 0x0312,
		WM_HIBERNATE = 0x03FF,
	}

	// Hotkey ids are 0-based.
	public enum HotKey
	{
		VK_TSOFT1 = 0,
		VK_TSOFT2 = 1,
		VK_TBACK = 2,
		VK_TVOLUMEUP = 3,
		VK_TVOLUMEDOWN = 4,
		VK_TRECORD = 5,
	}

}
