/*
 * Builds and reads one protocol packet: a header byte, a 16-bit command code, an optional block of
 * up to 40 parameter bytes and an optional data block. Flag bits from CTCPSession.TCP_PKT in the
 * header record which blocks are present. The parameter and data setters turn them on, and the
 * Clear methods turn them off. Data comes either from Attach, as raw bytes or a UTF-16 string, or
 * from key/value attributes set through the indexer. Those attributes are serialized as XML into
 * the data buffer only when PacketLength or RawPacket next runs.
 */
using System;
using System.Text;

using System.Xml;

namespace Sanktrum.TCP
{
    public class CTCPCmd
    {
        /// <summary>
        /// The byte-array constructor takes byte 0 as the header and bytes 1-2 as the command, in
        /// BitConverter's machine byte order.
        /// </summary>
        public class PacketHdr
        {            
            /// <summary>
            /// Bits 6-7 hold the packet id (see PacketId), and the lower six bits hold TCP_PKT
            /// flags.
            /// </summary>
            public byte     header;
            public UInt16   cmd;

            public PacketHdr()
            {
                cmd = 0;
                header = 0;
            }

            public PacketHdr(byte[] ptr)
            {
                header = ptr[0];
                cmd = BitConverter.ToUInt16(ptr, 1);
            }
        }
        
        public class Packet : PacketHdr
        {
            public byte[] param;
            public byte length;
            public UInt16 data_length;

            void Init()
            {
                // 0x20 is PKT_VERSION. It is ORed in after any received header byte was read, so a
                // parsed packet keeps its own flags and also gains this bit.
                header |= 0x20;
                // The buffer is fixed at 40 bytes, which is why received parameter blocks are cut
                // to 40.
                param = new byte[40];
                length = 0;
                data_length = 0;
            }
            public Packet()
            {
                Init();
            }
            public Packet(byte[] ptr):base(ptr)
            {
                Init();
            }
        }

        public void ClearPacket()
        {
            pkt.length = 0;
            // ORing the flag in and then XORing it out clears it whatever its prior state: header
            // 0x2C gives 0x2C | 0x08 = 0x2C, then 0x2C ^ 0x08 = 0x24. The parameter bytes
            // themselves stay in place.
            pkt.header |= (byte)CTCPSession.TCP_PKT.PKT_PACKET_EXISTS;
            pkt.header ^= (byte)CTCPSession.TCP_PKT.PKT_PACKET_EXISTS;
        }
        public void ClearData()
        {
            pkt.data_length = 0;
            pkt.header |= (byte)CTCPSession.TCP_PKT.PKT_DATA_EXISTS;
            pkt.header ^= (byte)CTCPSession.TCP_PKT.PKT_DATA_EXISTS;
            data = null;
        }
        public void Clear()
        {
            ClearData();
            ClearPacket();
        }

        private Packet      pkt;

        /// <summary>
        /// xml holds a single root element named "pkt" (xmle), and the indexer stores key/value
        /// pairs as its attributes.
        /// </summary>
        private XmlDocument xml;
        private XmlElement  xmle;
        
        /// <summary>
        /// The indexer setter sets this to defer XML serialization, and PrepareXmlData clears it
        /// only when it actually writes data.
        /// </summary>
        private bool        IsNeedXmlData;

        private byte[]      data;

        private void PrepareXmlData()
        {
            // With no attributes, for example after Attach removed them, nothing is written, so
            // attached raw data is kept.
            if (xmle.Attributes.Count > 0)
            {
                
                System.IO.MemoryStream mStream = new System.IO.MemoryStream(1024);
                xml.Save(mStream);
                data = mStream.ToArray();
                pkt.header |= (byte)CTCPSession.TCP_PKT.PKT_DATA_EXISTS;
                pkt.data_length = (UInt16)data.Length;
                IsNeedXmlData = false;
            }
        }

        private void Init()
        {
            xml = new XmlDocument();
            xmle = xml.CreateElement("pkt");
            xml.AppendChild(xmle);
            IsNeedXmlData = false;
        }

        public CTCPCmd()
        {
            Init();
            pkt = new Packet();
        }

        /// <summary>
        /// Only the first three bytes of inref are read. Parameters and data are added afterwards
        /// with ReadParameters and Attach, as CTCPSession.Recv does.
        /// </summary>
        public CTCPCmd(byte[] inref)
        {
            Init();
            pkt = new Packet(inref);
        }

        public CTCPCmd(TCP_CMD c)
        {
            Init();
            pkt = new Packet();            
            Cmd = c;
        }

        /// <summary>
        /// Returns a copy of the first data_length bytes, or null when the data flag is clear.
        /// Attributes set through the indexer reach data only after PacketLength or RawPacket has
        /// run.
        /// </summary>
        public byte[] GetData()
        {
            if ((pkt.header & (byte)CTCPSession.TCP_PKT.PKT_DATA_EXISTS) > 0)
            {
                byte[] g = new byte[pkt.data_length];
                Array.Copy(data, 0, g, 0, pkt.data_length);
                return g;
            }
            return null;
        }

        /// <summary>
        /// Copies block idx of size bytes, starting at idx * size: idx 2 with size 100 copies bytes
        /// 200-299. The range must lie inside data.
        /// </summary>
        public byte[] GetDataChunk(int idx, int size)
        {
            if ((pkt.header & (byte)CTCPSession.TCP_PKT.PKT_DATA_EXISTS) > 0)
            {
                byte[] g = new byte[size];
                Array.Copy(data, idx * size, g, 0, size);
                return g;
            }
            return null;
        }

        public int DataLength
        {
            get { return pkt.data_length; }
        }

        /// <summary>
        /// Wire layout: [0] header, [1-2] command, then, if parameters are flagged, a length byte
        /// and that many parameter bytes, then, if data is flagged, a 2-byte data length and the
        /// data.
        /// </summary>
        public byte[] RawPacket()
        {
            byte[] temp;

            // Reading PacketLength first also serializes pending XML, so data_length is current
            // when the buffer is sized.
            int psize = PacketLength + 3;
            byte[] buff = new byte[psize];

            buff[0] = pkt.header;

            temp = BitConverter.GetBytes(pkt.cmd);
            Array.Copy(temp, 0, buff, 1, 2);            

            int idx = 3;

            if ((pkt.header & (byte)CTCPSession.TCP_PKT.PKT_PACKET_EXISTS) > 0)
            {
                buff[idx] = pkt.length;
                // Moves past the length byte and the parameters: length 8 takes idx from 3 to 12,
                // and the parameters land at offset 4.
                idx += (pkt.length + 1);

                Array.Copy(pkt.param, 0, buff, 4, pkt.length);
            }

            if ((pkt.header & (byte)CTCPSession.TCP_PKT.PKT_DATA_EXISTS) > 0)
            {
                if (IsNeedXmlData)           PrepareXmlData();
                                
                temp = BitConverter.GetBytes(pkt.data_length);
                Array.Copy(temp, 0, buff, idx, 2);
                idx += 2;

                Array.Copy(data, 0, buff, idx, pkt.data_length);                
            }

            return buff;
        }

        /// <summary>
        /// A two-bit id (0-3) is stored in the header's top bits: header 0xAC gives 0xAC &gt;&gt; 6
        /// = 2.
        /// </summary>
        public byte PacketId
        {
            get { return (byte)(pkt.header >> 6); }

            set
            {

                // Shifting the byte left and then right by two drops the old id and keeps the six
                // flag bits: 0xAC becomes 0xB0, then 0x2C.
                byte l = (byte)(pkt.header<<2);
                l >>= 2;

                UInt16 v = value;
                // The id moves into bits 6-7: value 3 gives 0xC0, and 0xC0 | 0x2C = 0xEC. Any
                // higher bits are lost in the byte cast.
                v <<= 6;
                
                pkt.header = (byte)(v | l);
            }
        }
        /// <summary>
        /// Gives the body size after header and command. This is one length byte plus the
        /// parameters when flagged, and two length bytes plus the data when flagged. Parameters of
        /// 8 bytes and 100 data bytes give 9 + 102 = 111, and RawPacket then allocates 114 bytes.
        /// </summary>
        public UInt16 PacketLength
        {
            get
            {
                UInt16 rs = 0;

                int lb = (pkt.header & (byte)CTCPSession.TCP_PKT.PKT_PACKET_EXISTS);
                if (lb != 0) rs += (UInt16)(pkt.length+1);

                lb = (pkt.header & (byte)CTCPSession.TCP_PKT.PKT_DATA_EXISTS);
                if (lb != 0)
                {
                    if (IsNeedXmlData)
                                        PrepareXmlData();

                    rs += (UInt16)(pkt.data_length+2);
                }
                return rs;
            }
        }
        /// <summary>
        /// Returns the internal packet itself, so header writes through it, as CTCPSession.Send
        /// makes, change this command.
        /// </summary>
        public PacketHdr    PacketHeader
        {
            get { return pkt; }
        }
        public TCP_CMD      Cmd
        {
            get { return (TCP_CMD) pkt.cmd; }
            set { pkt.cmd = (UInt16) value; }
        }

        /// <summary>
        /// Encoding.Unicode is UTF-16 little-endian, so "ab" attaches 4 bytes. Removing the
        /// attributes stops a later XML serialization from replacing this data.
        /// </summary>
        public void Attach(string buf)
        {
            data = Encoding.Unicode.GetBytes(buf);
            pkt.header |= (byte)CTCPSession.TCP_PKT.PKT_DATA_EXISTS;            
            pkt.data_length = (UInt16)data.Length;
            xmle.Attributes.RemoveAll();
        }

        /// <summary>
        /// Keeps a reference to buf instead of a copy, so later changes to the caller's array show
        /// up in the packet.
        /// </summary>
        public void Attach(byte[] buf)
        {
            data = buf;
            pkt.header |= (byte)CTCPSession.TCP_PKT.PKT_DATA_EXISTS;
            pkt.data_length = (UInt16)buf.Length;
            xmle.Attributes.RemoveAll();
        }

        /// <summary>
        /// Reads 32-bit slot idx, counted from 1: idx 1 is bytes 0-3 and idx 2 is bytes 4-7. The
        /// 40-byte buffer holds slots 1 to 10.
        /// </summary>
        public uint GetP(int idx)
        {
            return BitConverter.ToUInt32(pkt.param, (idx - 1) * 4);
        }

        public void SetP(int idx, uint val)
        {
            byte[] temp = BitConverter.GetBytes(val);
            // The used length grows to the end of the slot and never shrinks: setting slot 3 makes
            // length at least 12.
            byte cidx = (byte)(idx * 4);
                        
            if (pkt.length < cidx) pkt.length = cidx;

            Array.Copy(temp, 0, pkt.param, (idx - 1) * 4, 4);
            pkt.header |= (byte)CTCPSession.TCP_PKT.PKT_PACKET_EXISTS;
        }

        /// <summary>
        /// Reads 16-bit half col (1 or 2) of slot idx: idx 2, col 2 reads bytes 6-7.
        /// </summary>
        public UInt16 GetPW(int idx, int col)
        {
            return BitConverter.ToUInt16(pkt.param, (idx - 1) * 4 + (--col) * 2);
        }

        public void SetPW(int idx, int col, UInt16 val)
        {
            byte[] temp = BitConverter.GetBytes(val);
            byte cidx = (byte)((idx - 1) * 4 + (col - 1) * 2);

            // Length is raised to cover the written half-word: idx 2, col 1 gives cidx 4 and
            // length at least 6.
            if (pkt.length < cidx + 2) pkt.length = (byte)(cidx + 2);

            Array.Copy(temp, 0, pkt.param, cidx, 2);
            pkt.header |= (byte)CTCPSession.TCP_PKT.PKT_PACKET_EXISTS;
        }

        /// <summary>
        /// Reads byte col (1-4) of slot idx: idx 2, col 3 reads param[6].
        /// </summary>
        public byte GetPB(int idx, int col)
        {
            byte cidx = (byte)((idx - 1) * 4 + (--col) * 1);
            return pkt.param[cidx];
        }

        public void SetPB(int idx, int col, byte val)
        {
            byte cidx = (byte)((idx - 1) * 4 + (--col) * 1);

            if (pkt.length < cidx + 1) pkt.length = (byte)(cidx + 1);

            pkt.param[cidx] = val;
            pkt.header |= (byte)CTCPSession.TCP_PKT.PKT_PACKET_EXISTS;
        }

        /// <summary>
        /// Copies the first c bytes of from and sets the used length, so c must not exceed 40. The
        /// parameter flag is not set here, because received headers already carry it.
        /// </summary>
        public void ReadParameters(byte[] from, int c)
        {
            pkt.param.Initialize();
            Array.Copy(from, 0, pkt.param, 0, c);
            pkt.length = (byte)c;
        }

        public void ReadParameters(byte[] from, int start, int length)
        {
            pkt.param.Initialize();
            Array.Copy(from, start, pkt.param, 0, length);
            pkt.length = (byte)length;
        }

        /// <summary>
        /// The getter returns null for a missing key, because GetNamedItem then yields null and the
        /// failing dereference is caught.
        /// </summary>
        public string this[string key]
        {
            get
            {
                try
                {
                    return xmle.Attributes.GetNamedItem(key).Value;
                }
                catch
                {
                    return null;
                }
            }

            set
            {
                // Only marks the XML as pending and flags data. The bytes are built when the
                // packet's length or raw form is next requested.
                IsNeedXmlData = true;
                pkt.header |= (byte)CTCPSession.TCP_PKT.PKT_DATA_EXISTS;
                xmle.SetAttribute(key, value);
            }
        }


    }
}
