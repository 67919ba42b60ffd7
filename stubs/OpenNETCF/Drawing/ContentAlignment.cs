// Stand-in for OpenNETCF.Drawing.ContentAlignment: where ButtonEx places its image.
namespace OpenNETCF.Drawing
{
	public enum ContentAlignment
	{
		MiddleCenter
	}
}
