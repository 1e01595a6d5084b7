/*
 * Static path and file helpers with no shared state apart from the fixed table of image
 * extensions. They swap drive letters, build unique names by adding numbered suffixes (checked
 * against a list or against the file system), test whether a file is exclusively locked, recognise
 * image files by extension and replace characters that are not allowed in file names.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Media.Effects;

namespace Dokumentenmanagement.Utils
{
    class FileHelper
    {
        private static string[] _ImageFileExtensions = { "BMP", "DIB", "GIF", "JPG", "JPEG", "JPE", "JFIF", "PNG", "TIFF", "TIF", "ICO", "HEIC", "HEIF", "WEBP" };

        /// <summary>
        /// Keeps the drive letter of networkFilePath and the rest of localFilePath, so
        /// "C:\Docs\a.pdf" with "N:\Share" gives "N:\Docs\a.pdf"; a target starting with "\" (UNC)
        /// or either input null or empty returns localFilePath unchanged.
        /// </summary>
        public static string ChangeDrive(string localFilePath, string networkFilePath)
        {
            string normalizedFilePath = localFilePath;

            if (!string.IsNullOrEmpty(localFilePath) && !string.IsNullOrEmpty(networkFilePath))
            {
                string adaptedFilePath = localFilePath.Trim();
                string adaptedFile_TargetPath = networkFilePath.Trim();

                // Replace drive (only when both paths start with a drive letter)
                if (!adaptedFile_TargetPath.StartsWith(@"\") && string.Equals(adaptedFile_TargetPath.Substring(1, 2), @":\") && string.Equals(adaptedFilePath.Substring(1, 2), @":\"))
                    normalizedFilePath = adaptedFile_TargetPath.Substring(0, 1) + adaptedFilePath.Substring(1);
            }
            return normalizedFilePath;
        }

        public static string AddSuffix(string filePath, string suffix)
        {
            string directory = Path.GetDirectoryName(filePath);
            string fileName = Path.GetFileNameWithoutExtension(filePath);
            string extension = Path.GetExtension(filePath);

            return Path.Combine(directory, fileName + suffix + extension);
        }

        public static string CreateUniqueFileName(string fileName, List<string> fileNames)
        {
            string newFileName = fileName;

            int counter = 1;
            // Comparison ignores case, and the suffix is always added to the original name, so
            // "a.pdf" becomes "a 1.pdf", then "a 2.pdf", never "a 1 1.pdf".
            while (fileNames.Contains(newFileName, StringComparer.OrdinalIgnoreCase))
            {
                newFileName = AddSuffix(fileName, string.Format(" {0}", counter));
                ++counter;
            }

            return newFileName;
        }

        public static string CreateUniqueFilePath(string filePath)
        {
            string newFilePath = filePath;

            int counter = 1;
            // A path counts as taken if either a directory or a file with that name exists.
            while (Directory.Exists(newFilePath) || File.Exists(newFilePath))
            {
                newFilePath = AddSuffix(filePath, string.Format(" {0}", counter));
                ++counter;
            }

            return newFilePath;
        }

        public static bool IsFileLocked(string filePath)
        {
            try
            {
                // Opening with FileShare.None fails if any other handle is open; the empty block
                // releases the file at once.
                using (FileStream stream = File.Open(filePath, FileMode.Open, FileAccess.ReadWrite, FileShare.None))
                {
                }
            }
            catch (IOException ex)
            {
                // The low 16 bits of the HRESULT hold the Win32 error code; 32 is a sharing
                // violation and 33 a lock violation.
                int errorCode = System.Runtime.InteropServices.Marshal.GetHRForException(ex) & 0xffff;
                // Any other IOException, such as a missing file, reports not locked; other
                // exception types are not caught.
                return errorCode == 32 || errorCode == 33;
            }

            return false;
        }

        public static bool IsImageFile(string filePath)
        {
            if (string.IsNullOrEmpty(filePath))
            {
                return false;
            }
            // The extension is compared without its dot and ignoring case; a path without an
            // extension yields an empty string and so false.
            return _ImageFileExtensions.Contains(Path.GetExtension(filePath).TrimStart('.'), StringComparer.OrdinalIgnoreCase);
        }

        public static string ReplaceInvalidFileNameChars(string fileName, string substString)
        {
            string newFileName = fileName;

            if (!string.IsNullOrEmpty(newFileName))
            {
                // Each invalid character is replaced everywhere by substString, which may be
                // longer or empty.
                Path.GetInvalidFileNameChars().Select(c => c.ToString()).ToList().ForEach(c => newFileName = newFileName.Replace(c, substString));
            }

            return newFileName;
        }
    }
}
