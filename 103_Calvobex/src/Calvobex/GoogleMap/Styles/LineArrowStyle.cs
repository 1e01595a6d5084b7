/*
 * Holds one ArrowStyleOption as a line style; Equals and GetHashCode use only that option, so two
 * instances holding the same option compare equal.
 */
using System.Diagnostics;

namespace Calvobex.GoogleMap.Styles
{
	public class LineArrowStyle : IStyle
	{
		[DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private ArrowStyleOption option;

		public ArrowStyleOption Option
		{
			get
			{
				return option;
			}
			set
			{
				option = value;
			}
		}

		public LineArrowStyle(ArrowStyleOption option)
		{
			Option = option;
		}

		public override bool Equals(object obj)
		{
			// The as-cast turns null or any object that isn't a LineArrowStyle into null, which
			// gives false.
			LineArrowStyle other = obj as LineArrowStyle;
			if (other == null)
			{
				return false;
			}
			return Option == other.Option;
		}

		public override int GetHashCode()
		{
			ArrowStyleOption arrowStyleOption = Option;
			return arrowStyleOption.GetHashCode();
		}
	}
}
