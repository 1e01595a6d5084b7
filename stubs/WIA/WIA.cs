// Stand-in for the WIA scanner COM interop (Interop.WIA, not Microsoft's): the members 006 Utils/Scan.cs calls, on a machine
// with no scanner attached. DeviceManager lists no devices and the select dialog returns no device, as WIA does when the user
// has none to choose; the transfer calls then have nothing to read from.
using System;
using System.Collections;
using System.Collections.Generic;

namespace WIA
{
    public enum WiaDeviceType { UnspecifiedDeviceType = 0, ScannerDeviceType = 1, CameraDeviceType = 2, VideoDeviceType = 3 }
    public enum WiaImageIntent { UnspecifiedIntent = 0, ColorIntent = 1, GrayscaleIntent = 2, TextIntent = 4 }
    public enum WiaImageBias { MinimizeSize = 65536, MaximizeQuality = 131072 }

    public class Property
    {
        public int PropertyID { get; set; }
        public object Value { get; set; }
    }

    public class Properties : IEnumerable
    {
        readonly List<Property> _list = new List<Property>();
        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }

    public class Item
    {
        public Properties Properties { get; } = new Properties();
    }

    /// <summary>1-based, as WIA's collections.</summary>
    public class Items : IEnumerable
    {
        readonly List<Item> _list = new List<Item>();
        public int Count => _list.Count;
        public Item this[object index] => _list[Convert.ToInt32(index) - 1];
        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }

    public class Device
    {
        public string DeviceID { get; set; }
        public Properties Properties { get; } = new Properties();
        public Items Items { get; } = new Items();
    }

    public class DeviceInfo
    {
        public string DeviceID { get; set; }
    }

    public class DeviceInfos : IEnumerable
    {
        readonly List<DeviceInfo> _list = new List<DeviceInfo>();
        public int Count => _list.Count;
        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }

    public class DeviceManager
    {
        public DeviceInfos DeviceInfos { get; } = new DeviceInfos();
    }

    public class ImageFile
    {
        public void SaveFile(string filename) => throw new InvalidOperationException("Kein Scanner angeschlossen.");
    }

    public class CommonDialog
    {
        /// <summary>No scanner: returns null, as WIA's dialog when nothing is chosen.</summary>
        public Device ShowSelectDevice(WiaDeviceType deviceType = WiaDeviceType.UnspecifiedDeviceType, bool alwaysSelectDevice = false, bool cancelError = false) => null;

        public Items ShowSelectItems(Device device, WiaImageIntent intent = WiaImageIntent.UnspecifiedIntent, WiaImageBias bias = WiaImageBias.MaximizeQuality,
            bool singleSelect = true, bool useCommonUI = true, bool cancelError = false) => device?.Items;

        public object ShowTransfer(Item item, string formatID = "{00000000-0000-0000-0000-000000000000}", bool cancelError = false) =>
            throw new InvalidOperationException("Kein Scanner angeschlossen.");
    }
}
