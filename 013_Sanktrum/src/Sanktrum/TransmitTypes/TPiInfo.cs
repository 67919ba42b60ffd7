/*
 * Eight-byte record with a player id at offset 0 and a team number at offset 4, where the block
 * comment gives 0 as no team. Clone copies through ToData and Parse.
 */
using System;
using System.Text;

namespace Sanktrum.TransmitTypes
{
    /*
    uint id;	// unique id of my_player
    uint team;   	// 0 or number of team (number > 0) */

    public class TPiInfo : ITransmitType, ICloneable
    {
        public UInt32 id;
        public UInt32 team;

        public int Size
        {
            get { return 8; }
        }

        public byte[] ToData()
        {
            byte[] buff = new byte[Size];

            Array.Copy(BitConverter.GetBytes(id),0,buff,0,4);
            Array.Copy(BitConverter.GetBytes(team),0,buff,4,4);

            return buff;
        }

        /// <summary>
        /// inbuff must hold at least 8 bytes.
        /// </summary>
        public ITransmitType Parse(byte[] inbuff)
        {
            id = BitConverter.ToUInt32(inbuff, 0);
            team = BitConverter.ToUInt32(inbuff, 4);
            return this;
        }

        public object Clone()
        {
            return new TPiInfo().Parse(ToData());
        }
    }
}
