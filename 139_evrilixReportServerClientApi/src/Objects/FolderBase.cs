using System.Collections.Generic;

namespace evrilix.ReportServer.ClientApi.Objects
{
    /// <summary>
    /// A folder of a tree of folders of the same kind.
    /// </summary>
    public abstract class FolderBase<T> where T : FolderBase<T>
    {
        public string Id { get; private set; }
        public string Name { get; private set; }
        public IReadOnlyList<T> SubFolders { get; private set; }

        internal FolderBase(string id, string name, List<T> subFolders)
        {
            Id = id;
            Name = name;
            SubFolders = subFolders ?? new List<T>();
        }
    }
}
