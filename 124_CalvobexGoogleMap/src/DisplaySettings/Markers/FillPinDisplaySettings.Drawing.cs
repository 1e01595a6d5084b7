/*
 * Per-size lookup tables, under the name FoamPinMapSvgCoordinate, giving an anchor X, an anchor Y
 * and a scale factor for each EMarkerSize. The Y and scale tables hold the same numbers as
 * BubblePinMapSvgCoordinate's. The X table matches it except at S40, S56 and the fallback. Each
 * method is a switch over the size with a fallback return for sizes without a case, so a new
 * EMarkerSize member needs a case in all three.
 */
using System.Resources;
using Calvobex.GoogleMap.Resources;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    internal static class FoamPinMapSvgCoordinate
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
        private static readonly int OutterSquareOriginalSize;
            /// <summary>
            /// 전체 도면의 기본 사이즈.
            /// SVG 데이터에서 도면 전체 크기가 50.58 (mm 로 추정됨)
            /// </summary>
        private static readonly int MapOriginSize;

            /// <summary>
            /// 도면에서 Background 영역으로 사용되는 대사각형의 원본 A Parameter.
            /// </summary>
        private static readonly double[,] EachVertices;

        /// <summary>
        /// Horizontal anchor offset by size. Most entries rise by one per step from 5 at S16 to 17
        /// at S64, while S40 returns 25 and S56 returns 27.
        /// </summary>
        internal static int GetAnchorOriginX(EMarkerSize size)
        {
            switch (size)
            {
                case EMarkerSize.S16:
                    return 5;
                case EMarkerSize.S20:
                    return 6;
                case EMarkerSize.S24:
                    return 7;
                case EMarkerSize.S28:
                    return 8;
                case EMarkerSize.S32:
                    return 9;
                case EMarkerSize.S36:
                    return 10;
                case EMarkerSize.S40:
                    return 25;
                case EMarkerSize.S44:
                    return 12;
                case EMarkerSize.S48:
                    return 13;
                case EMarkerSize.S52:
                    return 13;
                case EMarkerSize.S56:
                    return 27;
                case EMarkerSize.S60:
                    return 16;
                case EMarkerSize.S64:
                    return 17;
                case EMarkerSize.Square:
                    return 7;
            }
            // Sizes with no case get 7, the same as Square.
            return 7;
        }

        /// <summary>
        /// Vertical anchor offset: 25 at S16, 28 at S20, then three more per step, apart from a
        /// step of four from S28 to S32. It reaches 62 at S64.
        /// </summary>
        internal static int GetAnchorOriginY(EMarkerSize size)
        {
            switch (size)
            {
                case EMarkerSize.S16:
                    return 25;
                case EMarkerSize.S20:
                    return 28;
                case EMarkerSize.S24:
                    return 31;
                case EMarkerSize.S28:
                    return 34;
                case EMarkerSize.S32:
                    return 38;
                case EMarkerSize.S36:
                    return 41;
                case EMarkerSize.S40:
                    return 44;
                case EMarkerSize.S44:
                    return 47;
                case EMarkerSize.S48:
                    return 50;
                case EMarkerSize.S52:
                    return 53;
                case EMarkerSize.S56:
                    return 56;

                case EMarkerSize.S60:
                    return 59;
                case EMarkerSize.S64:
                    return 62;
                case EMarkerSize.Square:
                    return 29;
            }
            // Unlisted sizes give 29, the same value as Square.
            return 29;
        }

        /// <summary>
        /// Scale factor by size, from 0.60 at S16 to 2.40 at S64. Steps are 0.15 up to S32 (1.20),
        /// then alternate 0.14 and 0.16, as in 1.34 at S36 and 1.50 at S40.
        /// </summary>
        internal static double GetProportionOfSize(EMarkerSize size)
        {
            switch (size)
            {
                case EMarkerSize.S16:
                    return 0.60;
                case EMarkerSize.S20:
                    return 0.75;
                case EMarkerSize.S24:
                    return 0.90;
                case EMarkerSize.S28:
                    return 1.05;
                case EMarkerSize.S32:
                    return 1.20;
                case EMarkerSize.S36:
                    return 1.34;
                case EMarkerSize.S40:
                    return 1.50;
                case EMarkerSize.S44:
                    return 1.64;
                case EMarkerSize.S48:
                    return 1.80;
                case EMarkerSize.S52:
                    return 1.94;
                case EMarkerSize.S56:
                    return 2.10;
                case EMarkerSize.S60:
                    return 2.24;
                case EMarkerSize.S64:
                    return 2.40;
                case EMarkerSize.Square:
                    return 1.10;
            }
            // Unlisted sizes get 2.36, between the S60 factor of 2.24 and the S64 factor of 2.40.
            return 2.36;
        }
    }
}
