namespace SiMon_Common.Services.Docker;

/// <summary>
/// A host port binding of a container port; the key of PortBindings is the container port.
/// </summary>
public record PortBindingData(string HostIP, int HostPort);

/// <summary>
/// A folder of the host bound into the container.
/// </summary>
public record VolumeData(string ContainerPath, string HostPath, bool RemoveWhenContainerIsRemoved);

/// <summary>
/// Setup data of a database container, built by the container builders.
/// </summary>
public class DockerDatabaseContainerData
{
    public string? ContainerName { get; set; }
    public string? ContainerHostName { get; set; }
    public bool AttachOutputs { get; set; }
    public bool RemoveContainerAtShutdown { get; set; }
    public Dictionary<string, string> EnvironmentVariables { get; } = [];
    public Dictionary<int, PortBindingData> PortBindings { get; } = [];
    public List<VolumeData> Volumes { get; } = [];

    /// <summary>
    /// Returns the variables in docker's "KEY=value" form.
    /// </summary>
    public List<string> GetEnvironmentParameters() => EnvironmentVariables.Select(x => $"{x.Key}={x.Value}").ToList();

    /// <summary>
    /// Returns the volumes in docker's bind form "hostPath:containerPath".
    /// </summary>
    public List<string> GetVolumeParameters() => Volumes.Select(x => $"{x.HostPath}:{x.ContainerPath}").ToList();
}
