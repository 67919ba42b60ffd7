/*
 * Four-byte coordinate request with x at offset 0 and y at offset 2 as 16-bit values. Size, ToData
 * and Parse are virtual, so MapPoint can add bytes after them. Clone is not virtual and builds an
 * XYRequest.
 */
using System;
using System.Text;

namespace Sanktrum.TransmitTypes
{
    /*
     * ushort x;
     * ushort y;
     */

    public class XYRequest : ITransmitType, ICloneable
    {

        public ushort x;
        public ushort y;

        public virtual int Size
        {
            get { return 4; }
        }

        public virtual byte[] ToData()
        {
            byte[] buff = new byte[Size];
            
            Array.Copy(BitConverter.GetBytes(x), 0, buff, 0, 2);
            Array.Copy(BitConverter.GetBytes(y), 0, buff, 2, 2);
            
            return buff;
        }

        /// <summary>
        /// inbuff must hold at least four bytes.
        /// </summary>
        public virtual ITransmitType Parse(byte[] inbuff)
        {
            x = BitConverter.ToUInt16(inbuff, 0);
            y = BitConverter.ToUInt16(inbuff, 2);
            return this;
        }

        public object Clone()
        {
            return new XYRequest().Parse(ToData());
        }

    }
}
