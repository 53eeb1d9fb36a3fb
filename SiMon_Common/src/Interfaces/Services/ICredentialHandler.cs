using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Low-level credential store keyed by id; ICredentialService builds on profile-based access.
/// </summary>
public interface ICredentialHandler
{
    /// <summary>
    /// Tries to read the credential with the given id from storage.
    /// Returns true, if it is contained, otherwise false.
    /// </summary>
    /// <param name="id"></param>
    /// <param name="password"></param>
    bool TryReadCredential(string id, [NotNullWhen(true)] out string password);

    /// <summary>
    /// Writes the user id and password into storage.
    /// </summary>
    /// <param name="id"></param>
    /// <param name="username"></param>
    /// <param name="password"></param>
    void WriteCredential(string id, string username, string password);

    /// <summary>
    /// Deletes the credentials with the given id from storage.
    /// Returns true, if deletion was successful, otherwise false.
    /// </summary>
    /// <param name="id"></param>
    bool DeleteCredential(string id);

    /// <summary>
    /// Returns all stored credential ids from storage.
    /// </summary>
    List<string> GetCredentialIDs();
}
