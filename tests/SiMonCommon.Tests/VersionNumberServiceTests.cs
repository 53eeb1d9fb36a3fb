/*
 * Checks DefaultVersionNumberService by running UpdateServer.dll as a separate dotnet process on
 * loopback that reports a chosen version. The local assembly version is compared with one whose
 * minor number is raised by 0 or 1, and an address with nothing behind it must give null.
 */
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using SiMon_Common.Services;
using Xunit;

namespace SiMonCommon.Tests;

/// <summary>
/// DefaultVersionNumberService against the update server stand-in (stubs/UpdateServer), started as a process on loopback.
/// </summary>
public class VersionNumberServiceTests
{
    [Theory]
    [InlineData(1, true)]
    [InlineData(0, false)]
    public async Task CheckViewerUpdateAvailable_ComparesTheServersVersionWithTheLocalOne(int minorAhead, bool updateAvailable)
    {
        var service = new DefaultVersionNumberService(TestSupport.Proxy<SiMon_Classes.ILogger>(_ => null), $"http://127.0.0.1:{FreePort()}");
        // Nothing listens on this freshly freed port, so the check yields null rather than
        // throwing.
        Assert.Null(await service.CheckViewerUpdateAvailable("net1"));

        var local = service.GetLocalAssemblyVersion()!;
        var online = new Version(local.Major, local.Minor + minorAhead, local.Build, local.Revision);
        int port = FreePort();
        using var server = Process.Start(new ProcessStartInfo("dotnet", [Path.Combine(AppContext.BaseDirectory, "UpdateServer.dll"), online.ToString(), port.ToString()]) { RedirectStandardOutput = true })!;
        try
        {
            // Waits for the server's first output line, so the request below is sent only after
            // the process has started producing output.
            server.StandardOutput.ReadLine();
            service = new DefaultVersionNumberService(TestSupport.Proxy<SiMon_Classes.ILogger>(_ => null), $"http://127.0.0.1:{port}");
            var update = (await service.CheckViewerUpdateAvailable("net1"))!;
            Assert.Equal((local, online, updateAvailable), (update.CurrentVersion, update.UpdatedVersion, update.UpdateAvailable));
        }
        finally
        {
            server.Kill();
        }
    }

    private static int FreePort()
    {
        // Port 0 lets the OS pick an unused port; the listener is stopped right away so the caller
        // can bind that port.
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        return port;
    }
}
