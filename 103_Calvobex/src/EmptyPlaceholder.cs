/*
 * Declares an internal class with no members, fields or behaviour.
 */
using System.Windows.Forms;

internal class EmptyPlaceholder
{
}
