using SiMon_Common.Services.Docker;

namespace SiMon_Common.Interfaces.Builder;

/// <summary>
/// Self-referencing generic so each setter returns the concrete builder type and calls can be
/// chained without casts.
/// </summary>
public interface IDockerDatabaseContainerBuilder<out TConcrete> where TConcrete : DockerDatabaseContainerBuilder<TConcrete>
{
    /// <summary>
    /// Builds the database container.
    /// </summary>
    /// <returns></returns>
    DockerDatabaseContainerData Build();

    /// <summary>
    /// Sets the hostname of the container.
    /// </summary>
    /// <param name="name"></param>
    /// <returns></returns>
    public TConcrete SetContainerHostName(string name);

    /// <summary>
    /// Sets the name of the container.
    /// </summary>
    /// <param name="name"></param>
    /// <returns></returns>
    public TConcrete SetContainerName(string name);

    /// <summary>
    /// Adds an environment variable to the container.
    /// </summary>
    public TConcrete SetEnvironmentVariable(string key, string value);

    /// <summary>
    /// Sets a new container port binding.
    /// </summary>
    public TConcrete SetPortBinding(int containerPort, int hostPort, string hostIP = "localhost");

    /// <summary>
    /// Sets a new container volume (folder-binding).
    /// </summary>
    public TConcrete SetVolume(string containerPath, string hostPath, bool removeWhenContainerIsRemoved = false);

    /// <summary>
    /// Subscribes to the container stdout- and stderr-outputs to write to the standard outputs (console, console window, visual studio output).
    /// </summary>
    public TConcrete AttachOutputs(bool attach = true);

    /// <summary>
    /// When set to true, configures the container to be removed at service shutdown.
    /// </summary>
    /// <param name="remove"></param>
    /// <returns></returns>
    public TConcrete RemoveContainerAtShutdown(bool remove = false);

}
