using System;
using System.Threading;
using System.Threading.Tasks;
using Docker.DotNet;
using Docker.DotNet.Models;
using OneOf;
using OneOf.Types;
using SiMon_Common.ReturnValues;
using SiMon_Common.Services.Docker;

namespace SiMon_Common.Interfaces.Services;

/// <summary>
/// Wraps the local Docker client; most calls return result types instead of throwing, except
/// InitialiseLocalService when Docker is absent.
/// </summary>
public interface IDockerService
{
    /// <summary>
    /// Initialises the local docker client.
    /// Raises an exception, if Docker isn't installed on the machine running the program.
    /// </summary>
    void InitialiseLocalService();

    /// <summary>
    /// Checks, whether the local docker daemon service is running and returns true, if so. Otherwise, false is returned.
    /// </summary>
    Task<bool> CheckDockerDaemonRunning();

    /// <summary>
    /// Tries to create the given image on the local docker daemon. 
    /// </summary>
    Task<DockerResult> CreateImage(string imageIdentifier, string tag = "latest", IProgress<JSONMessage> progress = null, CancellationToken token = default);

    /// <summary>
    /// Tries to find the given docker container and returns a result with the
    /// container, if found.
    /// </summary>
    Task<FindContainerResult> FindContainer(string id);

    /// <summary>
    /// Tries to gather all docker containers and return them in a result value.
    /// </summary>
    /// <returns></returns>
    Task<ListContainerResult> ListContainers();
        
    /// <summary>
    /// Determines, whether the given container is running and returns a result.
    /// </summary>
    Task<ContainerStatusResult> ContainerIsRunning(string containerID);

    /// <summary>
    /// Tries to creates the given database container with the provided setup data on the host service.
    /// </summary>
    Task<CreateContainerResult> CreateContainer(string imageIdentifier, DockerDatabaseContainerData data);

    /// <summary>
    /// Tries to start the container with the given id. Returns a result.
    /// </summary>
    Task<DockerResult> StartContainer(string containerID, CancellationToken token = default);

    /// <summary>
    /// Tries to stop the container with the given id. Returns a result.
    /// </summary>
    Task<DockerResult> StopContainer(string containerID, CancellationToken token = default);
        
    /// <summary>
    /// Tries to remove the container with the given id. Returns a result.
    /// </summary>
    Task<DockerResult> RemoveContainer(string containerID, CancellationToken token = default);


    /// <summary>
    /// Attaches the docker container build-in logging to this process output.
    /// </summary>
    Task<DockerAttachResult> AttachOutput(string containerID, CancellationToken token = default);

    /// <summary>
    /// Runs the given command on the container BASH environment and returns the output.
    /// </summary>
    Task<OneOf<Success<string>,
            Error<ErrorData>,
            DaemonOffline>> 
        RunContainerCommand(string containerID, string command, CancellationToken token = default);
}
