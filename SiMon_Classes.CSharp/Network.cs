using System.Collections.Generic;
using System.Diagnostics;
using System.Net;
using System.Text.RegularExpressions;

namespace SiMon_Classes.CSharp
{
    public record IPAddressInfo(IPAddress IP, IPAddress Mask, IPAddress Broadcast);

    public static class Cli
    {
        /// <summary>
        /// Runs /sbin/ifconfig (not on every user's PATH) and returns each IPv4 address with its netmask and broadcast address (Nothing where ifconfig shows none).
        /// </summary>
        public static List<IPAddressInfo> ExecuteIfConfig()
        {
            ProcessStartInfo startInfo = new ProcessStartInfo("/sbin/ifconfig") { RedirectStandardOutput = true, UseShellExecute = false };
            string output;
            using (Process process = Process.Start(startInfo))
            {
                output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
            }

            List<IPAddressInfo> result = new List<IPAddressInfo>();
            foreach (Match m in Regex.Matches(output, @"inet (?:addr:)?([\d.]+)\s+(?:Bcast:([\d.]+)\s+)?(?:netmask|Mask:)\s*([\d.]+)(?:\s+broadcast\s+([\d.]+))?"))
            {
                // Old-style output names Bcast before Mask, newer output names broadcast after netmask.
                string bcast = m.Groups[2].Success ? m.Groups[2].Value : m.Groups[4].Value;
                IPAddress broadcast = bcast.Length > 0 ? IPAddress.Parse(bcast) : null;
                result.Add(new IPAddressInfo(IPAddress.Parse(m.Groups[1].Value), IPAddress.Parse(m.Groups[3].Value), broadcast));
            }
            return result;
        }
    }
}
