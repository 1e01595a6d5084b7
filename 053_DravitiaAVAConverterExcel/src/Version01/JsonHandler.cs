/*
 * Turns a project into text that fits in worksheet cells and back again: it serializes the project
 * to JSON, compresses it, encrypts it with a password, and cuts the result into chunks of at most
 * 32,000 characters. The reverse path takes a single string, decrypts it, decompresses it and then
 * deserializes it, so chunks stored separately have to be joined in order first.
 */
using System;
using System.Collections.Generic;
using Dravitia.AVA.IO;

namespace Dravitia.AVA.Converter.Excel.Version01
{
    internal static class JsonHandler
    {
        public static IEnumerable<string> CompressSerializeAndEncryptProject(Project inputProject, string encryptionPassword)
        {
            if (inputProject == null)
            {
                throw new ArgumentNullException(nameof(inputProject));
            }

            if (encryptionPassword == null)
            {
                throw new ArgumentNullException(nameof(encryptionPassword));
            }

            var jsonSerialized = inputProject.SerializeToJson().Compress().Encrypt(encryptionPassword, 1000);
            // 32,000 keeps each chunk below the 32,767-character cell limit at which SetCellValue
            // truncates. Splitting is lazy and only runs when the caller enumerates the result.
            var splitStrings = SplitStringIntoLength(jsonSerialized, 32000);
            return splitStrings;
        }

        static IEnumerable<string> SplitStringIntoLength(string input, int maxLength)
        {
            var totalLength = input.Length;
            var currentStart = 0;
            // For 70,000 characters the chunks are 32,000, 32,000 and 6,000 long. An empty input
            // yields no chunks.
            var currentLength = maxLength > totalLength ? totalLength : maxLength;

            while (currentStart < totalLength)
            {
                yield return input.Substring(currentStart, currentLength);
                currentStart = (currentStart + maxLength > totalLength) ? totalLength : currentStart + maxLength;
                currentLength = (currentStart + maxLength > totalLength) ? totalLength - currentStart : maxLength;
            }
        }

        public static Project GetProjectFromSerializedCompressedAndEncryptedJson(string rawInput,
            string passwordForDecryption, bool useDravitiaAvaIoDeserializer = true)
        {
            if (passwordForDecryption == null)
            {
                throw new ArgumentNullException(nameof(passwordForDecryption));
            }

            if (string.IsNullOrWhiteSpace(rawInput))
            {
                throw new ArgumentNullException(nameof(rawInput));
            }

            // Undoes the write steps in reverse order. Input that is blank or only whitespace is
            // rejected earlier with ArgumentNullException.
            var decrypted = rawInput.DecryptString(passwordForDecryption).Decompress();
            if (useDravitiaAvaIoDeserializer)
            {
                return JsonHelper.DeserializeFromJson(decrypted);
            }

            return Dravitia.AVA.Converter.Vault.VaultBoy.DeserializeFromJsonVault(decrypted);
        }
    }
}
