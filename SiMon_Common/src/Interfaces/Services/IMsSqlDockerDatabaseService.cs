using System;
using System.Threading;
using System.Threading.Tasks;
using Docker.DotNet.Models;
using SiMon_Common.ReturnValues;
using SiMon_Common.Services.Docker;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Handles DevOps-Specific actions regarding the simulation mssql database docker container.
/// </summary>
public interface IMsSqlDockerDatabaseService
{
        /// <summary>
        /// Tells, whether the container with the loaded script was created and started.
        /// </summary>
        bool ContainerHasBeenStarted { get; }

        /// <summary>
        /// The currently running (= active) mssql docker container database container.
        /// Returns null, if no container is running => basic controller database is used.
        /// </summary>
        string CurrentActiveContainerID { get; }
    
        // MsSql-Server Docker Image
        /// <summary>
        /// Tries to pull the newest mssql-server 2019-latest docker image.
        /// Requires a running docker service.
        /// </summary>
        Task<DockerResult> PullImage(IProgress<JSONMessage> progress = null, CancellationToken token = default);

        // Database Settings
        /// <summary>
        /// Sets the default user and password for the database container creation.
        /// </summary>
        /// <param name="loginname"></param>
        /// <param name="password"></param>
        void SetDBUserCredentials(string loginname, string password);

        /// <summary>
        /// Creates the SQL script directory if it does not exist.
        /// </summary>
        CreateScriptDirectoryResult CreateSqlScriptDirectory();

        /// <summary>
        ///  Creates the SQL script directory with the current user as owner
        ///  or the provided parameters. This is necessary for database authentication.
        /// </summary>
        /// <param name="loginname"></param>
        /// <param name="password"></param>
        /// <returns></returns>
        CreateScriptDirectoryResult CreateSqlScriptDirectory(string loginname, string password);
        
        // Database Container
        /// <summary>
        /// Creates manages or starts the mssql database docker container.
        /// Requires a running docker service.
        /// </summary>
        Task<StartContainerResult> CreateAndStartContainer(DockerDatabaseContainerData data, CancellationToken token = default);

        /// <summary>
        /// Loads the connection/configuration data from the given docker container 
        /// and returns a result.
        /// </summary>
        Task<DatabaseSettingsResult> GetDatabaseSettings(string containerID);

        /// <summary>
        /// Checks whether an mssql-database container is running on the docker host system.
        /// </summary>
        Task<RunningContainerResult> GetRunningSqlDBContainer();

        /// <summary>
        /// Returns a StartContainerResult, containing the running container, an error or an offline daemon.
        /// </summary>
        Task<StartContainerResult> SelectContainerAsDBContainer(MsSqlDockerContainerStartupData data, CancellationToken token = default);

        /// <summary>
        /// Checks, whether the current container is running and returns a result.
        /// </summary>
        Task<ContainerStatusResult> ContainerIsRunning();

        /// <summary>
        /// Tries to execute the initialisation script in the initialisation container.
        /// Returns a result.
        /// </summary>
        Task<DockerResult> RunInitScript(CancellationToken token = default);

        /// <summary>
        /// Deletes the mssql container.
        /// Returns a result.
        /// </summary>
        Task<DockerResult> StopAndRemoveContainer(CancellationToken token = default);

        /// <summary>
        /// Removes all settings.
        /// </summary>
        void Reset();

        /// <summary>
        /// Removes the mssql container and deletes all persistent data.
        /// </summary>
        /// <returns></returns>
        Task CleanUp();
}
