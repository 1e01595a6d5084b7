/*
 * Runs one incremental pass: it fetches the contacts changed since a timestamp in one category,
 * hands them to the target, and returns the data source's new timestamp. The caller stores that
 * value and passes it to the next call.
 */
namespace Calvario.AddressSynchronizer
{
    using System;
    using System.Collections.Generic;

    public class Synchronizer<KEY, TIMESTAMP>
    {
        private readonly IDataSource<KEY, TIMESTAMP> dataSource;
        private readonly ITarget<KEY> target;

        public Synchronizer(IDataSource<KEY, TIMESTAMP> dataSource, ITarget<KEY> target)
        {
            this.dataSource = dataSource;
            this.target = target;
        }

        /// <summary>
        /// The new timestamp is returned only after CreateOrUpdate finishes. If either call throws,
        /// the exception reaches the caller, who keeps the old timestamp, so the same changes are
        /// fetched again.
        /// </summary>
        public TIMESTAMP Synchronize(TIMESTAMP lastTimeStamp, string Category)
        {
            try
            {
                var (data, timestamp) = this.dataSource.GetModifiedSince(lastTimeStamp, Category);
                this.target.CreateOrUpdate(data);

                return timestamp;
            }
            catch (Exception)
            {
                // A bare throw rethrows the exception with its original stack trace.
                throw;
            }
        }
    }

    public interface IDataSource<KEY, TIMESTAMP>
    {
        (IEnumerable<Contact<KEY>> data, TIMESTAMP timestamp) GetModifiedSince(TIMESTAMP lastTimeStamp, string Category);
    }

    public interface ITarget<KEY>
    {
        void CreateOrUpdate(IEnumerable<Contact<KEY>> contacts);
    }
}
