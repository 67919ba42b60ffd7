namespace ICSharpCode.SharpZipLib.Checksums
{
	/// <summary>
	/// Interface to compute a data checksum used by checked input/output streams.
	/// A data checksum can be updated by one byte or with a byte array. After each
	/// update the value of the current checksum can be returned by calling
	/// <code>Value</code>. The complete checksum object can also be reset
	/// so it can be used again with new data.
	/// </summary>
	public interface IChecksum
	{
		/// <summary>
		/// Returns the data checksum computed so far.
		/// </summary>
		long Value {
			// Held as long so an unsigned 32-bit checksum fits without going negative.
			get;
		}

		/// <summary>
		/// Resets the data checksum as if no update was ever called.
		/// </summary>
		void Reset();
		
		/// <summary>
		/// Adds one byte to the data checksum.
		/// </summary>
		/// <param name = "bval">
		/// the data value to add. The high byte of the int is ignored.
		/// </param>
		void Update(int bval);

		/// <summary>
		/// Updates the data checksum with the bytes taken from the array.
		/// </summary>
		/// <param name="buffer">
		/// buffer an array of bytes
		/// </param>
		void Update(byte[] buffer);
		
		/// <summary>
		/// Adds the byte array to the data checksum.
		/// </summary>
		/// <param name = "buf">
		/// The buffer which contains the data
		/// </param>
		/// <param name="off">
		/// The offset in the buffer where the data starts
		/// </param>
		/// <param name="len">
		/// the number of data bytes to add.
		/// </param>
		void Update(byte[] buf, int off, int len);


	}

}

namespace ICSharpCode.SharpZipLib.Zip.Compression
{
	/// <summary>
	/// This enum contains the names of the different DeflateStrategy
	/// </summary>
	public enum DeflateStrategy
	{
		/// <summary>
		/// The default strategy
		/// </summary>
		Default  = 0,
		/// <summary>
		/// This strategy will only allow longer string repetitions.  It is
		/// useful for random data with a small character set.
		/// </summary>
		Filtered = 1,
		
		/// <summary>
		/// This strategy will not look for string repetitions at all.  It
		/// only encodes with Huffman trees (which means, that more common
		/// characters get a smaller encoding.
		/// </summary>
		HuffmanOnly = 2
	}
}

namespace ICSharpCode.SharpZipLib.Zip
{
	/// <summary>
	/// Defines the contents of the general bit flags field for an archive entry.
	/// </summary>
	public enum CompressionMethod
	{
		/// <summary>
		/// Compression method 'store' : no compression.
		/// </summary>
		Stored = 0,
		/// <summary>
		/// Compression method 'Deflate'
		/// </summary>
		Deflated = 8,
		/// <summary>
		/// Enhanced deflation
		/// Currently unsupported
		/// </summary>
		Deflate64= 9,
		
		/// <summary>
		/// BZip2 compression - not supported by original pkware tools.
		/// This is an experimental feature since no official format has
		/// been decided, so support is subject to change.
		/// </summary>
		BZip2= 11,

		/// <summary>
        /// AES encryptiuon
        /// </summary>
        WinZipAES = 99
	}
}
