/*
 * An immutable set of login name, host identifier, profile type and port, stored exactly as given;
 * the port range and empty strings are not checked.
 */
using SiMon_Classes;

namespace SiMon_Common.Models;

public class ProfileParams
{
    public string LoginName { get; }
    public string HostIdentifier { get; }
    public UserProfileType ProfileType { get; }
    public int Port { get; }


    public ProfileParams(string loginName, string hostIdentifier, UserProfileType profileType, int port)
    {
        LoginName = loginName;
        HostIdentifier = hostIdentifier;
        ProfileType = profileType;
        Port = port;
    }

}
