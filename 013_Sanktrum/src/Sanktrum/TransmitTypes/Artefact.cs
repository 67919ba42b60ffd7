/*
 * Reads an artefact record out of a 53-byte buffer by fixed offsets, in machine byte order, and
 * returns the same instance. Writing is not supported, so ToData throws. Clone copies each field
 * into a new instance, and CompareTo orders artefacts by id. Unit.ParseArtefacts cuts its trailing
 * bytes into 53-byte slices and hands each slice to Parse.
 */
using System;

namespace Sanktrum.TransmitTypes
{
	/// <summary>
	/// Summary description for Artefact.
	/// </summary>
	public class Artefact:ITransmitType,ICloneable,IComparable
	{
		public uint id;
		public ushort c_count;
		public ushort t_count;
		public ushort x;
        public ushort y;
		public ushort mdft;
        public byte mdfl;
        public bool is_artefact;

       

        #region ITransmitType Members

        public int Size
        {
            // The record length that callers use to step through packed artefacts; Parse reads
            // only some of these bytes and skips the rest.
            get { return 53; }
        }

        public byte[] ToData()
        {
            throw new Exception("Not supported.");

        }

        public ITransmitType Parse(byte[] inbuff)
        {
            
            id = BitConverter.ToUInt32(inbuff, 0);
            mdft = BitConverter.ToUInt16(inbuff, 12);

            x = BitConverter.ToUInt16(inbuff, 16);
            y = BitConverter.ToUInt16(inbuff, 18);

            t_count = BitConverter.ToUInt16(inbuff,22);

            c_count = BitConverter.ToUInt16(inbuff, 24);

            // Any nonzero byte reads as true.
            is_artefact = ((inbuff[28] > 0) ? true : false);

            mdfl = inbuff[29];

            return this;
        }

        #endregion
        #region ICloneable Members

        public object Clone()
        {
            Artefact a=new Artefact();
            a.id = id;
            a.x = this.x;
            a.y = this.y;
            a.mdft = this.mdft;
            a.mdfl = this.mdfl;
            a.t_count = this.t_count;
            a.c_count = this.c_count;
            a.is_artefact = this.is_artefact;

            return a;
        }

        #endregion
        #region IComparable Members

        public int CompareTo(object obj)
        {
            // The cast throws if obj is not an Artefact, and a null obj fails when a.id is read.
            Artefact a = (Artefact)obj;
            if (this.id < a.id) return -1;
            else if (this.id > a.id) return 1;
            else return 0;
        }

        #endregion
	}
}
