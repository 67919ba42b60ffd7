/*
 * 125-byte game party record: TickDescription's 33-byte schedule, then two ids, a 31-byte name
 * field, map size, user and castle counts, a flag byte and a 40-byte option block. ToData and
 * Parse walk the fields in the same order with a running offset that starts at base.Size. The
 * indexer reads and writes the option block one byte per PD value, and GetMoney reads two of its
 * bytes as one number.
 */
using System;
using System.Text;

namespace Sanktrum.TransmitTypes
{
    /*  typedef struct _d_s_party
        {
            UCHAR   minutes;
            UCHAR   current;
            UCHAR   days[7];
            UCHAR   hours[24];

            UINT    id;
            UINT    id_tbl_map;

            UCHAR   sz_game_name[30];

            USHORT  size_x;
            USHORT  size_y;

            USHORT  users;
            USHORT  online;
            USHORT  castles;
            
            USHORT  castles_left;

            UCHAR   player_exists;
            UCHAR   description[40];
        }
        D_S_PARTY,*LPD_S_PARTY;*/

    public class PartyDescription : TickDescription
    {

        private string f_sz_game_name;

        /// <summary>
        /// Byte positions in the option block: Scoreless is 0, MoneyDesc0 9, MoneyDesc1 10 and AI
        /// 22, so 23 of the 40 bytes have names.
        /// </summary>
        public enum PD
        {
            Scoreless,
            AccessList,
            Frozen,
            Teams,
            Timer,

            NoRandom,
            Quorum,
            QuorumDesc,
            Money,
            MoneyDesc0,
            MoneyDesc1,
            TimerDesc0,
            TimerDesc1,
            Nipple,
            OnlyOne,
            Artefacts,
            Experience, 
            MoneyStart0,
            MoneyStart1,
            MoneyStart2,
            MoneyStart3,
            Eternal,
            AI
        }

        public UInt32 id;
        public UInt32 id_tbl_map;

        /// <summary>
        /// Cut to 30 characters, while the field reserves 31 bytes.
        /// </summary>
        public String sz_game_name
        {
            get { return f_sz_game_name; }
            set
            {
                if (value.Length > 30)
                    value = value.Substring(0, 30);
                f_sz_game_name = value;
            }
        }

        public UInt16 size_x;
        public UInt16 size_y;

        public UInt16 users;
        public UInt16 online;
        public UInt16 castles;
        public UInt16 castles_left;

        public Byte   player_exists;
        private Byte[] desc;

        /// <summary>
        /// Set to today's date at construction. It is not part of Size, ToData or Parse, so a clone
        /// gets the date of cloning.
        /// </summary>
        public DateTime tstamp = DateTime.Today;
        public PartyDescription() { desc = new Byte[40]; }

        public override int Size
        {
            get
            {
                return base.Size +
                        4 +
                        4 +
                        31 +
                        2 + 2 +
                        2 + 2 + 2 + 2 +
                        1 +
                        40;
            }
        }

        public override byte[] ToData()
        {
            byte[] buff = new byte[Size];
            Array.Copy(base.ToData(), 0, buff, 0, base.Size);

            int idx = base.Size;

            Array.Copy(BitConverter.GetBytes(id), 0, buff, idx, 4);
            idx += 4;

            Array.Copy(BitConverter.GetBytes(id_tbl_map), 0, buff, idx, 4);
            idx += 4;

            // sz_game_name must be set before ToData, because its Length is read here. Unused
            // bytes of the field stay zero.
            Encoding.Default.GetBytes(sz_game_name, 0, sz_game_name.Length, buff, idx);
            idx += 31;

            Array.Copy(BitConverter.GetBytes(size_x), 0, buff, idx, 2);
            idx += 2;
            Array.Copy(BitConverter.GetBytes(size_y), 0, buff, idx, 2);
            idx += 2;

            Array.Copy(BitConverter.GetBytes(users), 0, buff, idx, 2);
            idx += 2;
            Array.Copy(BitConverter.GetBytes(online), 0, buff, idx, 2);
            idx += 2;
            Array.Copy(BitConverter.GetBytes(castles), 0, buff, idx, 2);
            idx += 2;
            Array.Copy(BitConverter.GetBytes(castles_left), 0, buff, idx, 2);
            idx += 2;

            buff[idx] = player_exists;
            idx += 1;

            Array.Copy(desc, 0, buff, idx, 40);

            return buff;
        }

        public override ITransmitType Parse(byte[] inbuff)
        {
            base.Parse(inbuff);

            int idx = base.Size;

            id = BitConverter.ToUInt32(inbuff, idx);
            idx += 4;

            id_tbl_map = BitConverter.ToUInt32(inbuff, idx);
            idx += 4;

            // Only 30 of the 31 name bytes are read, and the last is skipped.
            sz_game_name = Encoding.Default.GetString(inbuff, idx, 30).Trim('\0');
            idx += 31;

            size_x = BitConverter.ToUInt16(inbuff, idx);
            idx += 2;
            size_y = BitConverter.ToUInt16(inbuff, idx);
            idx += 2;

            users = BitConverter.ToUInt16(inbuff, idx);
            idx += 2;
            online = BitConverter.ToUInt16(inbuff, idx);
            idx += 2;
            castles = BitConverter.ToUInt16(inbuff, idx);
            idx += 2;
            castles_left = BitConverter.ToUInt16(inbuff, idx);
            idx += 2;

            player_exists = inbuff[idx];
            idx += 1;

            Array.Copy(inbuff, idx, desc, 0, 40);

            return this;
        }

        /// <summary>
        /// Overrides TickDescription.Clone, so a TickDescription reference to a party clones the
        /// whole record.
        /// </summary>
        public override object Clone()
        {
            return new PartyDescription().Parse(ToData());
        }

        public UInt16 GetMoney()
        {
            // Reads bytes 9 and 10, which are MoneyDesc0 and MoneyDesc1. With 0x10 and 0x27 there,
            // a little-endian machine returns 0x2710 = 10000.
            return BitConverter.ToUInt16(desc, 9);
        }

        /// <summary>
        /// The PD value is the byte index, so this[PD.Teams] is desc[3].
        /// </summary>
        public byte this[PD v]
        {
            get { return desc[(int) v]; }
            set { desc[(int) v] = value; }
        }



    }
}
