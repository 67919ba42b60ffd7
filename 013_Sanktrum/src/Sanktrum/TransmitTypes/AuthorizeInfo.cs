/*
 * 80-byte login record with id at 0, id_game at 4, password text in bytes 8-27 and sz_id_ide text
 * in bytes 29-78. Bytes 28 and 79 are left zero. The setters cut the strings to 20 and 50
 * characters, and ToData caps their encoded bytes at the same limits. Parse reads the strings back
 * without their zero padding, and Clone round-trips through ToData and Parse.
 */
using System;
using System.Text;

namespace Sanktrum.TransmitTypes
{
    /*
        uint id; // id > 0, if new id=0
        uint id_game; // if new - id_game = id!
        byte[20] sz_password;
        byte[50] sz_id_ide;
    */

    public class AuthorizeInfo : ITransmitType, ICloneable
    {

        private string f_sz_password;
        private string f_sz_id_ide;

        public uint id;
        public uint id_game;

        public string sz_password
        {
            get { return f_sz_password; }
            set {
                // This cuts by characters. ToData separately caps the encoded bytes, which can
                // differ from the character count.
                if (value.Length > 20) value = value.Substring(0,20);
                f_sz_password = value; 
            }
        }
        public string sz_id_ide
        {
            get { return f_sz_id_ide; }
            set
            {
                if (value.Length > 50) value = value.Substring(0,50);
                f_sz_id_ide = value;
            }
        }

        public AuthorizeInfo()
        {
            id = 0;
            id_game = 0;
            // Empty strings keep ToData from encoding null.
            sz_password = "";
            sz_id_ide = "";
        }

        public int Size
        {
            get { return 80; } 
        }

        public byte[] ToData()
        {
            byte[] buff = new byte[Size];

            Array.Copy(BitConverter.GetBytes(id), 0,  buff,0,4);
            Array.Copy(BitConverter.GetBytes(id_game),0,buff,4,4);

            byte[] buffstr = Encoding.Default.GetBytes(sz_password);
            // Shorter text leaves zeros: "abc" fills bytes 8-10, and bytes 11-27 stay zero.
            Array.Copy(buffstr, 0, buff, 8, buffstr.Length > 20 ? 20 : buffstr.Length);

            buffstr = Encoding.Default.GetBytes(sz_id_ide);
            Array.Copy(buffstr, 0, buff, 29, buffstr.Length > 50 ? 50 : buffstr.Length);
            return buff;
        }

        public ITransmitType Parse(byte[] inbuff)
        {
            id = BitConverter.ToUInt32(inbuff,0);
            id_game = BitConverter.ToUInt32(inbuff,4);
            sz_password = Encoding.Default.GetString(inbuff,8,20).Trim('\0');
            sz_id_ide = Encoding.Default.GetString(inbuff, 29, 50).Trim('\0');

            return this;
        }

        public object Clone()
        {
            return new AuthorizeInfo().Parse(ToData());
        }
    }
}
