// WinBarcode (082): the barcode read of a scanned page and the checks before a transfer, through the program's own
// readers and view model (as MainWindow.Loaded builds it). The transfer itself (MainWindowViewModel.Uebertragen) renders
// page 1 through the Syncfusion viewer (WPF imaging, Application.Current.Dispatcher), which Mono can't run: traced (README).
// 082 is referenced under an alias: its classes stand in the global namespace.
extern alias WinBarcode;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using Common.VB.Classes;
using Common.VB.Interfaces;
using Xunit;
using WinBarcode::Classes.BarcodeReader;
using WinBarcode::ViewModels;

namespace CS.Tests.WinBarcodeTests
{
    public class UebertragenTests
    {
        readonly string _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "winbarcode-" + Guid.NewGuid().ToString("N"))).FullName;

        /// <summary>Page 1 of a scan as the transfer exports it (A4 at 300 dpi, JPEG), with the Code 128 barcode of the text.</summary>
        string ScanSeite(string barcode)
        {
            var path = Path.Combine(_dir, "Scan00001.jpg");
            using (var page = new Bitmap(2480, 3508))
            using (var g = Graphics.FromImage(page))
            {
                g.Clear(Color.White);
                var writer = new ZXing.BarcodeWriter { Format = ZXing.BarcodeFormat.CODE_128, Options = new ZXing.Common.EncodingOptions { Width = 1200, Height = 300, Margin = 20 } };
                using (var code = writer.Write(barcode)) g.DrawImage(code, 200, 200);
                page.Save(path, System.Drawing.Imaging.ImageFormat.Jpeg);
            }
            return path;
        }

        class Einstellungen : ISettings
        {
            public object ReadSetting(string pstrSection, string pstrProperty, Type pDataType) => null;
            public void WriteSetting(string pstrSection, string pstrProperty, object pValue) { }
        }

        [Fact]
        public void Project_barcode_of_a_scanned_page_is_read_by_the_readers_in_order()
        {
            var seite = ScanSeite("PE071001");
            // MainWindow.Loaded: BarcodeRHelper first (its library is not in the repository: reads nothing), then ZXing.Net
            Assert.Empty(new BarcodeRHelper().ReadBarcodes(seite));
            Assert.Equal(new List<string> { "PE071001" }, new ZXingBarcodeReader().ReadBarcodes(seite));
        }

        [Fact]
        public void Transfer_without_the_scan_folder_starts_no_work()
        {
            Directory.CreateDirectory(Path.Combine(_dir, "Dokumente"));
            var vm = new MainWindowViewModel(new DataAccess(), new Einstellungen(), new List<IBarcodeReader> { new ZXingBarcodeReader() })
            {
                DocumentsDir = Path.Combine(_dir, "Dokumente"), ScanDir = Path.Combine(_dir, "Scan")
            };
            vm.UebertragenAsync().Wait();
            Assert.False(vm.IsBusy);
            Assert.Empty(vm.DokumentInfos);
        }
    }
}
