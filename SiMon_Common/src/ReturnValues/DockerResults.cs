/*
 * Result unions for the Docker operations: each holds exactly one of its case values, and every
 * type but CreateScriptDirectoryResult has a DaemonOffline case next to the success case and
 * Error<ErrorData>. The implicit operators let a method return a case value directly, e.g. return
 * error.AsError(); turns an ErrorData into Error<ErrorData>, which then converts to the declared
 * result type. Callers branch with OneOfBase's Match, Switch or TryPickT0.
 */
using Docker.DotNet;
using Docker.DotNet.Models;
using OneOf;
using OneOf.Types;
using SiMon_Common.Services.Docker;

namespace SiMon_Common.ReturnValues;

// The unions are written out by hand (constructor and implicit operators), because the OneOf
// source generator is not available.

public class DockerResult : OneOfBase<Success, Error<ErrorData>, DaemonOffline>
{
    /// <summary>
    /// Success is the value-less OneOf.Types.Success; the constructor takes a ready OneOf, while
    /// the operators build one from a single case value.
    /// </summary>
    public DockerResult(OneOf<Success, Error<ErrorData>, DaemonOffline> input) : base(input) { }
    /// <summary>
    /// OneOfBase records the case by its position: Success is T0, Error T1 and DaemonOffline T2, so
    /// IsT0 tells a caller the Success case was returned.
    /// </summary>
    public static implicit operator DockerResult(Success value) => new(value);
    public static implicit operator DockerResult(Error<ErrorData> value) => new(value);
    public static implicit operator DockerResult(DaemonOffline value) => new(value);
}

public class FindContainerResult : OneOfBase<ContainerInfo, Error<ErrorData>, DaemonOffline>
{
    /// <summary>
    /// The found ContainerInfo is itself the T0 case, without a Success wrapper, so it converts
    /// directly.
    /// </summary>
    public FindContainerResult(OneOf<ContainerInfo, Error<ErrorData>, DaemonOffline> input) : base(input) { }
    public static implicit operator FindContainerResult(ContainerInfo value) => new(value);
    public static implicit operator FindContainerResult(Error<ErrorData> value) => new(value);
    public static implicit operator FindContainerResult(DaemonOffline value) => new(value);
}

public class ListContainerResult : OneOfBase<List<ContainerInfo>, Error<ErrorData>, DaemonOffline>
{
    /// <summary>
    /// An empty list is still the T0 success case and is distinct from an error.
    /// </summary>
    public ListContainerResult(OneOf<List<ContainerInfo>, Error<ErrorData>, DaemonOffline> input) : base(input) { }
    public static implicit operator ListContainerResult(List<ContainerInfo> value) => new(value);
    public static implicit operator ListContainerResult(Error<ErrorData> value) => new(value);
    public static implicit operator ListContainerResult(DaemonOffline value) => new(value);
}

public class ContainerStatusResult : OneOfBase<bool, Error<ErrorData>, DaemonOffline>
{
    /// <summary>
    /// The bool is the success case, so false is a valid answer rather than a failure; failures
    /// arrive as T1 or T2.
    /// </summary>
    public ContainerStatusResult(OneOf<bool, Error<ErrorData>, DaemonOffline> input) : base(input) { }
    public static implicit operator ContainerStatusResult(bool value) => new(value);
    public static implicit operator ContainerStatusResult(Error<ErrorData> value) => new(value);
    public static implicit operator ContainerStatusResult(DaemonOffline value) => new(value);
}

public class CreateContainerResult : OneOfBase<Success<CreateContainerResponse>, Error<ErrorData>, DaemonOffline>
{
    /// <summary>
    /// The Docker.DotNet create response is wrapped in Success&lt;T&gt;; response.AsSuccess() from
    /// ReturnValueExtensions produces it.
    /// </summary>
    public CreateContainerResult(OneOf<Success<CreateContainerResponse>, Error<ErrorData>, DaemonOffline> input) : base(input) { }
    public static implicit operator CreateContainerResult(Success<CreateContainerResponse> value) => new(value);
    public static implicit operator CreateContainerResult(Error<ErrorData> value) => new(value);
    public static implicit operator CreateContainerResult(DaemonOffline value) => new(value);
}

public class DockerAttachResult : OneOfBase<Success<MultiplexedStream>, Error<ErrorData>, DaemonOffline>
{
    /// <summary>
    /// The attached MultiplexedStream reaches the caller as the Value of the Success&lt;T&gt; case.
    /// </summary>
    public DockerAttachResult(OneOf<Success<MultiplexedStream>, Error<ErrorData>, DaemonOffline> input) : base(input) { }
    public static implicit operator DockerAttachResult(Success<MultiplexedStream> value) => new(value);
    public static implicit operator DockerAttachResult(Error<ErrorData> value) => new(value);
    public static implicit operator DockerAttachResult(DaemonOffline value) => new(value);
}

/// <summary>
/// The started (running) container, an error or an offline daemon.
/// </summary>
public class StartContainerResult : OneOfBase<ContainerInfo, Error<ErrorData>, DaemonOffline>
{
    /// <summary>
    /// Has the same three case types as FindContainerResult but is a separate class with no
    /// conversion between the two, so one cannot be returned as the other.
    /// </summary>
    public StartContainerResult(OneOf<ContainerInfo, Error<ErrorData>, DaemonOffline> input) : base(input) { }
    public static implicit operator StartContainerResult(ContainerInfo value) => new(value);
    public static implicit operator StartContainerResult(Error<ErrorData> value) => new(value);
    public static implicit operator StartContainerResult(DaemonOffline value) => new(value);
}

/// <summary>
/// The connection data stored for a database container, an error or an offline daemon.
/// </summary>
public class DatabaseSettingsResult : OneOfBase<MsSqlDockerContainerStartupData, Error<ErrorData>, DaemonOffline>
{
    /// <summary>
    /// The MsSqlDockerContainerStartupData is the T0 case itself.
    /// </summary>
    public DatabaseSettingsResult(OneOf<MsSqlDockerContainerStartupData, Error<ErrorData>, DaemonOffline> input) : base(input) { }
    public static implicit operator DatabaseSettingsResult(MsSqlDockerContainerStartupData value) => new(value);
    public static implicit operator DatabaseSettingsResult(Error<ErrorData> value) => new(value);
    public static implicit operator DatabaseSettingsResult(DaemonOffline value) => new(value);
}

/// <summary>
/// The running database containers with their stored data, an error or an offline daemon.
/// </summary>
public class RunningContainerResult : OneOfBase<List<FoundContainerAndData>, Error<ErrorData>, DaemonOffline>
{
    /// <summary>
    /// Each FoundContainerAndData pairs a running container with its startup data; an empty list is
    /// a success.
    /// </summary>
    public RunningContainerResult(OneOf<List<FoundContainerAndData>, Error<ErrorData>, DaemonOffline> input) : base(input) { }
    public static implicit operator RunningContainerResult(List<FoundContainerAndData> value) => new(value);
    public static implicit operator RunningContainerResult(Error<ErrorData> value) => new(value);
    public static implicit operator RunningContainerResult(DaemonOffline value) => new(value);
}

/// <summary>
/// The created (or existing) script directory or an error.
/// </summary>
public class CreateScriptDirectoryResult : OneOfBase<Success<DirectoryInfo>, Error<ErrorData>>
{
    /// <summary>
    /// Only two cases, so Match and Switch here take two functions, not three.
    /// </summary>
    public CreateScriptDirectoryResult(OneOf<Success<DirectoryInfo>, Error<ErrorData>> input) : base(input) { }
    public static implicit operator CreateScriptDirectoryResult(Success<DirectoryInfo> value) => new(value);
    /// <summary>
    /// An ErrorData needs AsError() first: C# applies only one user-defined conversion, so
    /// ErrorData does not convert to this type implicitly.
    /// </summary>
    public static implicit operator CreateScriptDirectoryResult(Error<ErrorData> value) => new(value);
}

/// <summary>
/// A running container together with the startup data stored for it.
/// </summary>
public record FoundContainerAndData(ContainerInfo RunningContainer, MsSqlDockerContainerStartupData StartupData);
