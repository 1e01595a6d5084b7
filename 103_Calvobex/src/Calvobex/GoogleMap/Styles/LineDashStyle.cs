/*
 * Holds one DashStyleOption as a line style; equality and the hash code both come from that option
 * alone.
 */
using System.Diagnostics;

namespace Calvobex.GoogleMap.Styles
{
	public class LineDashStyle : IStyle
	{
		[DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
		private DashStyleOption option;

		public DashStyleOption Option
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

		public LineDashStyle(DashStyleOption option)
		{
			Option = option;
		}

		public override bool Equals(object obj)
		{
			// A null argument or one that isn't a LineDashStyle fails the cast and gives false.
			LineDashStyle other = obj as LineDashStyle;
			if (other == null)
			{
				return false;
			}
			return Option == other.Option;
		}

		public override int GetHashCode()
		{
			DashStyleOption dashStyleOption = Option;
			return dashStyleOption.GetHashCode();
		}
	}
}
