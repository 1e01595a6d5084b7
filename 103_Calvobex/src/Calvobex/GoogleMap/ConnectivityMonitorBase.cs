using Calvobex.GoogleMap.Exceptions;
using NETWORKLIST;
using System;
using System.Threading;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap
{
        /// <summary>
        /// Карта Google
        /// </summary>
		internal abstract class ConnectivityMonitorBase
		{
			#region Static
			/// <summary>
			/// Milliseconds, so 3000 is three seconds.
			/// </summary>
			internal const int TimeoutMilliseconds = 3000;
			internal const string StatusKey = @"""Status"":";

			private static EventHandler connectivityChanged;

			/// <summary>
			/// Возникает, когда компьютер теряет доступ к интернету.
			/// </summary>
			internal static event EventHandler ConnectivityChanged
			{
				// Lock-free subscribe: retry Delegate.Combine until CompareExchange confirms no
				// other thread swapped the list in between; a plain += could lose a concurrent
				// subscription.
				add
				{
					EventHandler expected;
					EventHandler current = connectivityChanged;

					do
					{
						expected = current;

						EventHandler combined = (EventHandler)Delegate.Combine(expected, value);
						current = Interlocked.CompareExchange(ref connectivityChanged, combined, expected);
					} while (current != expected);
				}

				// Mirrors add: Delegate.Remove on a snapshot, retried until the field still held
				// that snapshot; removing an absent handler leaves the list unchanged.
				remove
				{
					EventHandler expected;
					EventHandler current = connectivityChanged;

					do
					{
						expected = current;

						EventHandler reduced = (EventHandler)Delegate.Remove(expected, value);
						current = Interlocked.CompareExchange(ref connectivityChanged, reduced, expected);
					} while (current != expected);
				}
			}

			/// <summary>
			/// Получить доступ к <see cref="INetworkListManager"/>
			/// </summary>
			internal static NetworkListManager NetworkManager { get; private set; }
			#endregion

			protected ConnectivityMonitorBase()
			{
			}

			private static void OnNetworkConnectivityChanged(Guid networkId, NLM_CONNECTIVITY connectivity)
			{
				// Raise only when the network went to disconnected and the machine has no internet
				// left through any other network; losing one adapter while another stays online is
				// ignored.
				if (connectivity != NLM_CONNECTIVITY.NLM_CONNECTIVITY_DISCONNECTED || NetworkManager.IsConnectedToInternet)
				{
					return;
				}

				// Copy to a local so a concurrent remove cannot null the field between the check
				// and the call.
				EventHandler handler = connectivityChanged;

				if (handler != null)
				{
					// Sender is null because the event is static and not tied to any instance.
					handler(null, new EventArgs());
				}
			}

            /// <summary>
            /// Подключен ли компьютер к интернету. 
            /// </summary>
            internal abstract bool IsConnected { get; }

			/// <summary>
            /// Получить строку из JS.
            /// </summary>
            /// <param name="cod">Полный путь к объекту</param>
            /// <param name="par">Параметры</param>
            /// <returns></returns>
            internal abstract Task<string> ExecuteStringAsync(string cod, object[] par = null);

            /// <summary>
            /// Получить bool из JS.
            /// </summary>
            /// <param name="cod">Полный путь к объекту</param>
            /// <param name="par">Параметры</param>
            /// <returns></returns>
            internal abstract Task<bool> ExecuteBoolAsync(string cod, object[] par = null);

            /// <summary>
            /// Получить int из JS.
            /// </summary>
            /// <param name="cod">Полный путь к объекту</param>
            /// <param name="par">Параметры</param>
            /// <returns></returns>
            internal abstract Task<Int32> ExecuteIntAsync(string cod, object[] par = null);

            /// <summary>
            /// Получить double из JS.
            /// </summary>
            /// <param name="cod">Полный путь к объекту</param>
            /// <param name="par">Параметры</param>
            /// <returns></returns>
            internal abstract Task<double> ExecuteDoubleAsync(string cod, object[] par = null);

            /// <summary>
            /// Получить object из JS.
            /// </summary>
            /// <param name="cod">Полный путь к объекту</param>
            /// <param name="par">Параметры</param>
            /// <returns></returns>
            internal abstract Task<object> ExecuteObjectAsync(string cod, object[] par = null);

            /// <summary>
            /// Вызов функции на JS код без параметров
            /// </summary>
            internal abstract Task<object> QueryObjectAsync();
            
			/// <summary>
			/// Убедиться, что карта доступна
			/// </summary>
			internal void EnsureInitialized()
			{
				// Every script call should pass this check first; when offline the map is treated
				// as not initialized and MapNotInitializedException is thrown.
				if (!IsConnected)
				{
					throw new MapNotInitializedException();
				}
            }
        }
}
