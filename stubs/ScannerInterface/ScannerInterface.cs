// Stand-in for the barcode-scanner driver library ScannerInterface (a device that can't be had here, not the real product).
// It knows one scanner, the stand-in itself, and raises BarCode.SendScanInfo for each scan handed to BarCode.Scan
// (the scanned text is the event's sender, as the driver hands it to the handlers).
using System;
using System.Collections.Generic;
using ScannerInterface.DataObjects;

namespace ScannerInterface.DataObjects
{
    public class BarCodeScanner
    {
        public string ScannerId { get; set; }
        public string ModelNo { get; set; }
    }
}

namespace ScannerInterface
{
    public static class ScanTools
    {
        public static List<BarCodeScanner> Scanners { get; } = new List<BarCodeScanner>();
        public static string ScanningReport { get; private set; } = "";
        public static bool ConnectDevicesSuccessful { get; set; }

        /// <summary>Looks for the scanners and connects them: here the stand-in scanner.</summary>
        public static void GetScanners()
        {
            Scanners.Clear();
            Scanners.Add(new BarCodeScanner { ScannerId = "1", ModelNo = "ScannerInterface stand-in" });
            ScanningReport = "OK";
            ConnectDevicesSuccessful = true;
        }
    }

    public static class BarCode
    {
        public static event EventHandler SendScanInfo;

        /// <summary>Hands one scan to the subscribers, as a scan at the connected scanner does.</summary>
        public static void Scan(string data) => SendScanInfo?.Invoke(data, EventArgs.Empty);
    }
}
