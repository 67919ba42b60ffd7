/*
 * Holds six profile strings and encodes them as six 31-byte slots, 186 bytes in all. The slot
 * order is FirstName, SecondName, HomePage, EMail, ICQ, City, which differs from the order the
 * fields are declared in. Save writes the encoded record to a per-user file under a cache folder
 * built from Shared.SH.Path and Shared.SH.UIN. Load reads that file back through Parse and leaves
 * the fields unchanged if anything fails.
 */
using System;
using System.IO;

namespace Sanktrum.TransmitTypes
{
	/// <summary>
	/// Summary description for PersonalData.
	/// </summary>
	public class PersonalData:ITransmitType,ICloneable
	{
		public string FirstName;
		public string SecondName;
		public string HomePage;
		public string City;
		public string ICQ;
		public string EMail;


        public void Save()
        {
         
            // CreateDirectory does nothing when the folder already exists.
            Directory.CreateDirectory(Shared.SH.Path+"\\cache");
            FileStream f = new FileStream(Shared.SH.Path+"\\cache\\pd_"+Shared.SH.UIN.ToString()+".dat", FileMode.Create);
            // FileMode.Create replaces any earlier file with the new 186 bytes.
            f.Write(ToData(), 0, ToData().Length);
            f.Close();
        }

        public void Load()
        {
            // Any exception, such as a missing file, is swallowed, and the fields keep their
            // previous values.
            try
            {
                Directory.CreateDirectory(Shared.SH.Path + "\\cache"); 
                FileStream f = new FileStream(Shared.SH.Path + "\\cache\\pd_"+Shared.SH.UIN.ToString()+".dat", FileMode.Open);
                byte[] buff = new byte[Size];
                // A short file fills only part of the buffer; the remaining bytes stay zero and
                // parse as empty strings.
                f.Read(buff, 0, Size);
                this.Parse(buff);
                f.Close();
            }
            catch 
            {
                
            }
            
        }
		public PersonalData()
		{
		}
		#region ITransmitType Members

		public int Size
		{
			// Six slots of 31 bytes each give 186.
			get { return 31+31+31+31+31+31; }
		}

		public byte[] ToData()
		{
			byte[] buff=new byte[Size];

			byte[] temp;

			// The added zero ends the string on the wire; text that encodes to more than 30 bytes
			// is cut so the last byte of its slot stays zero.
			temp=System.Text.Encoding.Default.GetBytes(this.FirstName+'\0');
			// A null field joined with '\0' becomes just "\0", so it is written as an empty slot
			// instead of throwing.
			Array.Copy(temp,0,buff,0,Math.Min(temp.Length,30));
			temp=System.Text.Encoding.Default.GetBytes(this.SecondName+'\0');
			Array.Copy(temp,0,buff,1*31,Math.Min(temp.Length,30));
			temp=System.Text.Encoding.Default.GetBytes(this.HomePage+'\0');
			Array.Copy(temp,0,buff,2*31,Math.Min(temp.Length,30));
			temp=System.Text.Encoding.Default.GetBytes(this.EMail+'\0');
			Array.Copy(temp,0,buff,3*31,Math.Min(temp.Length,30));
			temp=System.Text.Encoding.Default.GetBytes(this.ICQ+'\0');
			Array.Copy(temp,0,buff,4*31,Math.Min(temp.Length,30));
			temp=System.Text.Encoding.Default.GetBytes(this.City+'\0');
			Array.Copy(temp,0,buff,5*31,Math.Min(temp.Length,30));
			
			return buff;
		}

		public ITransmitType Parse(byte[] inbuff)
		{
			// Each slot is read in full, 31 bytes, including the last byte that ToData always
			// leaves zero.
			this.FirstName=System.Text.Encoding.Default.GetString(inbuff,0,31).Trim('\0');
			this.SecondName=System.Text.Encoding.Default.GetString(inbuff,1*31,31).Trim('\0');
			this.HomePage=System.Text.Encoding.Default.GetString(inbuff,2*31,31).Trim('\0');
			this.EMail=System.Text.Encoding.Default.GetString(inbuff,3*31,31).Trim('\0');
			this.ICQ=System.Text.Encoding.Default.GetString(inbuff,4*31,31).Trim('\0');
			this.City=System.Text.Encoding.Default.GetString(inbuff,5*31,31).Trim('\0');
			
			
			return this;
		}

		#endregion
		#region ICloneable Members

		public object Clone()
		{
			return null;
		}

		#endregion
}//namespace end
}
