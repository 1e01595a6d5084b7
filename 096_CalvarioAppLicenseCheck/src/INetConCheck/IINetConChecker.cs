namespace Calvario.INetConCheck.Contract
{
    /// <summary>
    /// Internet connection check, handed to the licence checkers.
    /// </summary>
    public interface IINetConChecker
    {
        bool IsConnectedToInternet();
    }
}
