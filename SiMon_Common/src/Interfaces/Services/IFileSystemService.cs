using System.Diagnostics.CodeAnalysis;
using System.IO;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Micro-API for some file-system functions.
/// </summary>
public interface IFileSystemService
{
    /// <summary>
    /// Tries to create a directory and give the current user full access to it.
    /// Returns a value, whether it was successful to do so.
    /// </summary>
    /// <param name="folderPath"></param>
    /// <param name="directory"></param>
    bool TryCreateDirectoryWithFullAccess(string folderPath, [NotNullWhen(true)] out DirectoryInfo directory);

    /// <summary>
    /// Deletes the given directory (and content)
    /// </summary>
    /// <param name="folderPath"></param>
    /// <param name="recursive"></param>
    void DeleteDirectory(string folderPath, bool recursive= false);

    /// <summary>
    /// Measures and returns the size of the given directory. Includes all sub-directories.
    /// </summary>
    /// <param name="folderPath"></param>
    long GetDirectorySize(string folderPath);

    /// <summary>
    /// Sets the given directory (including all files and folders) to full access:
    /// Adds the Everyone FullControlPermission
    /// Inheritance is allowed for this directory and all sub folders and files
    /// Inheritance only gets set once.
    /// </summary>
    /// <param name="directory"></param>
    bool SetFullDirectoryAccess(DirectoryInfo directory);
}
