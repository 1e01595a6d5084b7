// Stand-in for Microsoft.EntityFrameworkCore.SqlServer.NetTopologySuite, with the one member that 077 calls.
// The spatial plug-in maps geometry/geography columns; the models that call it (077) hold no spatial
// property, so there is nothing to register and the builder is handed back unchanged.
using Microsoft.EntityFrameworkCore.Infrastructure;

namespace Microsoft.EntityFrameworkCore
{
    public static class SqlServerNetTopologySuiteDbContextOptionsBuilderExtensions
    {
        public static SqlServerDbContextOptionsBuilder UseNetTopologySuite(this SqlServerDbContextOptionsBuilder optionsBuilder) => optionsBuilder;
    }
}
