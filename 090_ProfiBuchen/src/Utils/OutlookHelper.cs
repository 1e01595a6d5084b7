/*
 * Wraps Outlook COM automation. Whether Outlook is registered is detected once and cached. The
 * Application object is created lazily under a lock and is replaced when it no longer answers. The
 * folder methods walk the session's folder tree recursively and collect folders, optionally
 * filtered by default item type. Public overloads forward to private int overloads, where -1 means
 * no filter. A folder that fails to read is logged and skipped, so one inaccessible store does not
 * stop the walk.
 */
namespace ProfiBuchen.Utils
{
    using Microsoft.Office.Interop.Outlook;
    using NLog;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Reflection;
    using ExchangeFolder = Microsoft.Office.Interop.Outlook.Folder;

    internal class OutlookHelper
    {
        #region Fields ****************************************************************************
        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// This lock guards only _Application, and the installation cache is read and written
        /// without it.
        /// </summary>
        private object _ApplicationLock = new object();

        private Application _Application;
        /// <summary>
        /// Null means detection has not run yet.
        /// </summary>
        private bool? _IsOutlookInstalled;

        #endregion Fields *************************************************************************

        #region Properties ************************************************************************

        /// <summary>
        /// Returns null when Outlook is not installed and no instance exists yet, so callers such
        /// as GetAllFolders would fail on Session.
        /// </summary>
        public Application Application
        {
            get
            {
                lock (_ApplicationLock)
                {
                    if (IsOutlookInstalled)
                    {
                        if (_Application == null)
                        {
                            _Application = new Application();
                        }
                        else
                        {
                            //Kann vorkommen, wenn Outlook während der Laufzeit geschlossen wurde
                            try
                            {
                                // Reading Version is only a probe: a COM object that has gone away
                                // throws here, and its value is discarded.
                                var version = _Application.Version;
                            }
                            catch
                            {
                                // Any exception from the probe, of whatever type, leads to a new
                                // instance.
                                _Application = new Application();
                            }
                        }
                    }

                    return _Application;
                }
            }
        }

        public bool IsOutlookInstalled
        {
            get
            {
                // The ProgID lookup runs once, and an exception during it counts as not installed.
                if (!_IsOutlookInstalled.HasValue)
                {
                    try
                    {
                        _IsOutlookInstalled = Type.GetTypeFromProgID("Outlook.Application") != null;
                    }
                    catch
                    {
                        _IsOutlookInstalled = false;
                    }
                }

                return _IsOutlookInstalled.Value;
            }
            // Setting false stops new instances from being created, but an instance created
            // earlier is still returned.
            set { _IsOutlookInstalled = value; }
        }

        #endregion Properties *********************************************************************

        #region Methods ***************************************************************************

        public IEnumerable<ExchangeFolder> GetAllFolders()
        {
            // -1 never equals a real item type, so it disables the filter.
            return GetAllFolders(-1);
        }

        public IEnumerable<ExchangeFolder> GetAllFolders(OlItemType penuFolderItemType)
        {
            // The enum's underlying number is compared with DefaultItemType cast to int.
            return GetAllFolders(Convert.ToInt32(penuFolderItemType));
        }

        private IEnumerable<ExchangeFolder> GetAllFolders(int pintFolderItemType)
        {
            var objAllFolders = new List<ExchangeFolder>();

            // Only descendants are collected, so the top-level store folders themselves never
            // appear in the result.
            foreach (ExchangeFolder folder in Application.Session.Folders)
            {
                var childFolders = GetSubFolders(folder, pintFolderItemType).ToList();
                objAllFolders.AddRange(childFolders);
            }

            return objAllFolders;
        }

        public IEnumerable<ExchangeFolder> GetSubFolders(ExchangeFolder polFolder)
        {
            return GetSubFolders(polFolder, -1);
        }

        public IEnumerable<ExchangeFolder> GetSubFolders(ExchangeFolder polFolder, OlItemType penuFolderItemType)
        {
            return GetSubFolders(polFolder, Convert.ToInt32(penuFolderItemType));
        }

        private IEnumerable<ExchangeFolder> GetSubFolders(ExchangeFolder polFolder, int pintFolderItemType)
        {
            Folders colOutlookFolders = null;

            try
            {
                // Reading Folders can fail, for example on an unavailable store. That is logged
                // and treated as having no children.
                colOutlookFolders = polFolder.Folders;
            }
            catch (System.Exception ex)
            {
                // The log message is just the current method name, with the exception attached.
                Logger.Warn(ex, MethodBase.GetCurrentMethod().Name);
            }

            if (colOutlookFolders == null)
            {
                return new List<ExchangeFolder>();
            }

            var objArrayListFolders = new List<ExchangeFolder>();

            // Outlook COM collections are 1-based, so the index runs from 1 up to Count inclusive.
            for (var i = 1; i <= colOutlookFolders.Count; i++)
            {
                try
                {
                    ExchangeFolder objFolder = (ExchangeFolder)colOutlookFolders[i];

                    // The filter decides only whether this folder is added. Recursion continues
                    // regardless, so a matching folder below a non-matching parent is still found.
                    if (pintFolderItemType < 0 || (int)objFolder.DefaultItemType == pintFolderItemType)
                    {
                        objArrayListFolders.Add(objFolder);
                    }

                    var childFolders = GetSubFolders(objFolder, pintFolderItemType).ToList();
                    objArrayListFolders.AddRange(childFolders);
                }
                catch (System.Exception ex)
                {
                    // A failure on one child is logged, and the loop moves on to the next index.
                    Logger.Warn(ex, MethodBase.GetCurrentMethod().Name);
                }
            }

            return objArrayListFolders;
        }

        #endregion Methods ************************************************************************
    }
}
