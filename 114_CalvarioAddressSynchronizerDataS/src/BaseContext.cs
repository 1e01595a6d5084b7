/*
 * Shared base for the SQL Server data sources. It stores the connection string, table prefix,
 * Outlook prefix and company number given to the constructor, points Entity Framework at SQL
 * Server, and leaves GetModifiedSince to each subclass. Subclasses map their rows to contacts and
 * pass phone fields through ChangePhone, which rewrites numbers into a "+country (area) rest"
 * layout.
 */
using Microsoft.EntityFrameworkCore;
using NLog;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace Calvario.AddressSynchronizer.DataSource.MsSqlDb
{
    public abstract class BaseContext : DbContext, IDataSource<Int32, DateTime>
    {
        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Read by subclasses: tablePrefix in their table mappings, outlookPrefix and companyNumber
        /// in the contacts they build.
        /// </summary>
        private protected readonly string connectionString;
        private protected readonly string tablePrefix;
        private protected readonly string outlookPrefix;
        private protected readonly string companyNumber;

        public BaseContext(string connectionString, string tablePrefix = "", string outlookPrefix = null, string companyNumber = null)
        {
            this.connectionString = connectionString;
            this.tablePrefix = tablePrefix;
            this.outlookPrefix = outlookPrefix;
            this.companyNumber = companyNumber;
        }

        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            optionsBuilder.UseSqlServer(connectionString);
            base.OnConfiguring(optionsBuilder);
        }

        /// <summary>
        /// Returns contacts changed since lastTimeStamp together with the timestamp of this read.
        /// </summary>
        public abstract (IEnumerable<Contact<Int32>>, DateTime) GetModifiedSince(DateTime lastTimeStamp, string Category);

        /// <summary>
        /// Returns an empty string for null, empty or failing input. Example: " 0511/123-45 " is
        /// trimmed and the leading 0 becomes "+49 ". The regex then keeps "49" and "511/123-45",
        /// separators turn into spaces, and the result is "+49 (511) 123 45".
        /// </summary>
        private protected static string ChangePhone(String strPhoneNr)
        {
            string normalizedPhone = "";
            try
            {
                string strPhone = strPhoneNr;
                if (!string.IsNullOrEmpty(strPhone))
                {
                    strPhone = strPhone.Trim();

                    // A leading 00 becomes +, so the number is not then treated as national by the
                    // next check.
                    if (strPhone.StartsWith("00")) strPhone = "+" + strPhone.Substring(2, strPhone.Length - 2);
                    if (strPhone.StartsWith("0")) strPhone = "+49 " + strPhone.Substring(1, strPhone.Length - 1);

                    if (strPhone.StartsWith("+") && strPhone.Length > 3)
                    {
                        // Takes exactly two digits as country code and drops any spaces, brackets,
                        // zeros, slashes and dashes after it, so "+49 (0)511" becomes "+49 511".
                        Regex regexObj = new Regex(@"^\+(\d\d)[\s\(\)0/-]*(.*)");
                        MatchCollection matchResults = regexObj.Matches(strPhone);
                        if (matchResults.Count > 0)
                        {
                            var match = matchResults[0];
                            strPhone = "+" + match.Groups[1]?.ToString() + " " + match.Groups[2]?.ToString();
                        }
                    }

                    strPhone = strPhone.Replace("-", " ");
                    strPhone = strPhone.Replace("/", " ");
                    strPhone = strPhone.Replace("(", " ");
                    strPhone = strPhone.Replace(")", " ");
                    // Repeated replacing collapses any run of spaces to a single one.
                    while (strPhone.Contains("  "))
                        strPhone = strPhone.Replace("  ", " ");
                    strPhone = strPhone.Trim();

                    if (strPhone.StartsWith("+"))
                    {
                        var parts = strPhone.Split(" ");
                        // With only two parts, e.g. "+49 511", no brackets are added.
                        if (parts.Count() > 2)
                        {
                            strPhone = parts[0] + " (" + parts[1] + ") " + String.Join(" ", parts[2..]);
                        }
                    }

                    normalizedPhone = strPhone;
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, "ChangePhone");
            }
            return normalizedPhone;
        }
    }
}
