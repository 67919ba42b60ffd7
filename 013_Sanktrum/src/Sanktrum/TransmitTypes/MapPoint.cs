/*
 * XYRequest's four coordinate bytes plus one height byte at offset 4, five bytes in all.
 */
using System;

namespace Sanktrum.TransmitTypes
{
    public class MapPoint : XYRequest
    {
        public byte height;

        public override int Size
        {
            get { return base.Size + 1; }
        }

        public override byte[] ToData()
        {
            byte[] buff = new byte[Size];
            // base.ToData sizes its buffer from the virtual Size, so it is five bytes, but only
            // its first four are copied.
            Array.Copy(base.ToData(), 0, buff, 0, base.Size);
            buff[base.Size] = height;
            return buff;
        }

        public override ITransmitType Parse(byte[] inbuff)
        {
            base.Parse(inbuff);
            height = inbuff[base.Size];
            return this;
        }

        /// <summary>
        /// XYRequest.Clone is not virtual, so this one runs only through a MapPoint-typed
        /// reference.
        /// </summary>
        public object Clone()
        {
            return new MapPoint().Parse(ToData());
        }
    }
}
