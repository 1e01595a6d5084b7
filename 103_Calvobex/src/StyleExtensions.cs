/*
 * Copies the option from a source style of the same type onto the target; a null source or one of
 * another type leaves the target unchanged.
 */
using Calvobex.GoogleMap.Styles;

internal static class StyleExtensions
{
	internal static void CopyOptionFrom(this LineArrowStyle target, object source)
	{
		LineArrowStyle lineArrowStyle = source as LineArrowStyle;
		bool flag = lineArrowStyle == null;
		if (!flag)
		{
			target.Option = lineArrowStyle.Option;
		}
	}

	internal static void CopyOptionFrom(this LineDashStyle target, object source)
	{
		LineDashStyle lineDashStyle = source as LineDashStyle;
		bool flag = lineDashStyle == null;
		if (!flag)
		{
			target.Option = lineDashStyle.Option;
		}
	}
}
