// Stand-in for OpenNETCF.IO.Serial.CommEvent: the handler type of Port.DataReceived.
namespace OpenNETCF.IO.Serial
{
	public delegate void CommEvent();
}
