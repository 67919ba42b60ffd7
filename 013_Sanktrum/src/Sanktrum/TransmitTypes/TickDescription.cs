/*
 * 33-byte schedule block: Minutes at 0, Current at 1, seven Days bytes at 2-8 and 24 Hours bytes
 * at 9-32. Size, ToData, Parse and Clone are virtual, so PartyDescription can append its fields
 * after base.Size.
 */
using System;

namespace Sanktrum.TransmitTypes
{
    /*
     * typedef struct _d_s_party
        {
             UCHAR   minutes;
             UCHAR   current;
             UCHAR   days[7];
             UCHAR   hours[24];
        }
        D_S_PARTY,*LPD_S_PARTY
     */

    public class TickDescription : ITransmitType, ICloneable
    {

        public byte   Minutes;
        public byte   Current;
        public byte[] Days;
        public byte[] Hours;

        /// <summary>
        /// Allocated here because ToData and Parse copy fixed counts of 7 and 24 bytes.
        /// </summary>
        public TickDescription()
        {
            Days    = new byte[7];
            Hours   = new byte[24];
        }

        public virtual int Size
        {
            get { return 1 + 1 + 7 + 24; }
        }

        public virtual byte[] ToData()
        {
            // Size is virtual, so for a PartyDescription this buffer is the full 125 bytes with
            // only the first 33 filled.
            byte[] buff = new byte[Size];

            buff[0] = Minutes;
            buff[1] = Current;

            Array.Copy(Days, 0, buff, 2, 7);
            Array.Copy(Hours, 0, buff, 9, 24);

            return buff;
        }

        public virtual ITransmitType Parse(byte[] inbuff)
        {
            Minutes = inbuff[0];
            Current = inbuff[1];

            Array.Copy(inbuff, 2, Days, 0, 7);
            Array.Copy(inbuff, 9, Hours, 0, 24);

            return this;
        }

        public virtual object Clone()
        {
            return new TickDescription().Parse(ToData());
        }

    }
}
