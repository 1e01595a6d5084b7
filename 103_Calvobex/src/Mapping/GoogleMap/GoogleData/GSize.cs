/*
 * Pairs an integer width and height as settable properties; KmlMouseEvent uses it for its pixel
 * offset.
 */
namespace Mapping.GoogleMap.GoogleData
{
    using System.Diagnostics;

    public class GSize
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int height;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int width;
        public int Height { get => height; set => height = value; }
        public int Width { get => width; set => width = value; }
    }
}
