/*
 * Credential handler that keeps nothing: writes are dropped, the ID list is always empty, deletes
 * report false, and reads fail with a null password.
 */
using System.Diagnostics.CodeAnalysis;
using SiMon_Common.Interfaces.Services;

namespace SiMon_Common.Services;

public class MemoryCredentialHandler : ICredentialHandler
{
    public bool DeleteCredential(string id)
    {
        return false;
    }

    public List<string> GetCredentialIDs()
    {
        return new List<string>();
    }

    public bool TryReadCredential(string id, [NotNullWhen(true)] out string? password)
    {
        password = null;
        return false;
    }

    public void WriteCredential(string id, string username, string password)
    {
        // do nothing
    }
}
