/*
 * Exposes each client's setup version through a replaceable delegate that returns a fixed
 * constant.
 */
using System;

namespace AbgleichVelvelor.Shared
{
    public static class SetupVersion
    {
        const int VelvelorVersion = 6;
        const int AppsVersion = 0;

        public static Func<int> Velvelor = () => VelvelorVersion;
        public static Func<int> Apps = () => AppsVersion;
    }
}
