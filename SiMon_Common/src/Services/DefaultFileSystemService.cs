/*
 * Wraps folder operations: creation followed by a full-access step, recursive size totals and
 * deletion. The base SetFullDirectoryAccess returns false, so TryCreateDirectoryWithFullAccess
 * reports false here even for an existing or newly created folder, unless a derived class
 * overrides that step.
 */
using System.Diagnostics.CodeAnalysis;

namespace SiMon_Common.Services;

public class DefaultFileSystemService : SiMon_Common.Interfaces.Services.IFileSystemService
{
    public bool TryCreateDirectoryWithFullAccess(string folderPath, [NotNullWhen(true)] out System.IO.DirectoryInfo? directory)
    {
        // The out value is set before any check, so callers get the DirectoryInfo even on a false
        // result.
        directory = new System.IO.DirectoryInfo(folderPath);

        if (directory.Exists)
            return this.SetFullDirectoryAccess(directory);

        directory.Create();
        if (!directory.Exists)
            return false;

        return this.SetFullDirectoryAccess(directory);
    }

    public void DeleteDirectory(string folderPath, bool recursive = false)
    {
        System.IO.Directory.Delete(path: folderPath, recursive: recursive);
    }

    public long GetDirectorySize(string folderPath)
    {
        if (string.IsNullOrWhiteSpace(folderPath) || !System.IO.Directory.Exists(folderPath))
            return 0L;

        System.IO.DirectoryInfo directory = new System.IO.DirectoryInfo(folderPath);
        long totalSizeInBytes = directory.EnumerateFiles("*.*", System.IO.SearchOption.AllDirectories).Sum(fi => fi.Length);
        return totalSizeInBytes;
    }

    public virtual bool SetFullDirectoryAccess(System.IO.DirectoryInfo directory)
    {
        return false;
    }
}
