namespace SiMon_Common.Services.Docker;

/// <summary>
/// The listed data of a docker container.
/// </summary>
public class ContainerInfo
{
    public string ContainerID { get; set; } = string.Empty;
    public DateTime Created { get; set; }
    public string State { get; set; } = string.Empty;
    public string Status { get; set; } = string.Empty;
    public string ImageName { get; set; } = string.Empty;
}
