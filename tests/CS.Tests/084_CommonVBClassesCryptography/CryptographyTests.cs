// 084 Common.VB.Classes.Cryptography: encrypt/decrypt round trips of Coding (the one copy, built in Common.VB) and Vigenere.
using System.Security.Cryptography;
using Common.VB.Classes.Cryptography;
using Xunit;

namespace CS.Tests.Cryptography
{
    public class CryptographyTests
    {
        [Fact]
        public void Coding_RoundTrip_GivesTheTextBack_OnlyWithTheSameKey()
        {
            const string text = "Kunde 4711: Kennwort ä€";
            var cipher = Coding.Encrypt(text, "Schlüssel");

            Assert.NotEqual(text, cipher);
            Assert.Equal(text, Coding.Decrypt(cipher, "Schlüssel"));
            string other;
            // A wrong key may make Decrypt throw CryptographicException; that case becomes null,
            // which also counts as not the original text.
            try { other = Coding.Decrypt(cipher, "anders"); } catch (CryptographicException) { other = null; }
            Assert.NotEqual(text, other);
        }

        [Fact]
        public void Vigenere_RoundTrip_UpperCasesTheText_OtherCharactersBecomeDashes()
        {
            // Decrypting with key9 works although Key9 was used to encrypt, so the key's letter
            // case does not matter. The expected text shows the upper-casing and the dashes for
            // the space and the slash.
            var cipher = Vigenere.Encrypt("Lizenz 2024/a7", "Key9");

            Assert.NotEqual("LIZENZ-2024-A7", cipher);
            Assert.Equal("LIZENZ-2024-A7", Vigenere.Decrypt(cipher, "key9"));
        }
    }
}
