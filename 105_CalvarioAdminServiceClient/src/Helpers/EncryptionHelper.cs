using System.Security.Cryptography;
using System.Text;

namespace Calvario.AdminServiceClient.Helpers
{
    internal class EncryptionHelper
    {
        /// <summary>
        /// Input is encoded as ASCII, so any non-ASCII character becomes '?' before hashing; null
        /// input throws.
        /// </summary>
        public string CreateMD5(string input)
        {
            // Create an MD5 instance for hashing
            using (MD5 md5 = MD5.Create())
            {
                // Convert the input string to a byte array
                byte[] inputBytes = Encoding.ASCII.GetBytes(input);


                // Compute the hash
                byte[] hashBytes = md5.ComputeHash(inputBytes);


                // Convert the byte array to a hexadecimal string
                StringBuilder sb = new StringBuilder();


                // Each byte becomes two uppercase hex digits, so the 16-byte MD5 digest always
                // yields 32 characters, e.g. byte 10 gives "0A".
                for (int i = 0; i < hashBytes.Length; i++)
                {
                    sb.Append(hashBytes[i].ToString("X2"));
                }


                // Return the MD5 hash
                return sb.ToString();
            }
        }
    }
}
