/*
 * Recognises two startup profile string forms. The extended form is login@host, an optional :port,
 * then /0 for a user or /1 for a group. The simple form is any non-blank string, meant to be used
 * as a display name. GetExtendedMatch breaks an extended string into a ProfileParams.
 */
using System;
using System.Text.RegularExpressions;
using SiMon_Classes;
using SiMon_Common.Interfaces.Services;
using SiMon_Common.Models;

namespace SiMon_Common.Services
{
    public class ProfileStringService : IProfileStringService
    {
        /// <summary>
        /// Not anchored, so IsMatch is true when the pattern appears anywhere in the string. With
        /// the lazy groups, "user@host:8080/1" gives the login name "user", host "host", port 8080
        /// and profile type 1.
        /// </summary>
        private readonly Regex _ExtendedProfileStringRegex = new Regex("(?<loginname>.+?)@(?<hostname>.+?)(:(?<port>[0-9]+))?/(?<profiletype>[01])");

        public ProfileStringService()
        {

        }

        public bool IsSimpleMatch(string profileString) {
            if (String.IsNullOrWhiteSpace(profileString)) return false;
            return true;
        }

        public bool IsExtendedMatch(string profileString) {
            if (String.IsNullOrWhiteSpace(profileString)) return false;
            return _ExtendedProfileStringRegex.IsMatch(profileString);
        }

        public ProfileParams? GetExtendedMatch(string profileString) {
            Match m = _ExtendedProfileStringRegex.Match(profileString);
            if (!m.Success) return null;

            string loginname = "";
            string hostname = "";
            UserProfileType profiletype = UserProfileType.User;
            // Used when the string has no ":port" part, for example "user@host/0" gives port 80.
            int port = 80;

            GroupCollection groups = m.Groups;
            if (groups.TryGetValue("loginname", out var matchedLoginName) && matchedLoginName?.Value is string loginNameValue) {
                loginname = loginNameValue;
            }
            if (groups.TryGetValue("hostname", out var matchedHostname) && matchedHostname?.Value is string hostNameValue) {
                hostname = hostNameValue;
            }
            if (groups.TryGetValue("profiletype", out var matchedProfileTypeString) && matchedProfileTypeString?.Value is string profileTypeString) {
                // The regex only allows 0 or 1 here, so "1" gives a group and "0" gives a user.
                profiletype = profileTypeString switch {
                    "1" => UserProfileType.Group,
                    _ => UserProfileType.User
                };
            }
            if (groups.TryGetValue("port", out var matchedPort) && matchedPort?.Value is string portValue && int.TryParse(portValue, out int matchedPortValue)) {
                port = matchedPortValue;
            }

            return new ProfileParams(loginname, hostname, profiletype, port);
        }
    }
}
