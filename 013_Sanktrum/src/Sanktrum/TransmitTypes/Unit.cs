/*
 * Represents a unit as a fixed 32-byte record: ToData writes the fields at fixed offsets, and
 * Parse reads them back and derives the ranged flag from bit 2 of spec. Some bytes pack more than
 * one value. levter2v holds the level in its high nibble and the terrain in its low nibble, and
 * misc_0 holds sentry in bit 0, mercenary in bit 1 and relation in bits 2–3. Any bytes past the 32
 * are artefact records of 53 bytes each, which ParseArtefacts appends to Artefacts. Setting sentry
 * also sends a command through Shared.SH.tcp.
 */
using System;
using System.Collections;


namespace Sanktrum.TransmitTypes
{
	/// <summary>
	/// Summary description for Unit.
	/// </summary>
	public class Unit:ITransmitType,ICloneable,IComparable
	{
		

		public bool moving;
		/// <summary>
		/// Stays null until AddArtefact creates it.
		/// </summary>
		public ArrayList Artefacts;
		public Queue path;

		public uint id;
		public byte timestamp;
		public uint id_tbl_player;
		public ushort x;
		public ushort y;
		public Type type;
		public byte attack;
		public byte defence;
		public byte rov;
		public byte turns_full;
		public byte turns_real;
		public byte spec;
		public byte spec1;
		public byte spec2;
		public byte build_time;
		public byte build_time_remains;
		private byte levter2v;
		/// <summary>
		/// Not part of the 32-byte record, so ToData, Parse and Clone ignore it.
		/// </summary>
		public int processed;
		public byte hp_full;
		public byte hp_real;
		public byte misc_0;
		public byte kills;
		public byte vs_missile;
		public byte reserved4;
		public byte reserved5;

		public string owner;
		public bool csentry;
		public byte enemy;
		
		/// <summary>
		/// Static. World unit characteristicks...
		/// </summary>
		public static int[] ShootCost=new int[]
											{
												2,//UNIT_PEASANT=0,
												2,//UNIT_SPEARMAN=1,
												2,//UNIT_ARCHER=2,
												2,//UNIT_LIGHT_CAVALRY=3,
												2,//UNIT_HEAVY_CAVALRY=4,
												2,//UNIT_CATAPULT=5,
												2,//UNIT_SWORDSMAN=6,
												2,//UNIT_CRUSADER=7,
												3,//UNIT_ASSASIN=8,
												3,//UNIT_ARBALESTER=9,
												2,//UNIT_HEAVY_SPEARMAN=10,
												4,//UNIT_HORSE_ARBALESTER=11,
												2,//UNIT_SCOUT=12,
												2,//UNIT_MEDICS=13,
												2,//UNIT_SABOTEUR=14,
												2,//UNIT_SAPPER=15,
												2,//UNIT_BOMB=16,
												
											};
		
	

		/// <summary>
		/// A type is stored in one byte at offset 13, and ShootCost is listed in this order and
		/// indexed by these values, so a new type needs a matching ShootCost entry.
		/// </summary>
		public enum Type:int
		{
			UNIT_PEASANT=0,
			UNIT_SPEARMAN=1,
			UNIT_ARCHER=2,
			UNIT_LIGHT_CAVALRY=3,
			UNIT_HEAVY_CAVALRY=4,
			UNIT_CATAPULT=5,
			UNIT_SWORDSMAN=6,
			UNIT_CRUSADER=7,
			UNIT_ASSASIN=8,
			UNIT_ARBALESTER=9,
			UNIT_HEAVY_SPEARMAN=10,
			UNIT_HORSE_ARBALESTER=11,
			UNIT_SCOUT=12,
			UNIT_MEDICS=13,
			UNIT_SABOTEUR=14,
			UNIT_SAPPER=15,
			UNIT_BOMB=16,
		}

        public Unit()
        {
            this.path = null;
            this.moving = false;
            this.Artefacts = null;
            this.processed = 0;
        }
     
        public bool mercenary
        {
            get
            {
                // Bit 1, e.g. misc_0 0x07 gives mercenary true, sentry true and relation 1.
                if ((misc_0 & 0x2) > 0)
                    return true;
                else
                    return false;
            }
        }
        
        public byte level
        {
            get
            {
             // E.g. levter2v 0x35 gives level 3 and terrain 5.
             return (byte)(this.levter2v>>4);
            }
        }

        /// <summary>
        /// Set only by Parse, when bit 2 of spec is set.
        /// </summary>
        private bool _ranged=false;
        
        public bool ranged
        {
            get{   		return _ranged;   }
        }

        public Terrain terrain
        {
            get
            {
                return (Terrain)(this.levter2v&0xF);
            }
            set
            {
                // Clears the old terrain and keeps the level; a Terrain value above 15 would spill
                // into the level bits.
                levter2v &= 0xF0;
                levter2v |= (byte)value;
            }
        }

        public void AddArtefact(Artefact a)
        {
            if (this.Artefacts == null)
                this.Artefacts = new ArrayList();
            this.Artefacts.Add(a);
        }

        public bool sentry
        {
            get
            {
                return(((misc_0 & 0x1) > 0)?true:false);
            }
            set
            {
                // Clears bit 0 and then sets it from value, leaving the other flags untouched.
                misc_0 &= 0xfe;
                misc_0 |=  (byte)((value)?1:0);
                // Every assignment sends a sentry command carrying the current x and y, so the
                // coordinates must already be set.
                Sanktrum.TCP.CTCPCmd cmd = new Sanktrum.TCP.CTCPCmd(Sanktrum.TCP.TCP_CMD.CMD_UNIT_SENTRY);
                cmd.SetPW(1, 1, x);
                cmd.SetPW(1, 2, y);
                Sanktrum.Shared.SH.tcp.Send(cmd);
            }
        }

        public Relation relation
        {
            get
            {
               // Bits 2–3 shifted down give 0–3, e.g. misc_0 0x0C gives 3.
               return ((Relation)((this.misc_0&0xC)>>2))  ;
            }
        }

        public void ParseArtefacts(byte[] inbuff)
        {
            if(inbuff.Length>this.Size)
            {
                // E.g. a 138-byte buffer gives (138 − 32) / 53 = 2 artefacts, at offsets 32 and
                // 85; leftover bytes that do not fill a whole record are ignored, and new
                // artefacts are added to any already in the list.
                int count = (inbuff.Length - this.Size) / 53;
                int offset = 32;
                byte[] abuff = new byte[53];
                for (int i = 0; i < count; i++)
                {
                    Array.Copy(inbuff, offset, abuff, 0, 53);
                    Artefact a = new Artefact();
                    a.Parse(abuff);
                    AddArtefact(a);
                    offset += 53;
                }
            }
        }

        public void CopyFrom(Unit u)
        {
            // Only the 32-byte record is copied; Artefacts then points to the same list as u, and
            // path, moving, owner and the other fields not in the record keep this unit's values.
            this.Parse(u.ToData());
            this.Artefacts = u.Artefacts;
        }
        #region ITransmitType Members

        public int Size
        {
            get { return 32; }
        }

        public byte[] ToData()
        {
            byte[] buff = new byte[Size];
            byte[] tmp;

            // Layout: id 0–3, timestamp 4, player id 5–8, x 9–10, y 11–12, and then one byte each
            // from offset 13 to 31.
            tmp = BitConverter.GetBytes(this.id);                     Array.Copy(tmp, 0, buff, 0, 4);

            buff[4] = timestamp;
            
            tmp = BitConverter.GetBytes(this.id_tbl_player);        Array.Copy(tmp, 0, buff, 5, 4);
            tmp = BitConverter.GetBytes(this.x);                    Array.Copy(tmp, 0, buff, 9, 2);
            tmp = BitConverter.GetBytes(this.y);                    Array.Copy(tmp, 0, buff, 11, 2);
            
            buff[13] = (byte)this.type;
            buff[14] = this.attack;
            buff[15] = this.defence;
            buff[16] = this.rov;
            buff[17] = this.turns_full;
            buff[18] = this.turns_real;
            buff[19] = this.spec;
            buff[20] = this.spec1;
            buff[21] = this.spec2;
            buff[22] = this.build_time;
            buff[23] = this.build_time_remains;
            buff[24] = this.levter2v;
            buff[25] = this.hp_full;
            buff[26] = this.hp_real;
            buff[27] = this.misc_0;
            buff[28] = this.kills;
            buff[29] = this.vs_missile;
            buff[30] = this.reserved4;
            buff[31] = this.reserved5;

            return buff;
        }
         
       

        public ITransmitType Parse(byte[] inbuff)
        {
            
            this.id = BitConverter.ToUInt32(inbuff, 0);
            this.timestamp = inbuff[4];
            this.id_tbl_player = BitConverter.ToUInt32(inbuff, 5);
            this.x = BitConverter.ToUInt16(inbuff, 9);
            this.y =  BitConverter.ToUInt16(inbuff, 11);

            this.type = (Type)inbuff[13];
            this.attack = inbuff[14];
            this.defence = inbuff[15];
            this.rov = inbuff[16];
            this.turns_full = inbuff[17];
            this.turns_real = inbuff[18];
            this.spec = inbuff[19];
            this.spec1 = inbuff[20];
            this.spec2 = inbuff[21];
            this.build_time = inbuff[22];
            this.build_time_remains = inbuff[23];
            this.levter2v = inbuff[24];
            this.hp_full = inbuff[25];
            this.hp_real = inbuff[26];
            this.misc_0 = inbuff[27];
            this.kills = inbuff[28];
            this.vs_missile = inbuff[29];
            this.reserved4 = inbuff[30];
            this.reserved5 = inbuff[31];

            // Bit 2 of spec marks a ranged unit.
            if ((this.spec & 0x4) > 0)
                this._ranged = true;
       
            return this;
        }

        #endregion
        #region ICloneable Members

        public object Clone()
        {
            // The clone gets only the 32-byte record; Artefacts, path, moving, owner and the other
            // fields outside it take their constructor defaults.
            return new Unit().Parse(this.ToData());
        }

        #endregion
        #region IComparable Members

        public int CompareTo(object obj)
        {
            Unit u = (Unit)obj;
            if (this.id < u.id)  return -1;
            if (this.id > u.id) return 1;
            return 0;
        }

        #endregion
}
}
