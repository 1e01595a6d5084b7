/*
 * Encrypts text with Triple DES and returns the result as base64, and reverses that. Both
 * directions build the cipher the same way from a key string through CreateDES, so Decrypt only
 * recovers text that was encrypted under the same key string. Plain text is converted as UTF-16 in
 * both directions.
 */
using System;
using static System.Convert;
using System.Security.Cryptography;
using System.Text;

namespace Common.VB.Classes.Cryptography
{
    public class Coding
    {
        private static TripleDES CreateDES(string pstrKey)
        {
            var md5 = new MD5CryptoServiceProvider();
            var des = new TripleDESCryptoServiceProvider();
            // The MD5 of the key's UTF-16 bytes gives a 16-byte key, which is a valid Triple DES
            // key length.
            des.Key = md5.ComputeHash(Encoding.Unicode.GetBytes(pstrKey));
            // BlockSize is 64 bits, so 64/8 - 1 = 7, rounded and plus one gives an 8-byte IV that
            // is identical on every call.
            des.IV = new byte[(int) (Math.Round(des.BlockSize/8d - 1d) + 1)];
            return des;
        }

        public static string Decrypt(string pstrIn, string pstrKey)
        {
            var Buffer = FromBase64String(pstrIn);
            var DES = CreateDES(pstrKey);
            var Decryptor = DES.CreateDecryptor();
            var FinalBlock = Decryptor.TransformFinalBlock(Buffer, 0, Buffer.Length);
            return Encoding.Unicode.GetString(FinalBlock);
        }

        public static string Encrypt(string pstrIn, string pstrKey)
        {
            return ToBase64String(Encryption(pstrIn, pstrKey));
        }

        private static byte[] Encryption(string pstrPlainText, string pstrKey)
        {
            var DES = CreateDES(pstrKey);
            var Encryptor = DES.CreateEncryptor();
            var Buffer = Encoding.Unicode.GetBytes(pstrPlainText);
            return Encryptor.TransformFinalBlock(Buffer, 0, Buffer.Length);
        }
    }
}
