using System;
using System.Runtime.InteropServices;

namespace Calvobex.Lib.Shared.GdiPlus
{
    /// <summary>
    /// These are raw GDI imports. Handles from CreateCompatibleDC must be freed with DeleteDC, and
    /// bitmaps from CreateCompatibleBitmap must be freed with DeleteObject. SelectObject returns
    /// the previously selected object, which must be selected back before deleting the DC.
    /// </summary>
    public class Gdi32
    {
        /// <summary>
        /// BitBlit
        /// </summary>
        [DllImport("gdi32.dll")]
        public static extern bool BitBlt(IntPtr hObject, int nXDest, int nYDest,
                                          int nWidth,
                                          int nHeight, IntPtr hObjectSource,
                                          int nXSrc, int nYSrc, int dwRop);
        /// <summary>
        /// CreateCompatibleBitmap
        /// </summary>
        [DllImport("gdi32.dll")]
        public static extern IntPtr CreateCompatibleBitmap(IntPtr hDc, int nWidth, int nHeight);
        /// <summary>
        /// CreateCompatibleDC
        /// </summary>
        [DllImport("gdi32.dll")]
        public static extern IntPtr CreateCompatibleDC(IntPtr hDc);

        /// <summary>
        /// DeleteDC
        /// </summary>
        [DllImport("gdi32.dll")]
        public static extern bool DeleteDC(IntPtr hDc);

        /// <summary>
        /// DeleteObject
        /// </summary>
        [DllImport("gdi32.dll")]
        public static extern bool DeleteObject(IntPtr hObject);

        /// <summary>
        /// SelectObject
        /// </summary>
        [DllImport("gdi32.dll")]
        public static extern IntPtr SelectObject(IntPtr hDc, IntPtr hObject);

    }
}
