/*
 * Holds the per-size placement tables for the ball pin marker: for each EMarkerSize it gives an
 * anchor X, an anchor Y and a scale factor. When PointIconDrawingUtility renders a ball pin, it
 * builds its anchor point from GetAnchorOriginX and GetAnchorOriginY. Each lookup is a plain
 * switch with a fallback for sizes that have no case, so a new EMarkerSize member needs a case in
 * all three methods to keep them in step.
 */
using System.Resources;
using Calvobex.GoogleMap.Resources;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    internal static class BallPinMapSvgCoordinate
    {
            /// <summary>
            /// AnchorPoint의 SVG 데이터에서의 좌표 값.
            /// 도면 전체 사이즈는 50.58 이며, AnchorPoint는 그 중앙 하단에 위치한다.
            /// 각각의 Marker에 대한 MapPoint가 AnchorPoint에 위치하기 때문에,
            /// 이 값을 마커 사이즈 비율로 상대 비교하여야만 정확한 MapPoint를 얻기 위한
            ///  좌표 변환을 수행 할 수 있다.
            /// </summary>
        private static readonly int AnchorOriginX;
        private static readonly int AnchorOriginY;

            /// <summary>
            /// 전체 도면의 기본 사이즈.
            /// SVG 데이터에서 도면 전체 크기가 50.58 (mm 로 추정됨)
            /// </summary>
        private static readonly int MapOriginSize;

            /// <summary>
            /// 도면의 순수 Line Data 를 추출하기 위한 LineData Row,Column Pre-set
            /// </summary>
        private static readonly double[,] EachVertices;

        /// <summary>
        /// Returns the anchor's horizontal offset for a ball pin of the given size. Values grow
        /// from 10 at S16 to 42 at S64, by two or three units per four-pixel size step.
        /// </summary>
        internal static int GetAnchorOriginX(EMarkerSize size)
        {
            switch (size)
            {
                case EMarkerSize.S16:
                    return 10;
                case EMarkerSize.S20:
                    return 13;
                case EMarkerSize.S24:
                    return 16;
                case EMarkerSize.S28:
                    return 18;
                case EMarkerSize.S32:
                    return 21;
                case EMarkerSize.S36:
                    return 23;
                case EMarkerSize.S40:
                    return 26;
                case EMarkerSize.S44:
                    return 29;
                case EMarkerSize.S48:
                    return 31;
                case EMarkerSize.S52:
                    return 34;
                case EMarkerSize.S56:
                    return 37;
                case EMarkerSize.S60:
                    return 39;
                case EMarkerSize.S64:
                    return 42;
                // Square sits outside the S-series progression and has its own offset, 15.
                case EMarkerSize.Square:
                    return 15;
            }
            // Any size without a case falls through to 5, including values outside the enum's
            // named members. No listed size returns 5.
            return 5;
        }


        /// <summary>
        /// Returns the scale factor for the given size. For a size SN the S-series follows 0.04 × N
        /// − 0.02, so S16 gives 0.62, S36 gives 1.42 and S64 gives 2.54, rising by 0.16 per step.
        /// </summary>
        internal static double GetProportionOfSize(EMarkerSize size)
        {
            switch (size)
            {
                case EMarkerSize.S16:
                    return 0.62;
                case EMarkerSize.S20:
                    return 0.78;
                case EMarkerSize.S24:
                    return 0.94;
                case EMarkerSize.S28:
                    return 1.10;
                case EMarkerSize.S32:
                    return 1.26;
                case EMarkerSize.S36:
                    return 1.42;
                case EMarkerSize.S40:
                    return 1.58;
                case EMarkerSize.S44:
                    return 1.74;
                case EMarkerSize.S48:
                    return 1.90;
                case EMarkerSize.S52:
                    return 2.06;
                case EMarkerSize.S56:
                    return 2.22;
                case EMarkerSize.S60:
                    return 2.38;
                case EMarkerSize.S64:
                    return 2.54;
                case EMarkerSize.Square:
                    return 1.10;
            }
            // Unlisted sizes get 1.42, the same factor as S36, which is the default Size set by
            // DrawableMarkerDisplaySettings.
            return 1.42;
        }

        /// <summary>
        /// Returns the anchor's vertical offset. It climbs from 28 at S16 to 101 at S64, in steps
        /// of four to eight units.
        /// </summary>
        internal static int GetAnchorOriginY(EMarkerSize size)
        {
            switch (size)
            {
                case EMarkerSize.S16:
                    return 28;
                case EMarkerSize.S20:
                    return 32;
                case EMarkerSize.S24:
                    return 39;
                case EMarkerSize.S28:
                    return 44;
                case EMarkerSize.S32:
                    return 50;
                case EMarkerSize.S36:
                    return 55;
                case EMarkerSize.S40:
                    return 62;
                case EMarkerSize.S44:
                    return 69;
                case EMarkerSize.S48:
                    return 75;
                case EMarkerSize.S52:
                    return 81;
                case EMarkerSize.S56:
                    return 89;
                case EMarkerSize.S60:
                    return 95;
                case EMarkerSize.S64:
                    return 101;
                case EMarkerSize.Square:
                    return 35;
            }
            // Unlisted sizes fall back to 27, just below the S16 value of 28.
            return 27;
        }

    }
}
