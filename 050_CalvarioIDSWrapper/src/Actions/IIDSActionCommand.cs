/*
 * A runnable command whose string result MainForm opens as a URL.
 */
namespace Calvario.IDSWrapper.Actions;

public interface IIDSActionCommand
{
    Task<string> ExecuteAsync();
}
