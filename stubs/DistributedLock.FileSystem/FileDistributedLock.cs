// Stand-in for DistributedLock.FileSystem (not the real library), with the provider that 048 creates.
// A lock is the file <directory>/<name>.lock opened exclusively: while one process holds it open,
// no other can open it; disposing the handle closes the file and frees the lock.
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;

namespace Medallion.Threading.FileSystem
{
    public sealed class FileDistributedSynchronizationProvider : IDistributedLockProvider
    {
        private readonly DirectoryInfo _lockFileDirectory;

        public FileDistributedSynchronizationProvider(DirectoryInfo lockFileDirectory) => _lockFileDirectory = lockFileDirectory;

        public FileDistributedLock CreateLock(string name) => new FileDistributedLock(_lockFileDirectory, name);

        IDistributedLock IDistributedLockProvider.CreateLock(string name) => CreateLock(name);
    }

    public sealed class FileDistributedLock : IDistributedLock
    {
        public FileDistributedLock(DirectoryInfo lockFileDirectory, string name)
        {
            Name = name;
            LockFile = new FileInfo(Path.Combine(lockFileDirectory.FullName, name + ".lock"));
        }

        public string Name { get; }

        public FileInfo LockFile { get; }

        public IDistributedSynchronizationHandle? TryAcquire(TimeSpan timeout = default, CancellationToken cancellationToken = default)
        {
            Directory.CreateDirectory(LockFile.DirectoryName!);
            var until = DateTime.UtcNow + timeout;
            while (true)
            {
                try
                {
                    return new Handle(new FileStream(LockFile.FullName, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None));
                }
                catch (IOException) when (timeout == Timeout.InfiniteTimeSpan || DateTime.UtcNow < until)
                {
                    Thread.Sleep(50);
                }
                catch (IOException)
                {
                    return null;
                }
                cancellationToken.ThrowIfCancellationRequested();
            }
        }

        public IDistributedSynchronizationHandle Acquire(TimeSpan? timeout = null, CancellationToken cancellationToken = default) =>
            TryAcquire(timeout ?? Timeout.InfiniteTimeSpan, cancellationToken) ?? throw new TimeoutException($"Lock {Name} not acquired");

        public ValueTask<IDistributedSynchronizationHandle?> TryAcquireAsync(TimeSpan timeout = default, CancellationToken cancellationToken = default) =>
            new ValueTask<IDistributedSynchronizationHandle?>(TryAcquire(timeout, cancellationToken));

        public ValueTask<IDistributedSynchronizationHandle> AcquireAsync(TimeSpan? timeout = null, CancellationToken cancellationToken = default) =>
            new ValueTask<IDistributedSynchronizationHandle>(Acquire(timeout, cancellationToken));

        private sealed class Handle : IDistributedSynchronizationHandle
        {
            private readonly FileStream _stream;

            public Handle(FileStream stream) => _stream = stream;

            public CancellationToken HandleLostToken => CancellationToken.None;

            public void Dispose() => _stream.Dispose();

            public ValueTask DisposeAsync() => _stream.DisposeAsync();
        }
    }
}
