/*
 * Concatenates the encoded bytes of other ITransmitType objects into one growing buffer, so that
 * several records can travel as a single block; Size is the buffer length, or zero while the
 * buffer is empty.
 */
using System;

namespace Sanktrum.TransmitTypes
{
	/// <summary>
	/// Summary description for Transmitter.
	/// </summary>
	public class Transmitter:ITransmitType,ICloneable
	{
		

		private byte[] buff;
		
		public Transmitter()
		{
			this.buff=null;
		}
		
		public void  Add(ITransmitType obj)
		{
			if(obj.Size>0)
			{
				// Each Add makes a new array and copies into it, e.g. a 32-byte unit added to 124
				// bytes gives 156 bytes, with the unit starting at offset 124.
				byte[] tmpbuff=new byte[this.Size+obj.Size];
				if(this.Size>0) Array.Copy(this.buff,0,tmpbuff,0,this.buff.Length);
				Array.Copy(obj.ToData(),0,tmpbuff,Size,obj.Size);
				buff=tmpbuff;
			}
		}

		public int Size
		{
			get
			{
				if(buff!=null) return buff.Length;
				else return 0;
			}
		}

		public byte[] ToData()
		{
			// Returns the internal array itself, or null when nothing has been added.
			return this.buff;
		}

		public ITransmitType Parse(byte[] inbuff)
		{
			this.buff=new byte[inbuff.Length];
			Array.Copy(inbuff,0,this.buff,0,inbuff.Length);
			return this;
		}
		#region ICloneable Members

		public object Clone()
		{
			// Avoids passing a null buffer to Parse.
			if(this.buff==null) return new Transmitter();
			return new Transmitter().Parse(this.ToData());
		}

		#endregion
}
}
