/*
 * Raises an async event by calling each subscriber in the invocation list separately and awaiting
 * all the returned tasks together. With no subscribers, the result is already completed.
 */
using System;
using System.Linq;
using System.Threading.Tasks;


namespace Calvario.AbgleichLauncher.Utils
{
  internal static class EventHandlerAsyncExtension
  {
    public static Task InvokeAsync<TEventArgs>(this EventHandlerAsync<TEventArgs> func, object sender, TEventArgs e) =>
      func != null
      ? Task.WhenAll(
        from EventHandlerAsync<TEventArgs> f in func.GetInvocationList()
        select f(sender, e))
      : Task.CompletedTask;


    public static Task InvokeAsync(this EventHandlerAsync func, object sender, EventArgs e) =>
      func != null
        ? Task.WhenAll(
          from EventHandlerAsync f in func.GetInvocationList()
          select f(sender, e))
        : Task.CompletedTask;
  }
}
