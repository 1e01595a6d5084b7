/*
 * Computes the MD5 digest of a file's full contents and returns it as a 32-character uppercase hex
 * string with no separators.
 */
using System;
using System.IO;
using System.Security.Cryptography;

namespace Common.CS.Utils {
    public class FileHashCalculator {
        public static string CalculateFileHash(string filePath) {
            using (var md5 = MD5.Create()) {
                using (var stream = File.OpenRead(filePath)) {
                    var hash = md5.ComputeHash(stream);
                    // BitConverter gives uppercase pairs joined by dashes, such as "0A-1B";
                    // removing the dashes leaves "0A1B", two characters per byte.
                    return BitConverter.ToString(hash).Replace("-", ""); // Convert to hex string
                }
            }
        }
    }
}
