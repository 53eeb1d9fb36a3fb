/*
 * Wraps Meziantou's CredentialManager so that credentials are read, written, deleted and listed by
 * their target id.
 */
using Meziantou.Framework.Win32;
using SiMon_Common.Interfaces.Services;
using System.Diagnostics.CodeAnalysis;

namespace SiMon_CommonControls.WPF.Services;

/// <summary>
/// Keeps the credentials in the Windows credential store (generic credentials of the current user).
/// </summary>
public class WindowsCredentialHandler : ICredentialHandler
{
    public bool TryReadCredential(string id, [NotNullWhen(true)] out string password)
    {
        // A missing credential makes password null and the result false; the ! only satisfies the
        // non-null out type.
        password = CredentialManager.ReadCredential(id)?.Password!;
        return password != null;
    }

    public void WriteCredential(string id, string username, string password)
    {
        // LocalMachine persistence keeps the entry across logon sessions on this computer.
        CredentialManager.WriteCredential(id, username, password, CredentialPersistence.LocalMachine);
    }

    public bool DeleteCredential(string id)
    {
        return CredentialManager.TryDeleteCredential(id);
    }

    public List<string> GetCredentialIDs()
    {
        // ApplicationName is the target each credential was stored under, the same id the other
        // methods take.
        return CredentialManager.EnumerateCredentials().Select(credential => credential.ApplicationName).ToList();
    }
}
