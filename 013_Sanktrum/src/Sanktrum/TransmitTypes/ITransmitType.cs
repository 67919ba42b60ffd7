/*
 * Fixed-size records: ToData gives Size bytes, and Parse reads them back into itself.
 */
namespace Sanktrum.TransmitTypes
{
    public interface ITransmitType
    {
        int Size { get; }

        byte[] ToData();
        ITransmitType Parse(byte[] inbuff);
    }

}
