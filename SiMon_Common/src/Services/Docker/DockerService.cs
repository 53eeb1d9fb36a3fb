/*
 * Wraps a Docker engine client to check whether the engine answers, list and look up containers,
 * pull images, and create, start, stop, remove, attach to and run commands in containers. Most
 * public operations first ping the engine and return DaemonOffline if that fails, then call the
 * engine and turn thrown exceptions into an ErrorData error. TryFetchContainers joins the
 * container list with the image list to build ContainerInfo records. FindContainer builds on that
 * listing, ContainerIsRunning builds on FindContainer, and StartContainer uses ContainerIsRunning
 * to skip containers that are already running. Results are OneOf unions, so callers pick among
 * success, error and DaemonOffline.
 */
using Docker.DotNet;
using Docker.DotNet.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

using OneOf;
using OneOf.Types;
using SiMon_Common.ReturnValues;
using SiMon_Common.Extensions;

using SiMon_Common.Interfaces.Services;

namespace SiMon_Common.Services.Docker
{
    public class DockerService : IDockerService
    {
        /// <summary>
        /// Created in the constructor and used by every call below, so all operations talk to the
        /// same engine endpoint.
        /// </summary>
        private readonly DockerClient _Client;

        public DockerService(Uri? endpoint = null)
        {
            // Uses the given engine endpoint, or the default one for the platform when none is given;
            // the client lives as long as this service.
            this._Client = new DockerClientConfiguration(endpoint).CreateClient();
        }

        public void InitialiseLocalService()
        {

        }

        /// <summary>
        /// Any exception from the ping, whether the engine is down or the endpoint cannot be
        /// reached, becomes false instead of propagating. Most public operations call this first,
        /// so each costs an extra round trip to the engine.
        /// </summary>
        public async Task<bool> CheckDockerDaemonRunning()
        {
            try
            {
                await this._Client.System.PingAsync();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }


        public async Task<FindContainerResult> FindContainer(string id)
        {
            bool daemonIsRunning = await this.CheckDockerDaemonRunning();
            if (!daemonIsRunning)
                return new DaemonOffline();

            // The listing is not wrapped in a try, so an engine failure after a successful ping
            // comes out of this method, and out of ListContainers, as an exception.
            List<ContainerInfo> containers = await TryFetchContainers();

            // Matching uses ==, so only the full container ID finds a container; a short ID prefix
            // or a container name gets the not-found error.
            ContainerInfo? foundContainer = containers.Find(x => x.ContainerID == id);
            if (foundContainer is null)
                return new ErrorData($"Did not find container with id {id}", null).AsError();
            
            return foundContainer;
        }

        public async Task<ListContainerResult> ListContainers()
        {
            bool daemonIsRunning = await this.CheckDockerDaemonRunning();
            if (!daemonIsRunning)
                return new DaemonOffline();

            return await TryFetchContainers();
        }

        private async Task<List<ContainerInfo>> TryFetchContainers()
        {
            // All images are fetched once, so each container's image is looked up in memory rather
            // than with one request per container. At most 100 containers are listed, stopped ones
            // included, so FindContainer cannot see containers beyond those.
            IList<ImagesListResponse> images = await this._Client.Images.ListImagesAsync(new ImagesListParameters() { All = true, Digests = true });
            IList<ContainerListResponse> containerListResponses = await this._Client.Containers.ListContainersAsync(new ContainersListParameters() { All = true, Limit = 100 });

            List<ContainerInfo> results = [];
            foreach (ContainerListResponse containerListResponse in containerListResponses)
            {
                ContainerInfo containerInfo = new ContainerInfo
                {
                    ContainerID = containerListResponse.ID,
                    Created = containerListResponse.Created,
                    State = containerListResponse.State,
                    Status = containerListResponse.Status,
                };

                string imageID = containerListResponse.ImageID;
                // A container whose image is missing from the list, or whose image has no
                // repository digests, is named "unknown?" in the else branch; a null image makes
                // the lifted comparison below false.
                ImagesListResponse? image = images.FirstOrDefault(x => x.ID == imageID);
                if (image?.RepoDigests.Count > 0)
                {
                    string repoDigest = image.RepoDigests[0];
                    // The name is the part of the first repository digest before the @, with the
                    // OCI version label appended when present; for example repo/app@sha256:...
                    // with version label 2.1 yields repo/app:2.1, and without the label just
                    // repo/app.
                    string imageName = repoDigest.Substring(0, repoDigest.IndexOf("@"));

                    if (image.Labels is not null && image.Labels.TryGetValue("org.opencontainers.image.version", out string? versionValue))
                    {
                        imageName = imageName + ':' + versionValue;
                    }

                    containerInfo.ImageName = imageName;
                }
                else
                {
                    containerInfo.ImageName = "unknown?";
                }

                results.Add(containerInfo);
            }
            return results;
        }
        
        public async Task<DockerResult> CreateImage(string imageIdentifier, string tag = "latest", IProgress<JSONMessage>? progress = null, CancellationToken token = default(CancellationToken))
        {
            bool daemonIsRunning = await this.CheckDockerDaemonRunning();
            if (!daemonIsRunning)
                return new DaemonOffline();

            ImagesCreateParameters imagesCreateParameters = new ImagesCreateParameters
            {
                FromImage = imageIdentifier,
                Tag = tag
            };

            // When the caller passes no reporter, an empty one with no handlers is used, so the
            // pull call always gets a non-null progress object.
            progress ??= new Progress<JSONMessage>();

            try
            {
                // Returns once the pull has finished streaming progress; engine failures and
                // cancellation through the token both land in the catch as an ErrorData error.
                await this._Client.Images.CreateImageAsync(
                    imagesCreateParameters,
                    authConfig: null,
                    progress: progress,
                    cancellationToken: token);
                return new OneOf.Types.Success();
            }
            catch (Exception ex)
            {
                return new ErrorData("Failed to create image", ex).AsError();
            }
        }

        public async Task<CreateContainerResult> CreateContainer(string imageIdentifier, DockerDatabaseContainerData data)
        {
            bool daemonIsRunning = await this.CheckDockerDaemonRunning();
            if (!daemonIsRunning)
                return new DaemonOffline();

            string? containerName = data.ContainerName;
            string? containerHostName = data.ContainerHostName;
            bool attachOutputs = data.AttachOutputs;

            List<string> environmentVariables = data.GetEnvironmentParameters();
            List<string> volumes = data.GetVolumeParameters();

            // Each container port key maps to exactly one host binding, and the same keys are
            // declared as exposed ports; for example {80: HostPort 8080} becomes PortBindings "80"
            // -> [HostPort "8080"] and ExposedPorts "80".
            Dictionary<int, PortBindingData> ports = data.PortBindings;
            Dictionary<string, IList<PortBinding>> portBindings = CreatePortBindingCollection(ports);
            Dictionary<string, EmptyStruct> exposedPorts = CreatePortBindingsForExposedPorts(ports);

            CreateContainerParameters createParameter = new CreateContainerParameters
            {
                AttachStderr = attachOutputs,
                AttachStdout = attachOutputs,
                Image = imageIdentifier,
                Env = environmentVariables,
                ExposedPorts = exposedPorts, 
                HostConfig = new HostConfig
                {
                    Binds = volumes,
                    PortBindings = portBindings,
                }
            };
            
            // Name and hostname are set only when non-blank; otherwise they stay unset and the
            // engine chooses.
            if (!string.IsNullOrWhiteSpace(containerName))
                createParameter.Name = containerName;

            if (!string.IsNullOrWhiteSpace(containerHostName))
                createParameter.Hostname = containerHostName;

            CreateContainerResponse? response;
            try
            {
                response = await this._Client.Containers.CreateContainerAsync(createParameter);
            }
            catch (Exception ex)
            {
                return new ErrorData("Failed to create container", ex).AsError();
            }

            // A null response without an exception is reported as the same failure as a thrown
            // one, but with no exception attached.
            if (response is null)
                return new ErrorData("Failed to create container", null).AsError();

            return response.AsSuccess();
        }

        private static Dictionary<string, IList<PortBinding>> CreatePortBindingCollection(Dictionary<int, PortBindingData> ports)
        {
            return ports.ToDictionary(x => x.Key.ToString(), x => (IList<PortBinding>)new List<PortBinding>
            {
                new PortBinding
                {
                    HostIP = x.Value.HostIP,
                    HostPort = x.Value.HostPort.ToString(),
                }
            });
        }

        private static Dictionary<string, EmptyStruct> CreatePortBindingsForExposedPorts(Dictionary<int, PortBindingData> ports)
        {
            return ports.ToDictionary(
                keySelector: x => x.Key.ToString(),
                elementSelector: _ => new EmptyStruct());
        }




        public async Task<DockerAttachResult> AttachOutput(string containerID, CancellationToken token = default(CancellationToken))
        {
            bool daemonIsRunning = await this.CheckDockerDaemonRunning();
            if (!daemonIsRunning)
                return new DaemonOffline();

            ContainerAttachParameters containerAttachParameter = new ContainerAttachParameters()
            {
                Stdout = true,
                Stderr = true,
                Stream = true,
            };

            try
            {
                // The stream is not disposed here, so the caller owns it and must dispose it after
                // reading output.
                MultiplexedStream stream = await _Client.Containers.AttachContainerAsync(containerID, false, containerAttachParameter, token);
                return stream.AsSuccess();
            }
            catch (Exception ex)
            {
                return new ErrorData("Could not attach outputs", ex).AsError();
            }
        }

        public async Task<OneOf<Success<string>, Error<ErrorData>, DaemonOffline>> RunContainerCommand(
            string containerID, 
            string command,
            CancellationToken token = default)
        {
            bool daemonIsRunning = await this.CheckDockerDaemonRunning();
            if (!daemonIsRunning)
                return new DaemonOffline();

            // The command runs through /bin/bash -c, so the image must provide bash, and that
            // shell parses the whole command string.
            ContainerExecCreateParameters execParams = new ContainerExecCreateParameters
            {
                AttachStdout = true,
                AttachStderr = true,
                Cmd = ["/bin/bash", "-c", command]
            };

            try
            {
                ContainerExecCreateResponse execution = await this._Client.Exec.ExecCreateContainerAsync(containerID, execParams, token);
                using MultiplexedStream stream = await this._Client.Exec.StartAndAttachContainerExecAsync(execution.ID, tty: false, token);

                (string stdOutput, string stdError) = await stream.ReadOutputToEndAsync(token);

                // Success depends only on whether anything reached standard error, because the
                // exec's exit code is not read; a failing command that writes nothing to stderr
                // still returns its stdout as success.
                if (!string.IsNullOrWhiteSpace(stdError))
                    return new ErrorData(stdError, null).AsError();
                
                return stdOutput.AsSuccess();
            }
            catch (Exception ex)
            {
                return new ErrorData("Could not run container command", ex).AsError();
            }
        }

        public async Task<DockerResult> StartContainer(string containerID, CancellationToken token = default)
        {
            bool daemonIsRunning = await this.CheckDockerDaemonRunning();
            if (!daemonIsRunning)
                return new DaemonOffline();

            ContainerStartParameters containerStartParameter = new ContainerStartParameters();

            bool success = false;
            try
            {
                // Checking state first means an already running container returns success without
                // a start request; this lookup repeats the ping and the full container listing.
                ContainerStatusResult containerRunningResult = await ContainerIsRunning(containerID);

                if (containerRunningResult.TryPickT1(out var error, out _))
                    return error;
                
                if (containerRunningResult.TryPickT2(out var daemonOffline, out _))
                    return daemonOffline;

                // Reached only when the status is a bool; false falls through to the start call.
                if (containerRunningResult.TryPickT0(out bool containerRunning, out _) && containerRunning)
                    return new OneOf.Types.Success();

                success = await this._Client.Containers.StartContainerAsync(containerID, containerStartParameter, token);
            }
            catch (Exception ex)
            {
                return new ErrorData("Could not start container", ex).AsError();
            }

            if (success)
                return new OneOf.Types.Success();
            
            return new ErrorData("Could not start container", null).AsError();
        }

        public async Task<ContainerStatusResult> ContainerIsRunning(string containerID)
        {
            FindContainerResult foundContainer = await this.FindContainer(containerID);

            if (foundContainer.TryPickT2(out var daemonOffline, out _))
                return daemonOffline;

            if (foundContainer.TryPickT1(out var error, out _))
                return error;
            
            if (!foundContainer.TryPickT0(out var containerInfo, out _))
                return new ErrorData("Invalid container info", null).AsError();

            // The comparison ignores case, so "running" or "Running" yields true, while states
            // such as "exited" or "created" yield false.
            return string.Equals(containerInfo.State, "running", StringComparison.CurrentCultureIgnoreCase);
        }

        public async Task<DockerResult> StopContainer(string containerID, CancellationToken token = default)
        {
            bool daemonIsRunning = await this.CheckDockerDaemonRunning();
            if (!daemonIsRunning)
                return new DaemonOffline();

            // The engine waits up to 30 seconds after asking the container to stop before it kills
            // it.
            ContainerStopParameters containerStopParameter = new ContainerStopParameters()
            {
                WaitBeforeKillSeconds = 30,
            };

            bool stopped = false;
            try
            {
                stopped = await this._Client.Containers.StopContainerAsync(containerID, containerStopParameter, token);
            }
            catch (Exception ex)
            {
                return new ErrorData("Timeout while trying to stop container", ex).AsError();
            }

            // A false result from the client gets the same timeout message as a thrown exception,
            // but with no exception attached.
            if (stopped)
                return new OneOf.Types.Success();
            
            return new ErrorData("Timeout while trying to stop container", null).AsError();
        }

        public async Task<DockerResult> RemoveContainer(string containerID, CancellationToken token = default)
        {
            bool daemonIsRunning = await this.CheckDockerDaemonRunning();
            if (!daemonIsRunning)
                return new DaemonOffline();

            // Anonymous volumes attached to the container are kept. Because removal is not forced,
            // the engine refuses to remove a running container, and that refusal comes back as an
            // error.
            ContainerRemoveParameters containerRemoveParameter = new ContainerRemoveParameters()
            {
                RemoveVolumes = false,
            };

            try
            {
                await this._Client.Containers.RemoveContainerAsync(containerID, containerRemoveParameter, token);
                return new OneOf.Types.Success();
            }
            catch (Exception ex)
            {
                return new ErrorData("Could not remove container", ex).AsError();
            }
        }
    }
}
