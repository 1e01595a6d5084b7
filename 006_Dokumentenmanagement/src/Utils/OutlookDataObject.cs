/*
 * Lets a drop from Outlook be read as file names plus in-memory file contents. GetData intercepts
 * two formats and hands every other request to the wrapped object. For "FileContents", the
 * descriptor is parsed first and its item count decides how many streams are pulled, each by index
 * through the COM data interface. The WPF and COM views of the same wrapped object are used
 * together.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using ComTypes = System.Runtime.InteropServices.ComTypes;

namespace Dokumentenmanagement.Utils
{
	/// <summary>
	/// Drag data from Outlook: "FileGroupDescriptorW" gives the names of the dragged items, "FileContents" one stream per item
	/// (read through the OLE data object with the item's index); every other format is passed on to the wrapped data.
	/// </summary>
	public class OutlookDataObject : System.Windows.IDataObject
	{
		/// <summary>
		/// Item i's name starts at byte 4 + i × FileDescriptorSize + FileNameOffset and runs
		/// FileNameBytes bytes. For i = 1 that is 4 + 592 + 72 = 668, reading 520 bytes, which is
		/// 260 UTF-16 characters.
		/// </summary>
		private const int FileDescriptorSize = 592, FileNameOffset = 72, FileNameBytes = 520;
		private readonly System.Windows.IDataObject _data;

		public OutlookDataObject(System.Windows.IDataObject data)
		{
			_data = data;
		}

		public object GetData(string format)
		{
			switch (format)
			{
				case "FileGroupDescriptorW":
					return GetFileNames();
				case "FileContents":
					// Every item's bytes are held in memory at once, and items are read in
					// descriptor order 0 to count − 1.
					var names = GetFileNames();
					var streams = new MemoryStream[names.Length];
					for (int i = 0; i < names.Length; i++)
						streams[i] = GetFileContent(i);
					return streams;
				default:
					return _data.GetData(format);
			}
		}

		private string[] GetFileNames()
		{
			// The cast requires the wrapped object to return the descriptor as a MemoryStream. Its
			// first four bytes hold the item count.
			var ms = (MemoryStream)_data.GetData("FileGroupDescriptorW");
			byte[] bytes = ms.ToArray();
			var names = new string[BitConverter.ToInt32(bytes, 0)];
			for (int i = 0; i < names.Length; i++)
			{
				string name = Encoding.Unicode.GetString(bytes, 4 + i * FileDescriptorSize + FileNameOffset, FileNameBytes);
				// The name field has a fixed width, so the text is cut at the first NUL. Without
				// one, all 260 characters are kept.
				int end = name.IndexOf('\0');
				names[i] = end < 0 ? name : name.Substring(0, end);
			}
			return names;
		}

		private MemoryStream GetFileContent(int index)
		{
			// The cast below throws unless the wrapped object also implements the COM IDataObject
			// interface. Both stream and global-memory results are accepted, and the branches
			// below handle each.
			var format = new ComTypes.FORMATETC
			{
				cfFormat = (short)DataFormats.GetDataFormat("FileContents").Id,
				dwAspect = ComTypes.DVASPECT.DVASPECT_CONTENT,
				lindex = index,
				ptd = IntPtr.Zero,
				tymed = ComTypes.TYMED.TYMED_ISTREAM | ComTypes.TYMED.TYMED_HGLOBAL
			};
			((ComTypes.IDataObject)_data).GetData(ref format, out ComTypes.STGMEDIUM medium);
			try
			{
				if (medium.tymed == ComTypes.TYMED.TYMED_ISTREAM)
				{
					var stream = (ComTypes.IStream)Marshal.GetObjectForIUnknown(medium.unionmember);
					stream.Stat(out ComTypes.STATSTG stat, 1);
					// The buffer is sized from the size the stream reports and filled by a single
					// Read from the stream's current position.
					var buffer = new byte[stat.cbSize];
					stream.Read(buffer, buffer.Length, IntPtr.Zero);
					return new MemoryStream(buffer);
				}
				// For a global-memory result, the size comes from GlobalSize and the bytes are
				// copied while the block is locked.
				var bytes = new byte[GlobalSize(medium.unionmember).ToInt64()];
				Marshal.Copy(GlobalLock(medium.unionmember), bytes, 0, bytes.Length);
				GlobalUnlock(medium.unionmember);
				return new MemoryStream(bytes);
			}
			finally
			{
				// Runs on both return paths, so the medium is freed whichever branch produced the
				// bytes.
				ReleaseStgMedium(ref medium);
			}
		}

		public object GetData(Type format) => _data.GetData(format);
		/// <summary>
		/// With autoConvert, the two Outlook formats still take the custom path, so every string
		/// overload returns the same arrays.
		/// </summary>
		public object GetData(string format, bool autoConvert) => format == "FileGroupDescriptorW" || format == "FileContents" ? GetData(format) : _data.GetData(format, autoConvert);
		public bool GetDataPresent(string format) => _data.GetDataPresent(format);
		public bool GetDataPresent(Type format) => _data.GetDataPresent(format);
		public bool GetDataPresent(string format, bool autoConvert) => _data.GetDataPresent(format, autoConvert);
		public string[] GetFormats() => _data.GetFormats();
		public string[] GetFormats(bool autoConvert) => _data.GetFormats(autoConvert);
		public void SetData(object data) => _data.SetData(data);
		public void SetData(string format, object data) => _data.SetData(format, data);
		public void SetData(Type format, object data) => _data.SetData(format, data);
		public void SetData(string format, object data, bool autoConvert) => _data.SetData(format, data, autoConvert);

		[DllImport("ole32.dll")] private static extern void ReleaseStgMedium(ref ComTypes.STGMEDIUM medium);
		[DllImport("kernel32.dll")] private static extern IntPtr GlobalLock(IntPtr hMem);
		[DllImport("kernel32.dll")] private static extern bool GlobalUnlock(IntPtr hMem);
		[DllImport("kernel32.dll")] private static extern IntPtr GlobalSize(IntPtr hMem);
	}
}
