using SiMon_Classes;
using System.Diagnostics.CodeAnalysis;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Stores and reads password credentials per user profile.
/// </summary>
public interface ICredentialService
{
    /// <summary>
    /// Writes the username and password of the given profile securely in local storage.
    /// </summary>
    /// <param name="profile"></param>
    /// <param name="password"></param>
    void WriteCredentials(clsUserProfile profile, string password);

    /// <summary>
    /// Tries to read the hash of the password of the given user (based on the profile) from secure local storage.
    /// </summary>
    /// <param name="profile"></param>
    /// <returns></returns>
    bool TryReadCredentials(clsUserProfile profile, [NotNullWhen(true)] out string password);

    /// <summary>
    /// Reads the hash of the password of the given user (based on the profile) from secure local storage (or null if not found).
    /// </summary>
    /// <param name="profile"></param>
    /// <returns></returns>
    string ReadCredentials(clsUserProfile profile);

    /// <summary>
    /// Removes the given profiles username/password from secure local storage.
    /// </summary>
    void RemoveStoredCredentials(clsUserProfile profile);

    /// <summary>
    /// Removes all stored username/password credentials from secure local storage.
    /// </summary>
    void RemoveStoredCredentials();
}
