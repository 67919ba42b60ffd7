/*
 * Fixed 8344-byte artefact record: an id, a time value, two flag bytes, 86 reserved bytes, a
 * 5120-byte text description and a 3128-byte image block. ToData and Parse share this layout.
 * SaveToFile and LoadFromFile store it unchanged in a cache file named after the id. Parse also
 * decodes the image block into bitmap, and Clone round-trips through ToData and Parse.
 */
using System;
using System.Text;

using System.Drawing;

using System.IO;

namespace Sanktrum.TransmitTypes
{
    public class ArtefactInfo : ITransmitType, ICloneable, IComparable
    {
        public UInt32 id;
        public UInt32 timet;

        public Byte usable;
        public Byte dropable;

        public Byte[] reserved;

        /// <summary>
        /// Raw image bytes, filled only by Parse. ToData writes these back, so changes to bitmap
        /// are not saved.
        /// </summary>
        private Byte[]  ptr_bitmap;
	
        public String   sz_desc;
        public Bitmap   bitmap;

        public ArtefactInfo()
        {
            id = 0;
            reserved = new Byte[86];
            ptr_bitmap = new Byte[3128];
            bitmap = null;

        }

        public void SaveToFile()
        {
            // Records with id 0 are not cached.
            if (id != 0)
            {
                string path = Shared.SH.Path + "\\cache\\"+id.ToString() + ".art";

                // OpenOrCreate does not truncate, but every record written here has the same size.
                FileStream fS = new FileStream(path, FileMode.OpenOrCreate);
                fS.Write(ToData(), 0, Size);
                fS.Close();
            }
        }

        public void LoadFromFile(string fname)
        {
            byte[] Buff = new byte[Size];

            FileStream fS = new FileStream(fname, FileMode.Open);
            fS.Read(Buff, 0, Size);
            fS.Close();

            Parse(Buff);

        }

        public int Size { get { return 4 + 4 + 1 + 1 + 86 + 5120 + 3128; } }

        public byte[] ToData()
        {
            byte[] buff = new byte[Size];
            byte[] bstr=new byte[5120];

            Array.Copy(BitConverter.GetBytes(id), 0, buff, 0, 4);
            Array.Copy(BitConverter.GetBytes(timet), 0, buff, 4, 4);
            
            buff[8] = usable;
            buff[9] = dropable;

            Array.Copy(reserved, 0, buff, 10, 86);

            // The description starts at offset 96 and must encode to at most 5120 bytes. Unused
            // bytes stay zero.
            bstr=Encoding.Default.GetBytes(sz_desc);

            Array.Copy(bstr, 0, buff, 96, bstr.Length);
            
            Array.Copy(ptr_bitmap, 0, buff, Size-3128, 3128);

            return buff;
        }

        public ITransmitType Parse(byte[] inbuff)
        {
            id	    = BitConverter.ToUInt32(inbuff, 0);
            timet   = BitConverter.ToUInt32(inbuff, 4);

            usable	= inbuff[8];
            dropable= inbuff[9];

            Array.Copy(inbuff, 10, reserved, 0, 86);
            
            // Trim removes the zero padding from both ends.
            sz_desc = Encoding.Default.GetString(inbuff, 96, 5120).Trim('\0');

            Array.Copy(inbuff, Size-3128, ptr_bitmap, 0, 3128);

            MemoryStream str = new MemoryStream(ptr_bitmap, 0, 3128);
            str.Position = 0;
            // The image block must hold a format Bitmap can decode, or Parse throws.
            bitmap = new Bitmap(str);

            return this;
        }

        public object Clone()
        {
            return new ArtefactInfo().Parse(ToData());
        }

        /// <summary>
        /// Orders by id only, and obj must be an ArtefactInfo.
        /// </summary>
        public int CompareTo(object obj)
        {
            ArtefactInfo r = ((ArtefactInfo)obj);
            if ( id < r.id ) return -1;
            if ( id > r.id ) return 1;
            return 0;
        }
    }
}
