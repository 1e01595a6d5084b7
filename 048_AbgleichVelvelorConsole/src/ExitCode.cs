/*
 * Maps outcome names to integers: Error -1, Ok 0, Abort 1.
 */
namespace AbgleichVelvelor.Console;

internal enum ExitCode
{
    Error = -1,
    Ok = 0,
    Abort = 1,
}
