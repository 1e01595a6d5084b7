/*
 * Holds an answer as an acceptance flag and a persistence status, both settable after
 * construction.
 */
namespace Calvobex.GoogleMap
{
    #region Classes

    internal class GoogleMapWpfPersistenceOption
    {
        #region Constructors

        #region Internals

        /// <summary>
        /// Both values are stored as given with no checks, so an unaccepted answer can still carry
        /// any status.
        /// </summary>
        internal GoogleMapWpfPersistenceOption(bool accepted, PersistenceStatus status)
        {
            this.Accepted = accepted;
            this.Status = status;
        }

        #endregion

        #endregion

        #region Properties

        #region Internal

        /// <summary>
        /// Whether the server accepted the key.
        /// </summary>
        internal bool Accepted
        {
            get;
            set;
        }

        internal PersistenceStatus Status
        {
            get;
            set;
        }

        #endregion

        #endregion
    }

    #endregion
}
