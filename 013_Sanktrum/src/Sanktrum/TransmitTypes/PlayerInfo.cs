/*
 * Converts a player record to and from a fixed 3089-byte layout: ids, a timestamp, a 31-byte name,
 * raw flag image bytes with their length, a check byte, a packed colour and 40 reserved bytes.
 * Parse also decodes the flag bytes into a Bitmap. It sets a colour key from the image's top-left
 * pixel, so that colour is transparent when the flag is drawn with ia. Clone makes its copy by
 * passing ToData's output through Parse, and CompareTo orders players by UID.
 */
using System;
using System.IO;
using System.Drawing;
using System.Drawing.Imaging;

namespace Sanktrum.TransmitTypes
{
	/// <summary>
	/// Summary description for PlayerInfo.
	/// </summary>
	public class PlayerInfo:ITransmitType,ICloneable,IComparable
	{
        public uint UIN;
		public uint UID;
        public byte timestamp;
        public string name;
	    public uint flag_length;
        byte[] flag;
        public Bitmap Flag;
        public System.Drawing.Imaging.ImageAttributes ia;
        public bool check;
        uint dw_color;
        public Color color;
        public byte[] reserved;

        public PlayerInfo()
        {
            // ToData copies exactly 3000 flag bytes, so flag must keep at least this length;
            // reserved is copied by its own length into a 40-byte slot.
            this.flag = new byte[3000];
            this.reserved = new byte[40];
            this.ia = new ImageAttributes();

            // A blank 30×30 image is used until Parse decodes a flag.
            this.Flag = new Bitmap(30, 30);
        }
       
       
      
        
        #region ITransmitType Members

        public int Size
        {
            // 3089 bytes: UIN 0, UID 4, timestamp 8, name 9–39, flag_length 40, flag 44–3043,
            // check 3044, colour 3045–3048, reserved 3049–3088.
            get { return (4 + 4 + 1 + 31 + 4 + 3000 + 1 + 4 + 40); }
        }

        public byte[] ToData()
        {
            byte[] buff = new byte[Size];
            Array.Copy(BitConverter.GetBytes(UIN), 0, buff, 0, 4);
            Array.Copy(BitConverter.GetBytes(UID), 0, buff, 4, 4);
            // Encoding.GetBytes throws on a null name, and only the first 31 encoded bytes are
            // kept.
            byte[] temp = System.Text.Encoding.Default.GetBytes(name);
            buff[8] = timestamp;        Array.Copy(temp, 0, buff, 9, Math.Min(temp.Length, 31));
            Array.Copy(BitConverter.GetBytes(flag_length), 0, buff, 40, 4);

            Array.Copy(this.flag, 0, buff, 44, 3000);
            buff[44+3000] = (byte)(((check) ? 1 : 0));
            Array.Copy(BitConverter.GetBytes(dw_color), 0, buff, 44+3000+1, 4);
            Array.Copy(this.reserved, 0, buff, 44+3000+1+4, this.reserved.Length);

            return buff;
        }

        public ITransmitType Parse(byte[] inbuff)
        {

            UIN = BitConverter.ToUInt32(inbuff, 0);
            UID = BitConverter.ToUInt32(inbuff, 4);
            timestamp = inbuff[8];
            name = System.Text.Encoding.Default.GetString(inbuff, 9, 31).Trim('\0');
            flag_length = BitConverter.ToUInt32(inbuff, 40);
            Array.Copy(inbuff, 44, this.flag, 0, 3000);
            // The image is decoded only for a length from 1 to 3000; a zero or larger length keeps
            // the previous Flag.
            if (this.flag_length > 0 && this.flag_length <= (uint)this.flag.Length)
            {
                MemoryStream ms = new MemoryStream();
                ms.Write(flag, 0, (int)flag_length);
                ms.Position = 0;
                Flag = new Bitmap(ms);
                // The same colour is used as the low and high key, so exactly that colour becomes
                // transparent.
                ia.SetColorKey(Flag.GetPixel(0, 0), Flag.GetPixel(0, 0));
            }

            // Any nonzero byte reads as true.
            check = BitConverter.ToBoolean(inbuff,3044);
            dw_color = BitConverter.ToUInt32(inbuff, 3045);
            Array.Copy(inbuff, 3049, this.reserved, 0, 40);


            return this;
        }

        #endregion
        #region ICloneable Members

        public object Clone()
        {
            // The copy decodes its own Bitmap from the flag bytes and gets a new ImageAttributes,
            // so no image objects are shared.
            PlayerInfo t = (PlayerInfo)(new PlayerInfo().Parse(this.ToData()));

            return t;
        }

        #endregion
        #region IComparable Members

        public int CompareTo(object obj)
        {
            PlayerInfo p = (PlayerInfo)obj;
            if (this.UID < p.UID) return -1;
            if (this.UID > p.UID) return 1;
            return 0;
        }

        #endregion
    }
}
