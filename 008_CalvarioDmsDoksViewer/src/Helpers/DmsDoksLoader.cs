/*
 * Runs the SQL-filtered document query and the per-document file lookup on a thread-pool thread.
 * Each result is wrapped in a DmsDok numbered from 0. Cancellation is cooperative: the token is
 * checked after the query, after each document and at the end. A cancelled load returns null
 * instead of throwing, and any partial list is dropped.
 */
using Dokumentenmanagement.API;
using Calvario.DmsDoksViewer.Models;

using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;

namespace Calvario.DmsDoksViewer.Helpers
{
	internal class DmsDoksLoader
	{
		#region fields
		private readonly IDokumentenmanagement _dokuMan;
		#endregion

		#region constructors
		public DmsDoksLoader(IDokumentenmanagement dokuMan)
		{
			_dokuMan = dokuMan;
		}
		#endregion

		#region async methods
		public async Task<List<DmsDok>> LoadDmsDoksAsync(string sqlFilterCond, CancellationToken cancelToken = default)
		{
			// Task.Run keeps the blocking store calls off the UI thread that awaits this method.
			var doksListTask = Task.Run(() => LoadDmsDoks(sqlFilterCond, cancelToken));
			return await doksListTask;
		}
		#endregion

		#region methods
		private List<DmsDok> LoadDmsDoks(string sqlFilterCond, CancellationToken cancelToken)
		{
			var doksQuery = _dokuMan.GetDokumenteBySQL(sqlFilterCond, volltextEinlesen: false, ordnerPfadErmitteln: false, parameters: new object[] { });
			if (cancelToken.IsCancellationRequested)
			{
				return default;
			}

			var doks = new List<DmsDok>();
			var index = 0;
			foreach (Dokument dok in doksQuery)
			{
				// Looks up a file path for each document by its GUID; DmsDok.File keeps it for the
				// image converter and the existence check.
				string fileTemp = _dokuMan.GetDokumentDatei(dok.DokumentGUID);
				var docItem = new DmsDok()
				{
					Index = index,
					Dok = dok,
					File = fileTemp
				};
				doks.Add(docItem);

				index++;
				if (cancelToken.IsCancellationRequested)
				{
					return default;
				}
			}

			if (cancelToken.IsCancellationRequested)
			{
				return default;
			}
			return doks;
		}
		#endregion
	}
}
