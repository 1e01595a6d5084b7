/*
 * Applies a Vigenère shift over a 37-symbol alphabet of letters, digits and hyphen, and Encrypt
 * and Decrypt differ only in the sign of the shift. Both inputs are first uppercased and any
 * symbol outside the alphabet becomes '-', so decrypting returns that normalized text rather than
 * the original.
 */
using System;
using System.Text;
using System.Linq;

namespace Common.VB.Classes.Cryptography
{
    public class Vigenere
    {
        private static char[] _CharSet = new char[] { 'A', 'B', 'C', 'D', 'E', 'F', 'G', 'H', 'I', 'J', 'K', 'L', 'M', 'N', 'O', 'P', 'Q', 'R', 'S', 'T', 'U', 'V', 'W', 'X', 'Y', 'Z', '0', '1', '2', '3', '4', '5', '6', '7', '8', '9', '-' };
        private static string ConvertCharSet(string pstrText)
        {
            string InputText = pstrText.ToUpper();
            var Builder = new StringBuilder();
            foreach (char InputChar in InputText)
            {
                char OutputChar = (_CharSet.Contains(InputChar) ? InputChar : '-');
                Builder.Append(OutputChar);
            }
            return Builder.ToString();
        }
        private static string EncryptDecrypt(string pstrInputText, string pstrKey, bool pbolEncrypt)
        {

            string InputText = ConvertCharSet(pstrInputText);
            string Key = ConvertCharSet(pstrKey);
            int intCharCount = (_CharSet.Length);
            int intKeyLength = (Key.Length);
            var Builder = new StringBuilder();
            int j = 0;
            foreach (char InputChar in InputText)
            {
                // The key repeats by cycling its index, and an empty key makes this divide by zero
                // on any nonempty input.
                int i = (j % intKeyLength);
                var KeyChar = Key[i];
                int KeyShift = Array.IndexOf(_CharSet, KeyChar);
                if (!pbolEncrypt)
                    KeyShift = (KeyShift * -1);
                // Adding the alphabet length keeps the sum nonnegative when decrypting. For
                // example, 'B' (1) with key 'C' (2) encrypts to (1+37+2)%37=3, which is 'D', and
                // decrypts back as (3+37-2)%37=1.
                int CharPosition = (Array.IndexOf(_CharSet, InputChar) + intCharCount + KeyShift) % intCharCount;
                char OutputChar = _CharSet[CharPosition];
                Builder.Append(OutputChar);
                j = (j + 1);
            }
            return Builder.ToString();
        }
        public static string Decrypt(string pstrCipherText, string pstrKey)
        {
            return EncryptDecrypt(pstrCipherText, pstrKey, false);
        }
        public static string Encrypt(string pstrPlainText, string pstrKey)
        {
            return EncryptDecrypt(pstrPlainText, pstrKey, true);
        }
    }
}
