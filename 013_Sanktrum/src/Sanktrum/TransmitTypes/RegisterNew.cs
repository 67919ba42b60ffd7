/*
 * 72-byte registration record with password text in bytes 0-19 and sz_id_ide text in bytes 21-70,
 * each capped at its byte limit. Bytes 20 and 71 stay zero. Both fields must be set before ToData.
 * Parse keeps the zero padding, so "abc" comes back as "abc" followed by 17 '\0' characters, in
 * clones too.
 */
using System;
using System.Text;

namespace Sanktrum.TransmitTypes
{
    /*
     * char password[20]
     * char id_ide[50]
     */

    public class RegisterNew : ITransmitType, ICloneable
    {
        public string sz_password;
        public string sz_id_ide;

        public int Size
        {
            get { return 72; }
        }

        public byte[] ToData()
        {
            byte[] buff = new byte[Size];
            byte[] buffstr = Encoding.Default.GetBytes(sz_password);
            Array.Copy(buffstr, 0, buff, 0, buffstr.Length > 20 ? 20 : buffstr.Length);
            buffstr = Encoding.Default.GetBytes(sz_id_ide);

            Array.Copy(buffstr, 0, buff, 21, buffstr.Length > 50 ? 50 : buffstr.Length);            

            return buff;
        }

        public ITransmitType Parse(byte[] inbuff)
        {
            sz_password = Encoding.Default.GetString(inbuff, 0, 20);
            sz_id_ide = Encoding.Default.GetString(inbuff, 21, 50);
            return this;
        }

        public object Clone()
        {
            return new RegisterNew().Parse(ToData());
        }


    }
}
