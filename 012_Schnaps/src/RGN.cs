/*
 * Defines a native-layout rectangle and the modes for combining regions, both passed to coredll
 * region calls.
 */
using System.Runtime.InteropServices; 

namespace Schnaps
{
	[StructLayout(LayoutKind.Sequential)]
	public struct RECT
	{
		public int l, t, r, b; 
	} 

	public enum RgnMode
	{
		/// <summary>
		/// RGN_MIN and RGN_MAX alias the first and last modes, so valid values run from 1 to 5.
		/// </summary>
		RGN_MIN          = RGN_AND, 
		RGN_AND          = 1,  
		RGN_OR           = 2,
		RGN_XOR          = 3,
		RGN_DIFF         = 4,
		RGN_COPY         = 5,
		RGN_MAX          = RGN_COPY 
	} 
}
