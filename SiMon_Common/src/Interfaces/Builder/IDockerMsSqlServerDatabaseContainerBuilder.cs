using SiMon_Common.Services.Docker;
using System.Diagnostics.CodeAnalysis;
using Docker.DotNet.Models;

namespace SiMon_Common.Interfaces.Builder;

/// <summary>
/// SQL Server specific builder; its setters return the concrete builder so they chain with the
/// generic setters.
/// </summary>
public interface IDockerMsSqlServerDatabaseContainerBuilder
{
    /// <summary>
    /// Builds the database container.
    /// </summary>
    /// <returns></returns>
    DockerDatabaseContainerData Build();

    /// <summary>
    /// Sets the docker port the sql server is availbable on.
    /// </summary>
    DockerMsSqlServerDatabaseContainerBuilder SetDatabasePort(int databasePort);

    /// <summary>
    /// Sets up the data folder of the database on the host.
    /// </summary>
    DockerMsSqlServerDatabaseContainerBuilder SetDataVolume(string hostPath);

    /// <summary>
    /// Sets up the script folder, that is automatically executed at container startup.
    /// </summary>
    /// <param name="hostPath"></param>
    /// <param name="removeWhenContainerIsRemoved"></param>
    /// <returns></returns>
    DockerMsSqlServerDatabaseContainerBuilder SetScriptVolume(string hostPath, bool removeWhenContainerIsRemoved = false);

    /// <summary>
    /// Sets the microsoft default port 1433 for the database port.
    /// </summary>
    DockerMsSqlServerDatabaseContainerBuilder SetDefaultDatabasePort();

    /// <summary>
    /// Sets the sql server sa-password.
    /// </summary>
    DockerMsSqlServerDatabaseContainerBuilder SetSAPassword(string password);
}
