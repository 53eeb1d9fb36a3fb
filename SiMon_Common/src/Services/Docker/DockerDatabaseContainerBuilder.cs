using SiMon_Common.Interfaces.Builder;

namespace SiMon_Common.Services.Docker;

/// <summary>
/// Collects the setup data of a database container; every setter returns the concrete builder.
/// </summary>
public abstract class DockerDatabaseContainerBuilder<TConcrete> : IDockerDatabaseContainerBuilder<TConcrete>
    where TConcrete : DockerDatabaseContainerBuilder<TConcrete>
{
    protected readonly DockerDatabaseContainerData _Data = new();

    public DockerDatabaseContainerData Build() => _Data;

    public TConcrete SetContainerHostName(string name)
    {
        _Data.ContainerHostName = name;
        return (TConcrete)this;
    }

    public TConcrete SetContainerName(string name)
    {
        _Data.ContainerName = name;
        return (TConcrete)this;
    }

    public TConcrete SetEnvironmentVariable(string key, string value)
    {
        _Data.EnvironmentVariables[key] = value;
        return (TConcrete)this;
    }

    public TConcrete SetPortBinding(int containerPort, int hostPort, string hostIP = "localhost")
    {
        _Data.PortBindings[containerPort] = new PortBindingData(hostIP, hostPort);
        return (TConcrete)this;
    }

    public TConcrete SetVolume(string containerPath, string hostPath, bool removeWhenContainerIsRemoved = false)
    {
        _Data.Volumes.RemoveAll(x => x.ContainerPath == containerPath);
        _Data.Volumes.Add(new VolumeData(containerPath, hostPath, removeWhenContainerIsRemoved));
        return (TConcrete)this;
    }

    public TConcrete AttachOutputs(bool attach = true)
    {
        _Data.AttachOutputs = attach;
        return (TConcrete)this;
    }

    public TConcrete RemoveContainerAtShutdown(bool remove = false)
    {
        _Data.RemoveContainerAtShutdown = remove;
        return (TConcrete)this;
    }
}

/// <summary>
/// Builder of an SQL Server container: port 1433 inside, data and script folders, sa password.
/// </summary>
public class DockerMsSqlServerDatabaseContainerBuilder
    : DockerDatabaseContainerBuilder<DockerMsSqlServerDatabaseContainerBuilder>, IDockerMsSqlServerDatabaseContainerBuilder
{
    public const int DefaultDatabasePort = 1433;
    public const string DataPath = "/var/opt/mssql/data";
    public const string ScriptPath = "/var/opt/mssql/scripts";

    public DockerMsSqlServerDatabaseContainerBuilder SetDatabasePort(int databasePort)
        => SetPortBinding(DefaultDatabasePort, databasePort);

    public DockerMsSqlServerDatabaseContainerBuilder SetDataVolume(string hostPath)
        => SetVolume(DataPath, hostPath);

    public DockerMsSqlServerDatabaseContainerBuilder SetScriptVolume(string hostPath, bool removeWhenContainerIsRemoved = false)
        => SetVolume(ScriptPath, hostPath, removeWhenContainerIsRemoved);

    public DockerMsSqlServerDatabaseContainerBuilder SetDefaultDatabasePort()
        => SetDatabasePort(DefaultDatabasePort);

    public DockerMsSqlServerDatabaseContainerBuilder SetSAPassword(string password)
        => SetEnvironmentVariable("MSSQL_SA_PASSWORD", password);
}
