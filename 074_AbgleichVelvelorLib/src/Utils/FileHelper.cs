/*
 * Static file-system helpers. They swap a local drive letter for a network one, add numbered
 * suffixes to make names or paths unique, test whether a file is locked or has an image extension,
 * and replace characters not allowed in file names. CreateUniqueFileName checks candidates against
 * a given list and CreateUniqueFilePath checks them against the disk; both build the candidates
 * through AddSuffix.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Runtime.InteropServices;

namespace AbgleichVelvelor.Lib.Utils
{
    internal class FileHelper
    {
        /// <summary>
        /// ChangeDrive (Lokal I: to Z:)
        /// </summary>
        public static string ChangeDrive(string localFilePath, string networkFilePath)
        {
            string newFilePath = localFilePath;

            // A null or empty argument returns the local path unchanged and untrimmed.
            if (!string.IsNullOrEmpty(localFilePath) && !string.IsNullOrEmpty(networkFilePath))
            {
                string localPath = localFilePath.Trim();
                string networkPath = networkFilePath.Trim();

                // Only drive-letter paths qualify: the network path must not start with a
                // backslash, and both paths need ":\" at positions 1–2.
                if (!networkPath.StartsWith(@"\") && string.Equals(networkPath.Substring(1, 2), @":\") && string.Equals(localPath.Substring(1, 2), @":\"))
                {
                    // Only the network path's drive letter is used, e.g. "I:\Docs\a.pdf" with
                    // "Z:\Share" gives "Z:\Docs\a.pdf".
                    newFilePath = networkPath.Substring(0, 1) + localPath.Substring(1);
                }
            }

            return newFilePath;
        }

        /// <summary>
        /// AddSuffix
        /// </summary>
        public static string AddSuffix(string filePath, string suffix)
        {
            string directoryName = Path.GetDirectoryName(filePath);
            string fileName = Path.GetFileNameWithoutExtension(filePath);
            string extension = Path.GetExtension(filePath);

            // e.g. "C:\x\report.pdf" with " 2" gives "C:\x\report 2.pdf".
            return Path.Combine(directoryName, fileName + suffix + extension);
        }

        /// <summary>
        /// CreateUniqueFileName
        /// </summary>
        public static string CreateUniqueFileName(string fileName, List<string> fileNames)
        {
            string newFileName = fileName;

            // Each suffix is added to the original name, not to the previous try, and the check
            // ignores case; e.g. a list holding "a.txt" and "A 1.txt" gives "a 2.txt".
            for (int c = 1; fileNames.Contains(newFileName, StringComparer.OrdinalIgnoreCase); c++)
            {
                newFileName = AddSuffix(fileName, $" {c}");
            }

            return newFileName;
        }

        /// <summary>
        /// CreateUniqueFilePath
        /// </summary>
        public static string CreateUniqueFilePath(string filePath)
        {
            string newFilePath = filePath;

            // Both an existing directory and an existing file count as taken.
            for (int c = 1; (Directory.Exists(newFilePath) || File.Exists(newFilePath)); c++)
            {
                newFilePath = AddSuffix(filePath, $" {c}");
            }

            return newFilePath;
        }

        /// <summary>
        /// IsFileLocked
        /// </summary>
        public static bool IsFileLocked(string filePath)
        {
            try
            {
                // Opening the file exclusively for read and write succeeds only if no other handle
                // blocks it, and the stream is closed again at once.
                using (FileStream stream = File.Open(filePath,
                           FileMode.Open,
                           FileAccess.ReadWrite,
                           FileShare.None))
                {
                }
            }
            catch (IOException ex)
            {
                // The low 16 bits of the HRESULT hold the Win32 error; a missing file gives 2 and
                // so returns false.
                int errorCode = Marshal.GetHRForException(ex) & ((1 << 16) - 1);

                return errorCode == 32 || errorCode == 33; // ERROR_SHARING_VIOLATION: 0x20 And ERROR_LOCK_VIOLATION: 0x21
            }

            return false;
        }

        private static string[] _ImageFileExtensions = { "BMP", "DIB", "GIF", "JPG", "JPEG", "JPE", "JFIF", "PNG", "TIFF", "TIF", "ICO", "HEIC", "HEIF", "WEBP" };

        public static bool IsImageFile(string filePath)
        {
            if (string.IsNullOrEmpty(filePath)) return false;

            // The dot is stripped and case is ignored, so "photo.JPG" matches; a path with no
            // extension yields "" and returns false.
            return _ImageFileExtensions.Contains(Path.GetExtension(filePath).TrimStart('.'), StringComparer.OrdinalIgnoreCase);
        }

        /// <summary>
        /// ReplaceInvalidFileNameChars
        /// </summary>
        public static string ReplaceInvalidFileNameChars(string fileName, string substString)
        {
            string newFileName = fileName;

            if (!string.IsNullOrEmpty(newFileName))
            {
                // substString may be empty or several characters long; every invalid character is
                // replaced by it.
                Path.GetInvalidFileNameChars().Select(c => c.ToString()).ToList().ForEach(c =>
                {
                    newFileName = newFileName.Replace(c, substString);
                });
            }

            return newFileName;
        }
    }
}
