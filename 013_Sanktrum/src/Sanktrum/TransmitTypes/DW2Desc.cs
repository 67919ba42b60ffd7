/*
 * Eight-byte pair of 32-bit values, dw1 at offset 0 and dw2 at offset 4, in BitConverter's machine
 * byte order. Clone copies through ToData and Parse.
 */
using System;
using System.Text;

namespace Sanktrum.TransmitTypes
{
    /*
    uint dw1; // 4 bytes
    uint dw2; // 4 bytes
    */

    public class DW2Desc : ITransmitType, ICloneable
    {
        public UInt32 dw1, dw2;
        
        public int Size
        {
            get { return 8; }
        }

        public byte[] ToData()
        {
            byte[] buff = new byte[Size];

            Array.Copy(BitConverter.GetBytes(dw1), 0, buff, 0, 4);
            Array.Copy(BitConverter.GetBytes(dw2), 0, buff, 4, 4);

            return buff;
        }

        /// <summary>
        /// inbuff must hold at least 8 bytes.
        /// </summary>
        public ITransmitType Parse(byte[] inbuff)
        {
            dw1 = BitConverter.ToUInt32(inbuff, 0);
            dw2 = BitConverter.ToUInt32(inbuff, 4);
            return this;
        }

        public object Clone()
        {
            return new DW2Desc().Parse(ToData());
        }
 


    }
}
