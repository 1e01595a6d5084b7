/*
 * Lets the user pick a WIA scanner and an item through the WIA common dialogs. It transfers pages
 * as JPEG into uniquely named files under a given temp folder and returns their paths in scan
 * order, and ConvertImageToPdf can then put such files onto A4 PDF pages. The public DoScan opens
 * the device dialog and hands the chosen device to the private overload. That overload loops over
 * transfers and, after each round, reads the device's document-handling properties to decide
 * whether the feeder has another sheet. ConvertImageToWpfImage separately turns a System.Drawing
 * image into a WPF BitmapImage.
 */
using Dokumentenmanagement.Interfaces;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using WIA;

namespace Dokumentenmanagement.Utils
{
    internal class Scan
    {
        // Constants for WIA formats
        private const string wiaFormatBMP = "{B96B3CAB-0728-11D3-9D7B-0000F81EF32E}";
        /// <summary>
        /// Transfer format passed to every ShowTransfer call in the page loop; it matches the .jpg
        /// extension the pages are saved under.
        /// </summary>
        private const string wiaFormatJPG = "{B96B3CAE-0728-11D3-9D7B-0000F81EF32E}";
        private const string WIA_IPS_PAGE_SIZE = "3097";

        // Page size constants
        private const int A4 = 0;
        /// <summary>
        /// Property IDs are built from spaced base values: WIA_DIP_FIRST is 2, and each +1024 gives
        /// DPA 1026, DPC 2050 and DPS 3074, so the handling status is 3087 and the handling select
        /// is 3088.
        /// </summary>
        private class WIA_PROPERTIES
        {
            public const uint WIA_RESERVED_FOR_NEW_PROPS = 1024;
            public const uint WIA_DIP_FIRST = 2;
            public const uint WIA_DPA_FIRST = WIA_DIP_FIRST + WIA_RESERVED_FOR_NEW_PROPS;
            public const uint WIA_DPC_FIRST = WIA_DPA_FIRST + WIA_RESERVED_FOR_NEW_PROPS;
            public const uint WIA_DPS_FIRST = WIA_DPC_FIRST + WIA_RESERVED_FOR_NEW_PROPS;
            public const uint WIA_DPS_DOCUMENT_HANDLING_STATUS = WIA_DPS_FIRST + 13;
            public const uint WIA_DPS_DOCUMENT_HANDLING_SELECT = WIA_DPS_FIRST + 14;
        }

        /// <summary>
        /// Bit flags masked against property values in the page loop; only FEEDER is read there.
        /// </summary>
        private class WIA_DPS_DOCUMENT_HANDLING_SELECT
        {
            public const uint FEEDER = 0x00000001;
            public const uint FLATBED = 0x00000002;
        }

        private class WIA_DPS_DOCUMENT_HANDLING_STATUS
        {
            public const uint FEED_READY = 0x00000001;
        }

        public static List<string> DoScan(string tempPath)
        {
            // With AlwaysSelectDevice true the dialog is shown even for a single device, and with
            // CancelError false a cancel yields null instead of an exception.
            Device device = new CommonDialog().ShowSelectDevice(WiaDeviceType.UnspecifiedDeviceType, true, false);
            if (device != null)
            {
                return DoScan(device, tempPath);
            }
            else
            {
                // Returns null here, while the overload returns a list that may be empty, so
                // callers can tell "no scanner chosen" apart from "nothing scanned".
                Message.Instance.ShowMsg("Wählen Sie bitte einen Scanner.", "Achtung", MsgButton.OK, MsgImage.None, MsgResult.None);
                return null;
            }
        }

        private static List<string> DoScan(Device device, string tempPath)
        {
            if (device == null)
                throw new ArgumentNullException(nameof(device));

            if (string.IsNullOrEmpty(tempPath))
                throw new ArgumentException("tempPath leer.", nameof(tempPath));

            List<string> result = new List<string>();

            CommonDialog dialog = new CommonDialog();

            Item item = null;
            // Arguments are SingleSelect false, UseCommonUI true and CancelError false, so a
            // cancelled dialog gives no items rather than throwing.
            var items = dialog.ShowSelectItems(device, WiaImageIntent.TextIntent, WiaImageBias.MinimizeSize, false, true, false);
            if (items != null && items.Count > 0)
            {
                // WIA automation collections start at 1, so this is the first chosen item; if none
                // was chosen, item stays null and is passed as null to the transfers below.
                item = items[1]; // Bild Index 1
            }

            // Scan pages until there are no more left
            bool hasMorePages = true;
            // Each round saves up to two images, the front and then the back, and appends them in
            // that order, so result reads front1, back1, front2 and so on.
            while (hasMorePages)
            {
                try
                {
                    Item scanItem = item;

                    // Take two scans so we can double-sided scan
                    ImageFile imageFile = dialog.ShowTransfer(scanItem, wiaFormatJPG, false) as ImageFile;
                    ImageFile imageFile2 = null;
                    try
                    {
                        // Backside does not need to exist, so we try/catch it and ignore its existence if it's not there
                        imageFile2 = dialog.ShowTransfer(scanItem, wiaFormatJPG, false) as ImageFile;
                    }
                    catch { }

                    if (imageFile != null)
                    {
                        // A fresh GUID per page keeps names distinct across rounds and across
                        // calls that share tempPath.
                        string imageFileName = Path.Combine(tempPath, Guid.NewGuid().ToString() + ".jpg");
                        File.Delete(imageFileName); // ensure file doesn't exist
                        imageFile.SaveFile(imageFileName);
                        imageFile = null;
                        result.Add(imageFileName);
                    }

                    if (imageFile2 != null)
                    {
                        string imageFileName = Path.Combine(tempPath, Guid.NewGuid().ToString() + ".jpg");
                        File.Delete(imageFileName); // ensure file doesn't exist
                        imageFile2.SaveFile(imageFileName);
                        imageFile2 = null;
                        result.Add(imageFileName);
                    }
                }
                catch (Exception ex)
                {
                    // Any failure of the front transfer or of saving ends the loop. The finally
                    // block still runs, but break wins, and the pages saved so far are returned.
                    break;
                }
                finally
                {
                    // Check that we will continue scanning
                    Property status = null, select = null;
                    // The variable status receives the handling-select property (3088) and select
                    // receives the handling-status property (3087). The test below therefore
                    // continues when the select value has the FEEDER bit and the status value has
                    // the FEED_READY bit.
                    foreach (Property prop in device.Properties)
                    {
                        if (prop.PropertyID == Convert.ToUInt32(WIA_PROPERTIES.WIA_DPS_DOCUMENT_HANDLING_SELECT))
                            status = prop;
                        if (prop.PropertyID == Convert.ToUInt32(WIA_PROPERTIES.WIA_DPS_DOCUMENT_HANDLING_STATUS))
                            select = prop;
                    }

                    // Reset back to iterate the loop
                    hasMorePages = false;

                    // Without the select property, or with only FLATBED (2) set, so that 2 & 1 is
                    // 0, hasMorePages stays false and a single round runs.
                    if (status != null)
                    {
                        if ((Convert.ToUInt32(status.Value) & WIA_DPS_DOCUMENT_HANDLING_SELECT.FEEDER) != 0)
                        {
                            if ((Convert.ToUInt32(select.Value) & WIA_DPS_DOCUMENT_HANDLING_STATUS.FEED_READY) != 0)
                            {
                                // Loop
                                hasMorePages = true;
                            }
                        }
                    }
                }
            }

            return result;
        }

        private static List<string> GetDevices()
        {
            List<string> devices = new List<string>();

            foreach (DeviceInfo info in new DeviceManager().DeviceInfos)
            {
                devices.Add(info.DeviceID);
            }

            return devices;
        }

        /// <summary>
        /// Each source file becomes one A4 page, in list order. The image is drawn at its own size
        /// from the top-left corner, with no scaling to fit the page, and the whole document is
        /// written to dstFilename.
        /// </summary>
        public static void ConvertImageToPdf(List<string> srcFiles, string dstFilename)
        {
            PdfDocument doc = new PdfDocument();
            foreach (string file in srcFiles)
            {
                PdfPage p = doc.AddPage();
                p.Size = PdfSharp.PageSize.A4;
                XGraphics g = XGraphics.FromPdfPage(p);
                XImage img = XImage.FromFile(file);
                g.DrawImage(img, 0, 0);
            }
            doc.Save(dstFilename);
        }

        public static System.Windows.Media.Imaging.BitmapImage ConvertImageToWpfImage(Image image)
        {
            if (image == null)
            {
                throw new ArgumentNullException("image", "Image darf nicht null sein.");
            }

            // The image is redrawn into a Bitmap and encoded as BMP into memory so that WPF can
            // decode it.
            using (Bitmap bitmap = new Bitmap(image))
            {
                using (MemoryStream memory = new MemoryStream())
                {
                    bitmap.Save(memory, System.Drawing.Imaging.ImageFormat.Bmp);
                    System.Windows.Media.Imaging.BitmapImage bitmapImage = new System.Windows.Media.Imaging.BitmapImage();
                    bitmapImage.BeginInit();
                    // The BitmapImage gets its own stream built from the bytes because the using
                    // block disposes memory when the method returns, while the copy stays alive
                    // for the image.
                    bitmapImage.StreamSource = new MemoryStream(memory.ToArray());
                    bitmapImage.EndInit();
                    return bitmapImage;
                }
            }
        }
    }
}
