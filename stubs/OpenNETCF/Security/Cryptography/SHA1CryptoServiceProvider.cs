// Stand-in for OpenNETCF.Security.Cryptography.SHA1CryptoServiceProvider: hands the hashing on to the
// framework's SHA-1.
namespace OpenNETCF.Security.Cryptography
{
	public class SHA1CryptoServiceProvider
	{
		public byte[] ComputeHash(byte[] buffer)
		{
			using (System.Security.Cryptography.SHA1 sha = System.Security.Cryptography.SHA1.Create())
				return sha.ComputeHash(buffer);
		}
	}
}
