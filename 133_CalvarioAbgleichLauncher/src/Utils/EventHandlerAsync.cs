/*
 * Event delegate types whose handlers return a Task the raiser can await.
 */
using System;
using System.Threading.Tasks;


namespace Calvario.AbgleichLauncher.Utils
{
  internal delegate Task EventHandlerAsync(object sender, EventArgs e);
  internal delegate Task EventHandlerAsync<TEventArgs>(object sender, TEventArgs e);
}
