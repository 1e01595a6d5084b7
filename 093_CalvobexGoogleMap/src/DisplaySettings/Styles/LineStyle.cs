/*
 * Wraps a line style type as an IStyle, with equality and hashing based only on Type. Two separate
 * LineStyle objects with the same Type therefore compare equal.
 */
using System;

namespace Calvobex.GoogleMap.DisplaySettings.Styles
{
    public class LineStyle : IStyle
    {
        ELineStyleType type;

        public ELineStyleType Type { get => type; set => type = value; }

        public LineStyle(ELineStyleType type) => Type = type;

        /// <summary>
        /// Takes the Type from another LineStyle. Other objects and null leave it unchanged.
        /// </summary>
        public void CopyFrom(object obj)
        {
            if (obj is LineStyle style)
            {
                Type = style.Type;
            }
        }

        public override bool Equals(object obj)
        {
            if (obj == this) return true;
            if (!(obj is LineStyle ls)) return false;

            return Type == ls.Type;
        }

        public override int GetHashCode() => Type.GetHashCode();

        public override string ToString() => $@"Type: {Type}";
    }
}
