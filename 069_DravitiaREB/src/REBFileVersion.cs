/*
 * Reb1979 is zero, which makes it the default for an unset version.
 */
namespace Dravitia.REB
{
    public enum REBFileVersion
    {
        Reb1979 = 0,
        Reb2009 = 1
    }
}
