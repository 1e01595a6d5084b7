namespace ERechnungExport
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Interface for database.
    /// </summary>
    internal interface IDatabaseFunction
    {
        /// <summary>
        /// Gets the ODBC data source.
        /// </summary>
        /// <value>
        /// The data source.
        /// </value>
        string DataSource { get; }

        /// <summary>
        /// Gets the database number.
        /// </summary>
        /// <value>
        /// The database no.
        /// </value>
        int DbNo { get; }

        /// <summary>
        /// Gets the password.
        /// </summary>
        /// <value>
        /// The password.
        /// </value>
        string Password { get; }

        /// <summary>
        /// Gets the user id.
        /// </summary>
        /// <value>
        /// The user id.
        /// </value>
        string UserID { get; }

        /// <summary>
        /// Checks the database connections.
        /// </summary>
        /// <param name="exception">The exception.</param>
        /// <returns>
        /// Whether the database connections are working.
        /// </returns>
        bool CheckDbConnections(out Exception exception);

        /// <summary>
        /// Gets list of all user and their no.
        /// </summary>
        /// <returns>
        /// All users by their number.
        /// </returns>
        Dictionary<int, string> GetAllUser();

        /// <summary>
        /// Finds the address name by number.
        /// </summary>
        /// <param name="Nr">The Nr.</param>
        /// <returns>
        /// Looks for the name of given adress no.
        /// </returns>
        string FindAdressNameByNr(string Nr);
    }
}
