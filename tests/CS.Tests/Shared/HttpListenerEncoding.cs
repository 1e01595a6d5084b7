// Mono: HttpListener's request parser takes the ANSI encoding (code page 0) once, on the listener's pool thread, from
// the encoding providers registered then. 069 registers System.Text.Encoding.CodePages, whose provider asks kernel32 for
// that code page; Mono once resolved that call there to a library without the function, and the exception on the pool
// thread ended the whole test run. The parser takes its encoding here, when the test assembly loads, before any test.
using System.Runtime.CompilerServices;

namespace CS.Tests.Shared
{
    static class HttpListenerEncoding
    {
        [ModuleInitializer]
        internal static void TakeBeforeAnyTest()
        {
            var parser = typeof(System.Net.HttpListener).Assembly.GetType("System.Net.HttpListenerRequestUriBuilder");
            if (parser != null) RuntimeHelpers.RunClassConstructor(parser.TypeHandle);
        }
    }
}
