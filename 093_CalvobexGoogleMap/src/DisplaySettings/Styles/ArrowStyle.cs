/*
 * Wraps an arrow style type as an IStyle. Two ArrowStyle instances are equal when their Type
 * matches, and the hash comes from Type alone.
 */
using System;

namespace Calvobex.GoogleMap.DisplaySettings.Styles
{
    public class ArrowStyle : IStyle
    {
        EArrowStyleType type;

        public EArrowStyleType Type { get => type; set => type = value; }

        public ArrowStyle(EArrowStyleType type) => Type = type;

        /// <summary>
        /// Any object other than an ArrowStyle, including null, is ignored with no signal to the
        /// caller.
        /// </summary>
        public void CopyFrom(object obj)
        {
            if (obj is ArrowStyle style)
            {
                Type = style.Type;
            }
        }

        public override bool Equals(object obj)
        {
            if (obj == this) return true;
            if (!(obj is ArrowStyle other)) return false;

            return Type == other.Type;
        }

        public override int GetHashCode() => Type.GetHashCode();

        public override string ToString() => "Type: " + Type;
    }
}
