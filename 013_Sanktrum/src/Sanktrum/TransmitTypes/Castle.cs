/*
 * Encodes and decodes a castle as a fixed 124-byte record: ToData writes each field at a fixed
 * offset into a zeroed buffer, and Parse reads the fields back from the same offsets and returns
 * the instance. One byte, tl2v, packs the type in its high nibble and the level in its low nibble.
 * The type setter rewrites the high nibble, and Parse refreshes _type from it, so _type and tl2v
 * stay in step. Clone copies the fields one by one, and CompareTo orders castles by id.
 */
using System;

namespace Sanktrum.TransmitTypes
{
	/// <summary>
	/// Summary description for Castle.
	/// </summary>
	public class Castle:ITransmitType,ICloneable,IComparable
	{
		public uint id;
		public byte timestamp;
		public uint id_tbl_teams;
		public uint id_tbl_players;
		public ushort x;
		public ushort y;
		public bool capital;
		/// <summary>
		/// High four bits are the type and low four bits are the level; level has no setter, so it
		/// changes only through Parse.
		/// </summary>
		private byte tl2v;
        public ushort h_upgrade;
        public ushort h_siege;
		public uint id_sieger;
		public string name;
		public string owner;
		public string kingdom;
        public uint dwAccess;
        

        private byte _type;
        
        public byte type
        {
            get
            {
                return this._type;
            }
            set
            {
                this._type = value;
                // Clears the old type bits and keeps the level, e.g. tl2v 0x35 with type 7 becomes
                // 0x05, then 0x75, and level stays 5.
                tl2v &= 0xf;
                // Only the low four bits of value fit here, so type 0x12 stores 2 in tl2v while
                // _type keeps 0x12.
                tl2v |= (byte)(value << 4);
            }
        }

        public byte level
        {
            get
            {
                // E.g. tl2v 0x75 gives level 5.
                return (byte)(this.tl2v & 0xf);
            }
        }

        #region ITransmitType Members

        public int Size
        {
            get { return 124; }
        }

        public byte[] ToData()
        {
            // A new array is all zeros, so any byte a field leaves unwritten, including string
            // padding, goes out as zero.
            byte[] buff = new byte[Size];
            Array.Copy(BitConverter.GetBytes(id), 0, buff, 0, 4);

            buff[4] = timestamp;
            
            Array.Copy(BitConverter.GetBytes(id_tbl_teams), 0, buff, 5, 4);
            Array.Copy(BitConverter.GetBytes(id_tbl_players), 0, buff, 9, 4);
            Array.Copy(BitConverter.GetBytes(x), 0, buff, 13, 2);
            Array.Copy(BitConverter.GetBytes(y), 0, buff, 15, 2);
            buff[17] = (byte)(((capital)?1:0));
            buff[18] = this.tl2v;
            Array.Copy(BitConverter.GetBytes(h_upgrade), 0, buff, 19, 2);
            Array.Copy(BitConverter.GetBytes(h_siege), 0, buff, 21, 2);
            Array.Copy(BitConverter.GetBytes(id_sieger), 0, buff, 23, 4);
            // Copies the encoded bytes, at most 31 per field; a null name throws.
            byte[] temp = System.Text.Encoding.Default.GetBytes(name);
            // A name of exactly 31 bytes leaves no closing zero, which still reads back because
            // Parse takes a fixed 31 bytes and trims only zeros.
            Array.Copy(temp, 0, buff, 27, Math.Min(temp.Length, 31));
            temp = System.Text.Encoding.Default.GetBytes(owner);
            Array.Copy(temp, 0, buff, 58, Math.Min(temp.Length, 31));
            temp = System.Text.Encoding.Default.GetBytes(kingdom);
            Array.Copy(temp, 0, buff, 89, Math.Min(temp.Length, 31));

            // The string slots cover bytes 27–57, 58–88 and 89–119, so dwAccess fills the last
            // four bytes, 120–123.
            Array.Copy(BitConverter.GetBytes(dwAccess), 0, buff, 120, 4);
            return buff;
        }

        public ITransmitType Parse(byte[] inbuff)
        {

            id = BitConverter.ToUInt32(inbuff, 0);
            this.timestamp = inbuff[4];
            this.id_tbl_teams = BitConverter.ToUInt32(inbuff, 5);
            this.id_tbl_players = BitConverter.ToUInt32(inbuff, 9);
            
            this.x = BitConverter.ToUInt16(inbuff, 13);
            this.y = BitConverter.ToUInt16(inbuff, 15);

            this.capital = ((inbuff[17] > 0) ? true : false);
            this.tl2v = inbuff[18];

            // Rebuilds _type from the packed byte so the type getter matches what was received.
            _type = (byte)(tl2v >> 4);
            
            this.h_upgrade = BitConverter.ToUInt16(inbuff, 19);
            this.h_siege = BitConverter.ToUInt16(inbuff, 21);
            this.id_sieger = BitConverter.ToUInt32(inbuff, 23);
            
            // Trim removes zeros only at the ends, so a zero inside the slot that is followed by
            // nonzero bytes stays in the string.
            name=System.Text.Encoding.Default.GetString(inbuff, 27, 31).Trim('\0');
            owner=System.Text.Encoding.Default.GetString(inbuff, 58, 31).Trim('\0');
            kingdom=System.Text.Encoding.Default.GetString(inbuff, 89, 31).Trim('\0');

            this.dwAccess = BitConverter.ToUInt32(inbuff, 120);
            return this;
        }

        #endregion
        #region ICloneable Members

        public object Clone()
        {
            Castle c = new Castle();
            c.id = this.id;
            c.timestamp = this.timestamp;
            c.id_tbl_teams = this.id_tbl_teams;
            c.id_tbl_players = this.id_tbl_players;
            c.x = this.x;
            c.y = this.y;

            c.capital = this.capital;
            // Both the packed byte and _type are copied so that the clone's type and level agree.
            c.tl2v = this.tl2v;
            c._type = this._type;

            c.h_upgrade = this.h_upgrade;
            c.h_siege = this.h_siege;
            c.id_sieger = this.id_sieger;

            c.name = this.name;
            c.owner = this.owner;
            c.kingdom = this.kingdom;
            c.dwAccess = this.dwAccess;

            return c;
        }

        #endregion
        #region IComparable Members

        public int CompareTo(object obj)
        {
            Castle c = (Castle)obj;
            if (this.id < c.id) return -1;
            if (this.id > c.id) return 1;
            return 0;
        }

        #endregion
    }//end of class
    }//end of NS
