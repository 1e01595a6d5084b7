using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace Dravitia.Common
{
    public static class StringExtensions
    {
        /// <summary>
        /// Cuts the text to at most maxLength characters; null stays null.
        /// </summary>
        public static string WithMaxLength(this string value, int maxLength)
        {
            return value == null || value.Length <= maxLength ? value : value.Substring(0, maxLength);
        }

        /// <summary>
        /// Replaces every line break by a space; null stays null.
        /// </summary>
        public static string WithoutLinebreaks(this string value)
        {
            return value?.Replace("\r\n", " ").Replace('\r', ' ').Replace('\n', ' ');
        }

        public static bool IsNullOrWhiteSpace(this string value) => string.IsNullOrWhiteSpace(value);

        /// <summary>
        /// Drops control characters (a cell may carry them), keeping the visible text; null stays null.
        /// </summary>
        public static string Sanitize(this string value)
        {
            return value == null ? null : new string(value.Where(c => !char.IsControl(c)).ToArray());
        }

        /// <summary>
        /// GZip of the UTF-8 text, as Base64.
        /// </summary>
        public static string Compress(this string value)
        {
            using (var output = new MemoryStream())
            {
                using (var zip = new GZipStream(output, CompressionMode.Compress))
                {
                    var bytes = Encoding.UTF8.GetBytes(value);
                    zip.Write(bytes, 0, bytes.Length);
                }

                return Convert.ToBase64String(output.ToArray());
            }
        }

        public static string Decompress(this string value)
        {
            using (var zip = new GZipStream(new MemoryStream(Convert.FromBase64String(value)), CompressionMode.Decompress))
            using (var reader = new StreamReader(zip, Encoding.UTF8))
            {
                return reader.ReadToEnd();
            }
        }

        /// <summary>
        /// AES-256 with a key derived from the password (PBKDF2, the given iterations, a random salt), as
        /// Base64 of iterations, salt, IV and cipher text, so DecryptString needs the password only.
        /// </summary>
        public static string Encrypt(this string value, string password, int iterations)
        {
            var salt = new byte[16];
            using (var random = RandomNumberGenerator.Create())
            {
                random.GetBytes(salt);
            }

            using (var aes = CreateAes(password, salt, iterations))
            using (var output = new MemoryStream())
            {
                aes.GenerateIV();
                output.Write(BitConverter.GetBytes(iterations), 0, 4);
                output.Write(salt, 0, salt.Length);
                output.Write(aes.IV, 0, aes.IV.Length);
                using (var crypto = new CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write))
                {
                    var bytes = Encoding.UTF8.GetBytes(value);
                    crypto.Write(bytes, 0, bytes.Length);
                }

                return Convert.ToBase64String(output.ToArray());
            }
        }

        /// <summary>
        /// Reverses Encrypt; a wrong password or changed text ends in a FormatException.
        /// </summary>
        public static string DecryptString(this string value, string password)
        {
            var data = Convert.FromBase64String(value);
            try
            {
                using (var aes = CreateAes(password, data.Skip(4).Take(16).ToArray(), BitConverter.ToInt32(data, 0)))
                {
                    aes.IV = data.Skip(20).Take(16).ToArray();
                    using (var decryptor = aes.CreateDecryptor())
                    {
                        return Encoding.UTF8.GetString(decryptor.TransformFinalBlock(data, 36, data.Length - 36));
                    }
                }
            }
            catch (CryptographicException e)
            {
                throw new FormatException(e.Message, e);
            }
        }

        private static Aes CreateAes(string password, byte[] salt, int iterations)
        {
            var aes = Aes.Create();
            using (var derive = new Rfc2898DeriveBytes(password, salt, iterations))
            {
                aes.Key = derive.GetBytes(32);
            }

            return aes;
        }
    }
}
