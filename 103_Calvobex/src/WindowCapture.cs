using System;
using System.Drawing;
using Calvobex.Lib.Shared.GdiPlus;

internal static class WindowCapture
{
    /// <summary>
    /// Size comes from the full window rectangle, and GetWindowDC covers the whole window, so the
    /// frame and title bar are included.
    /// </summary>
    internal static Image CaptureWindow(IntPtr windowHandle)
    {
        Rect32 rect = default(Rect32);
        User32.GetWindowRect(windowHandle, ref rect);
        int width = rect.Right - rect.Left;
        int height = rect.Bottom - rect.Top;
        IntPtr windowDc = User32.GetWindowDC(windowHandle);
        IntPtr memoryDc = Gdi32.CreateCompatibleDC(windowDc);
        IntPtr bitmap = Gdi32.CreateCompatibleBitmap(windowDc, width, height);
        IntPtr previousObject = Gdi32.SelectObject(memoryDc, bitmap);
        Gdi32.BitBlt(memoryDc, 0, 0, width, height, windowDc, 0, 0, RasterConstants.SourceCopy);
        // The original object is restored before the DC is deleted, so the bitmap is no longer
        // selected when it is copied and freed.
        Gdi32.SelectObject(memoryDc, previousObject);
        Gdi32.DeleteDC(memoryDc);
        User32.ReleaseDC(windowHandle, windowDc);
        Image image = Image.FromHbitmap(bitmap);
        // FromHbitmap makes its own copy, so the GDI bitmap can be freed here.
        Gdi32.DeleteObject(bitmap);
        return image;
    }
}
