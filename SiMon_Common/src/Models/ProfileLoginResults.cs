/*
 * Pairs a user profile with the host login result arguments; both are set once in the constructor,
 * are read-only afterwards and are not null-checked.
 */
using SiMon_Classes;

namespace SiMon_Common.Models;

public class ProfileLoginResults
{
    public clsUserProfile Profile { get; }
    public GalreRio.clsHostLoginResultArgs HostLoginResult { get; }

    public ProfileLoginResults(clsUserProfile profile, GalreRio.clsHostLoginResultArgs hostLoginResult)
    {
        Profile = profile;
        HostLoginResult = hostLoginResult;
    }
}
