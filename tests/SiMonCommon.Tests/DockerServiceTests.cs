using System.Diagnostics;
using SiMon_Common.Services.Docker;
using Xunit;

namespace SiMonCommon.Tests;

/// <summary>
/// DockerService against the Docker engine stand-in (stubs/DockerEngine), started as a process on a temp unix socket.
/// </summary>
public sealed class DockerServiceTests : IDisposable
{
    /// <summary>
    /// A new GUID per test instance, so parallel or leftover sockets never share a path.
    /// </summary>
    private readonly string _Socket = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".sock");
    private Process? _Engine;

    private DockerService StartEngine()
    {
        _Engine = Process.Start(new ProcessStartInfo("dotnet", [Path.Combine(AppContext.BaseDirectory, "DockerEngine.dll"), _Socket]) { RedirectStandardOutput = true })!;
        // Blocks until the engine writes its first line, so the service only connects once the
        // engine has answered.
        _Engine.StandardOutput.ReadLine();
        // The rest of the output is drained so that a full pipe cannot stall the engine.
        _ = _Engine.StandardOutput.BaseStream.CopyToAsync(Stream.Null);
        return new DockerService(new Uri("unix://" + _Socket));
    }

    public void Dispose()
    {
        // _Engine stays null in tests that never start the engine.
        _Engine?.Kill();
        File.Delete(_Socket);
    }

    [Fact]
    public async Task EveryCall_GivesDaemonOffline_WhenNothingListens()
    {
        var service = new DockerService(new Uri("unix://" + _Socket));
        Assert.False(await service.CheckDockerDaemonRunning());
        // The third case of each result union (IsT2) is the daemon-offline answer.
        Assert.True((await service.ListContainers()).IsT2);
        Assert.True((await service.StartContainer("x")).IsT2);
    }

    [Fact]
    public async Task Container_IsCreatedStartedListedStoppedAndRemoved()
    {
        var service = StartEngine();
        var data = new DockerDatabaseContainerData { ContainerName = "sql1" };
        data.PortBindings[1433] = new PortBindingData("127.0.0.1", 14330);
        // Creating a container before its image exists yields the error case.
        Assert.True((await service.CreateContainer("mssql/server:2022", data)).IsT1);

        Assert.True((await service.CreateImage("mssql/server", "2022")).IsT0);
        string id = (await service.CreateContainer("mssql/server:2022", data)).AsT0.Value.ID;
        Assert.False((await service.ContainerIsRunning(id)).AsT0);
        Assert.True((await service.StartContainer(id)).IsT0);
        // Starting a container that is already running still succeeds.
        Assert.True((await service.StartContainer(id)).IsT0);
        var attached = (await service.AttachOutput(id)).AsT0.Value;

        var container = Assert.Single((await service.ListContainers()).AsT0);
        Assert.Equal((id, "running", "mssql/server"), (container.ContainerID, container.State, container.ImageName));
        Assert.True((await service.StopContainer(id)).IsT0);
        Assert.Equal(("", ""), await attached.ReadOutputToEndAsync(default));
        // Stopping a container that has already stopped yields the error case.
        Assert.True((await service.StopContainer(id)).IsT1);
        Assert.True((await service.RemoveContainer(id)).IsT0);
        Assert.Equal($"Did not find container with id {id}", (await service.FindContainer(id)).AsT1.Value.Message);
    }

    [Fact]
    public async Task RunContainerCommand_GivesTheOutput_OrStderrAsError()
    {
        var service = StartEngine();
        var data = new DockerDatabaseContainerData();
        data.EnvironmentVariables["MSSQL_PID"] = "Express";
        await service.CreateImage("mssql/server");
        string id = (await service.CreateContainer("mssql/server", data)).AsT0.Value.ID;
        // Running a command before the container is started yields the error case.
        Assert.True((await service.RunContainerCommand(id, "echo x")).IsT1);
        await service.StartContainer(id);

        // The command goes through a shell: the environment variable set at creation and $((1 +
        // 2)) are both expanded.
        Assert.Equal("Express 3\n", (await service.RunContainerCommand(id, "echo $MSSQL_PID $((1 + 2))")).AsT0.Value);
        // Any stderr output turns the result into an error carrying that text, even though stdout
        // printed "done".
        Assert.Equal("warning\n", (await service.RunContainerCommand(id, "echo done; echo warning >&2")).AsT1.Value.Message);
    }
}
