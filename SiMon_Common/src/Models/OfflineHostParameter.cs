/*
 * A positional record that groups a host instance, its startup settings and its database settings.
 */
using SiMon_Classes;
using SiMon_Host.Instance;

namespace SiMon_Common.Models;

public record OfflineHostParameter(IHostInstance HostInstance, HostStartupSettings StartupSettings, clsIniOutput DatabaseSettings);
