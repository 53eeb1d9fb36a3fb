/*
 * SQLite-mapped entries for recently opened projects; the base class holds the startup-settings
 * link and the last open time, and the two subclasses each add one indexed lookup key, a database
 * file path or a container ID.
 */
using System.ComponentModel.DataAnnotations.Schema;
using SiMon_Classes;
using SQLite;

namespace SiMon_Common.Models;

public class RecentDevOpsProject
{
    [AutoIncrement, PrimaryKey]
    public int ID { get; set; }

    [ForeignKey(nameof(ID))]
    public int StartupSettingsID { get; set; }

    /// <summary>
    /// SQLite does not store this; only StartupSettingsID goes to the table, so the settings object
    /// starts as a fresh default instance.
    /// </summary>
    [Ignore]
    public HostStartupSettings StartupSettings { get; set; } = new HostStartupSettings();

    public DateTime LastTimeOpened { get; set; }
}

public class RecentIniDevOpsProject : RecentDevOpsProject
{
    [Indexed]
    public string DBFilePath { get; set; } = string.Empty;
}

public class RecentDockerDevOpsProject : RecentDevOpsProject
{
    [Indexed]
    public string ContainerID { get; set; } = string.Empty;

    /// <summary>
    /// A runtime-only flag that SQLite never writes.
    /// </summary>
    [Ignore]
    public bool ContainerIsRunning { get; set; }
}
