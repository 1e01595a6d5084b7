/*
 * Lists two values, Server (0) and Mobil (1), numbered implicitly.
 */
namespace AbgleichVelvelor.Console;

public enum SQLServerTyp
{
    Server,
    Mobil,
}
