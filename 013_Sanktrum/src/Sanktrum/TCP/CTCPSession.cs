/*
 * Runs one TCP connection that carries CTCPCmd packets. Post stamps each outgoing command with a
 * two-bit id and queues it only while Online. Each Send takes the oldest queued command,
 * Deflate-compresses its body when it is over 32 bytes, and starts an asynchronous write. Recv
 * blocks until one packet is read, inflates it when flagged, answers anything but an ACK with
 * CMD_ACK, and rejects an id equal to the previous one. Connect must run first, and the lock on
 * link.queue guards state changes, writes and inflation.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using System.Net.Sockets;

using System.Text;


using System.IO;

using Sanktrum.Shared;

using ICSharpCode.SharpZipLib.Zip.Compression;
using ICSharpCode.SharpZipLib.Zip.Compression.Streams;

namespace Sanktrum.TCP
{
    public class CTCPSession
    {
        /// <summary>
        /// Header flag bits. Each NOT_ value is the one-byte complement of a flag, used to clear it
        /// with AND: 0xFD = ~0x02 clears PKT_PACKED.
        /// </summary>
        public enum TCP_PKT
        {
            PKT_VERSION = 0x20,
            PKT_PACKET_EXISTS = 0x08,
            PKT_DATA_EXISTS = 0x04,
            PKT_PACKED = 0x02,
            PKT_RESERVED = 0x01,
            PKT_PACKET_NOT_EXISTS = 0xF7,
            PKT_DATA_NOT_EXISTS = 0xFB,
            PKT_NOT_PACKED = 0xFD
        };

        public enum TCP_STATE
        {
            Online = 5000,
            Offline = 5001
        };

        /// <summary>
        /// Per-connection state, replaced on every Connect. Its queue also serves as the session's
        /// lock object.
        /// </summary>
        private class CTCPLink
        {
            public Queue queue;
            /// <summary>
            /// PostId is the id for the next posted command, and lastIn is the id of the last
            /// received packet.
            /// </summary>
            public byte PostId;
            public byte lastIn;
            public NetworkStream ns;
                        
            public CTCPLink() { queue = new Queue(); PostId = 1; lastIn = 0; }
        };

        private CTCPLink    link;
        private TcpClient   tcpc;
        private TCP_STATE   fState;

        /// <summary>
        /// An empty queue yields a new command with code 0 rather than null.
        /// </summary>
        private CTCPCmd RemoveOut()
        {

            CTCPCmd rm;

            lock (link.queue)
            {
                if (link.queue.Count > 0) rm = (CTCPCmd) link.queue.Dequeue();
                else rm = new CTCPCmd();
            }
            return rm;
 
        }

        public void Post(CTCPCmd cmd)
        {
            lock (link.queue)
            {
                // Commands posted while not Online are dropped without notice.
                if (State != TCP_STATE.Online) return;

                // The id is assigned and then incremented, wrapping after 3, so successive posts
                // get 1, 2, 3, 0, 1. This matches the two header bits that PacketId uses.
                cmd.PacketId = link.PostId++;
                if (link.PostId > 3) link.PostId = 0;

                link.queue.Enqueue(cmd);
            }
        }

        /// <summary>
        /// State goes Offline inside the lock, so concurrent Post calls drop their commands, and
        /// queued commands are discarded.
        /// </summary>
        public void Disconnect()
        {
            lock (link.queue)
            {
                fState = TCP_STATE.Offline;
                if (link.ns != null) link.ns.Close();
                tcpc.Close();
                link.queue.Clear();
            }
        }


        private void AsyncWriteEnd(IAsyncResult iar) {

            // Do nothing
        }

        public bool Send()
        {
            CTCPCmd b = RemoveOut();

            if (b.Cmd != TCP_CMD.CMD_NOOP)
            {
                UInt32 p_size;
                byte[] p_buff;

                // PacketLength excludes the three header bytes, so only bodies over 32 bytes are
                // compressed.
                if (b.PacketLength > 32)
                {

                    // need packing
                    b.PacketHeader.header |= (byte)TCP_PKT.PKT_PACKED;

                    p_size = b.PacketLength;
                    // Sets an upper bound for the Deflate output: a 200-byte body gives 200 + 2 +
                    // 19 = 221, and p_buff is twice that.
                    UInt32 max_pkt = p_size + (p_size / 100) + 19;

                    p_buff = new byte[max_pkt * 2];

                    // Only RawPacket's body from offset 3 on is compressed. The header is written
                    // again below.
                    byte[] p_in = b.RawPacket();
                    MemoryStream ms = new MemoryStream();

                    DeflaterOutputStream zipout = new DeflaterOutputStream(ms, new Deflater(Deflater.BEST_COMPRESSION));

                    zipout.Write(p_in, 3, p_in.Length - 3);
                    zipout.Flush();
                    zipout.Finish();

                    max_pkt = (UInt32)ms.Length;

                    // GetBuffer may be longer than the stream, so only ms.Length bytes are copied,
                    // placed after a 7-byte prefix.
                    Array.Copy(ms.GetBuffer(), 0, p_buff, 7, max_pkt);

                    p_size = max_pkt + 7;

                    // Prefix layout: [0] header, [1-2] command, [3-4] compressed size, [5-6]
                    // uncompressed body size, as Recv reads them. A 200-byte body compressing to
                    // 90 bytes is sent as 97 bytes.
                    p_buff[0] = b.PacketHeader.header;

                    byte[] ch = BitConverter.GetBytes(b.PacketHeader.cmd);
                    Array.Copy(ch, 0, p_buff, 1, 2);

                    ch = BitConverter.GetBytes((UInt16)max_pkt);
                    Array.Copy(ch, 0, p_buff, 3, 2);

                    max_pkt = b.PacketLength;
                    ch = BitConverter.GetBytes((UInt16)max_pkt);
                    Array.Copy(ch, 0, p_buff, 5, 2);
                   
                }
                else
                {
                    // doesn't need packing
                    b.PacketHeader.header &= (byte)TCP_PKT.PKT_NOT_PACKED;

                    p_size = b.PacketLength + 3u;
                    p_buff = b.RawPacket();
                }
                
                try
                {


                    // Success marks the session Online.
                    lock (link.queue)
                    {
                        link.ns.BeginWrite(p_buff, 0, (Int32)p_size, AsyncWriteEnd, new Object());
                        if (fState != TCP_STATE.Online) fState = TCP_STATE.Online;
                    }
                }
                catch
                {
                    // A failed write while Online is reported through SH.Post and not rethrown,
                    // and Send still returns true.
                    if (fState == TCP_STATE.Online)
                    {
                        SH.Post(SH.State.DisconnectAsterik, "Network error. Disconnected.");
                    }
                }

            }
            else
                return false;

            return true;
        }

        /// <summary>
        /// Sends the oldest queued command, which is c only when nothing was queued before it. If
        /// the session is not Online, c is dropped.
        /// </summary>
        public bool Send(CTCPCmd c)
        {
            Post(c);
            return Send();
        }

        private CTCPCmd ErrorCMD(string msg) {
            CTCPCmd err = new CTCPCmd(TCP_CMD.NETWORK_ERROR);
            err.Attach(Encoding.Unicode.GetBytes(msg));            
            return err;
        }

        /// <summary>
        /// Reads exactly count bytes, looping over short reads, and throws when a read returns 0.
        /// With count 100 and a first read of 60, offset becomes 60 and the next read asks for 40.
        /// The remaining-count arithmetic assumes offset starts at 0, as in every call here.
        /// </summary>
        private void HRecv(byte[] buff, int offset, int count)
        {
            int got = count;

            do
            {
                got = link.ns.Read(buff, offset, got);
                if (got == 0) throw new Exception("NETWORK_ERROR");

                offset += got;
                got = count - offset;
            }
            while (got > 0);
        }

        public CTCPCmd Recv()
        {
            CTCPCmd cmd = new CTCPCmd();

            int iStatus = 0;
            int inSize = 0;

            try {
                byte[] unpacked;
                byte[] buff = new byte[50];

                try
                {
                    HRecv(buff, 0, 3);
                }
                catch
                {
                    // While Online, a failed header read becomes a NETWORK_ERROR command.
                    if (State == TCP_STATE.Online)
                    return ErrorCMD("Network error. Disconnected.");
                }

                cmd = new CTCPCmd(buff);

                if ((cmd.PacketHeader.header & (byte)TCP_PKT.PKT_PACKED) != 0)
                {

                    // The four bytes after the header are the compressed size and then the
                    // uncompressed body size, as Send writes them.
                    HRecv(buff, 0, 4);

                    UInt16 csize = BitConverter.ToUInt16(buff, 0);
                    UInt16 sdata = BitConverter.ToUInt16(buff, 2);
                    int offset = 0;

                    buff = new byte[csize];
                    unpacked = new byte[sdata * 2];

                    HRecv(buff, 0, csize);

                    try
                    {
                    lock (link.queue)
                    {
                        {
                            Inflater zipin = new Inflater();

                            zipin.SetInput(buff);

                            // Inflate returns the number of bytes produced, and 0 is treated as
                            // failure.
                            iStatus = zipin.Inflate(unpacked);
                        }
                    }
                    }
                    catch
                    {
                        return ErrorCMD("Error:ZIP:uncompress");
                    }

                    if (iStatus == 0) {

                        return ErrorCMD("ZIP:uncompress:return_code:" + iStatus);
                    }
                    // The inflated body follows RawPacket's body layout. Each step is checked
                    // against the bytes produced and throws into the outer catch when short.
                    if ((cmd.PacketHeader.header & (byte)TCP_PKT.PKT_PACKET_EXISTS) > 0)
                    {
                        inSize = unpacked[0];
                        // Parameter length 8 with 111 bytes inflated gives 1 + 8 = 9, which fits,
                        // so offset moves to 9.
                        if (offset + 1 + inSize > iStatus) throw new Exception("NETWORK_ERROR");

                        offset += 1 + inSize;

                        if (inSize > 40) inSize = 40;
                        cmd.ReadParameters(unpacked, 1, inSize);  // params
                    }

                    if ((cmd.PacketHeader.header & (byte)TCP_PKT.PKT_DATA_EXISTS) > 0)
                    {
                        if (offset + 2 > iStatus) throw new Exception("NETWORK_ERROR");

                        sdata = BitConverter.ToUInt16(unpacked, offset);
                        offset += 2;

                        if (offset + sdata > iStatus) throw new Exception("NETWORK_ERROR");

                        byte[] pd = new byte[sdata];
                        Array.Copy(unpacked, offset, pd, 0, sdata);

                        cmd.Attach(pd);  // data
                    }
                }
                else
                {
                    if ((cmd.PacketHeader.header & (byte)TCP_PKT.PKT_PACKET_EXISTS) != 0)
                    {
                        HRecv(buff, 0, 1);

                        // All declared parameter bytes are read from the stream; only the first 40
                        // are kept.
                        inSize = buff[0];
                        // Handles a length byte above 50, up to 255.
                        if (inSize > buff.Length) buff = new byte[inSize];

                        HRecv(buff, 0, inSize);

                        if (inSize > 40) inSize = 40;
                        cmd.ReadParameters(buff, inSize); 
                    }

                    if ((cmd.PacketHeader.header & (byte)TCP_PKT.PKT_DATA_EXISTS) != 0)
                    {
                        HRecv(buff, 0, 2);
                        UInt16 datasize = BitConverter.ToUInt16(buff, 0);

                        // The exact-size buffer is handed to Attach, which keeps it without
                        // copying.
                        buff = new byte[datasize];
                        HRecv(buff, 0, datasize);

                        cmd.Attach(buff);
                    }
                }

                if (cmd.Cmd != TCP_CMD.CMD_ACK)
                    Send(new CTCPCmd(TCP_CMD.CMD_ACK));

                // Only the previous packet's id is compared, and the packet has already been
                // acknowledged. lastIn starts at 0, so a first packet with id 0 also counts as a
                // repeat.
                if (this.link.lastIn == cmd.PacketId)
                    return ErrorCMD("NETWORK_ERROR: Duplicate packet!");

                link.lastIn = cmd.PacketId;
            }
            catch {
                // Any other failure while Online becomes a protocol error command.
                if (State == TCP_STATE.Online)
                return ErrorCMD("Protocol error. State:" + TCP_STATE.Online);
            }

            return cmd;
        }

        /// <summary>
        /// Connect calls this again, so each connection starts with an empty queue, PostId 1 and
        /// lastIn 0.
        /// </summary>
        private void Init()
        {
            link    = new CTCPLink();
            tcpc    = new TcpClient();
        }
        
        public CTCPSession()
        {
            Init();
            fState = TCP_STATE.Offline;
        }

        // connect
        public void Connect(string hostname, Int32 port)
        {
            Init();

            // On failure the exception reaches the caller and the state is left unchanged.
            tcpc.Connect(hostname, port);
            link.ns = tcpc.GetStream();

            // Online data
            lock (link.queue)
            {
                fState = TCP_STATE.Online;
            }
        }

        public TCP_STATE State
        {
            get { return fState; }
        }
    };
}
