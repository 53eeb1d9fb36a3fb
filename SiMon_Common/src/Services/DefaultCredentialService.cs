/*
 * Stores, reads and deletes a profile's password through the credential handler, under names built
 * from AppIDFormat and two profile hashes. Writes and per-profile deletes touch both the
 * advanced-hash and the simple-hash entries. Reads prefer the advanced entry and fall back to the
 * simple one.
 */
using SiMon_Classes;
using SiMon_Common.Interfaces.Services;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

namespace SiMon_Common.Services;

/// <summary>
/// Default implementation of credential service. Uses the OS credential components
/// </summary>
public class DefaultCredentialService : ICredentialService
{
    /// <summary>
    /// The {0} slot takes a profile hash. The "SiMonEnv//" prefix before it is also the literal
    /// that the parameterless RemoveStoredCredentials matches, so the two must change together.
    /// </summary>
    public const string AppIDFormat = "SiMonEnv//{0}";

    private readonly ICredentialHandler _CredentialHandler;

    public DefaultCredentialService(ICredentialHandler credentialHandler)
    {
        _CredentialHandler = credentialHandler;
    }

    public void WriteCredentials(clsUserProfile profile, string password)
    {
        var advancedHash = profile.GetAdvancedHash();
        var appName = string.Format(AppIDFormat, advancedHash);
        var simpleHash = profile.GetSimpleHash();
        var simpleAppName = string.Format(AppIDFormat, simpleHash);

        _CredentialHandler.WriteCredential(appName, advancedHash, password);
        _CredentialHandler.WriteCredential(simpleAppName, simpleHash, password);
    }

    public bool TryReadCredentials(clsUserProfile profile, [NotNullWhen(true)] out string? password)
    {
        var advancedHash = profile.GetAdvancedHash();
        var appName = string.Format(AppIDFormat, advancedHash);

        if (_CredentialHandler.TryReadCredential(appName, out password))
            return true;

        // Try the simple profile hash
        var simpleHash = profile.GetSimpleHash();
        var simpleAppName = string.Format(AppIDFormat, simpleHash);
        // This fallback is reached only when the advanced entry is missing. A hit rewrites both
        // entries, so the next read succeeds on the advanced name.
        if (_CredentialHandler.TryReadCredential(simpleAppName, out password))
        {
            // Migrate to the new hash
            Trace.TraceInformation("Migrating the profile password to the new hash");
            WriteCredentials(profile, password);
            return true;
        }

        password = null;
        return false;
    }


    public string? ReadCredentials(clsUserProfile profile)
    {
        // The bool result is ignored; password is null when neither entry exists.
        TryReadCredentials(profile, out var password);
        return password;
    }


    public void RemoveStoredCredentials(clsUserProfile profile)
    {
        var advancedHash = profile.GetAdvancedHash();
        var appName = string.Format(AppIDFormat, advancedHash);
        var simpleHash = profile.GetSimpleHash();
        var simpleAppName = string.Format(AppIDFormat, simpleHash);

        _CredentialHandler.DeleteCredential(appName);
        _CredentialHandler.DeleteCredential(simpleAppName);
    }


    public void RemoveStoredCredentials()
    {
        var allNames = _CredentialHandler.GetCredentialIDs();
        // Deletes every handler ID with this prefix, including the entries of all other profiles.
        var matchingNames = allNames.Where(name => name.StartsWith("SiMonEnv//")).ToList();
        foreach (var matchingName in matchingNames)
        {
            _CredentialHandler.DeleteCredential(matchingName);
            Debug.WriteLine("Removed credential " + matchingName);
        }
    }
}
