// Stand-in for DistributedLock.FileSystem (not the real library): a lock is a file "<name>.lock" in the given folder,
// held open with no sharing while its handle lives, so a second holder (another provider on the same folder, another
// process) is refused until the handle is disposed. Only what the code calls: the provider and its locks.
using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Threading.Tasks;

namespace Medallion.Threading.FileSystem
{
    public sealed class FileDistributedSynchronizationProvider : IDistributedLockProvider
    {
        readonly DirectoryInfo _directory;

        public FileDistributedSynchronizationProvider(DirectoryInfo directory) =>
            _directory = directory ?? throw new ArgumentNullException(nameof(directory));

        public IDistributedLock CreateLock(string name) => new FileDistributedLock(_directory, name);
    }

    public sealed class FileDistributedLock : IDistributedLock
    {
        readonly DirectoryInfo _directory;
        readonly string _path;

        public FileDistributedLock(DirectoryInfo directory, string name) { _directory = directory; Name = name; _path = Path.Combine(directory.FullName, name + ".lock"); }

        /// <summary>A lock that is the given file itself.</summary>
        public FileDistributedLock(FileInfo file) { _directory = file.Directory; Name = file.Name; _path = file.FullName; }

        public string Name { get; }

        public IDistributedSynchronizationHandle TryAcquire(TimeSpan timeout = default, CancellationToken cancellationToken = default)
        {
            var watch = Stopwatch.StartNew();
            while (true)
            {
                _directory.Create();
                try
                {
                    return new Handle(new FileStream(_path, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None));
                }
                catch (IOException) when (watch.Elapsed < timeout || timeout == Timeout.InfiniteTimeSpan)
                {
                    cancellationToken.WaitHandle.WaitOne(50);
                    cancellationToken.ThrowIfCancellationRequested();
                }
                catch (IOException)
                {
                    return null;
                }
            }
        }

        public IDistributedSynchronizationHandle Acquire(TimeSpan? timeout = null, CancellationToken cancellationToken = default) =>
            TryAcquire(timeout ?? Timeout.InfiniteTimeSpan, cancellationToken) ?? throw new TimeoutException("Lock " + Name + " not acquired");

        /// <summary>
        /// This stub blocks the calling thread while it waits, polling every 50 ms until the
        /// timeout, and then returns an already completed task; the real library waits
        /// asynchronously.
        /// </summary>
        public ValueTask<IDistributedSynchronizationHandle> TryAcquireAsync(TimeSpan timeout = default, CancellationToken cancellationToken = default) =>
            new ValueTask<IDistributedSynchronizationHandle>(TryAcquire(timeout, cancellationToken));

        public ValueTask<IDistributedSynchronizationHandle> AcquireAsync(TimeSpan? timeout = null, CancellationToken cancellationToken = default) =>
            new ValueTask<IDistributedSynchronizationHandle>(Acquire(timeout, cancellationToken));

        sealed class Handle : IDistributedSynchronizationHandle
        {
            readonly FileStream _file;
            public Handle(FileStream file) { _file = file; }
            public CancellationToken HandleLostToken => CancellationToken.None;
            public void Dispose() => _file.Dispose();
            public ValueTask DisposeAsync() { Dispose(); return default; }
        }
    }
}
