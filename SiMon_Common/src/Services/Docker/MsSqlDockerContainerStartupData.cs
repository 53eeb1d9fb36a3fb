/*
 * Row mapped to an SQLite table through the sqlite-net attributes, storing a container's ID,
 * names, passwords, user name and port under an auto-incremented primary key; ContainerID is
 * indexed for lookups.
 */
using SQLite;
using System;

namespace SiMon_Common.Services.Docker
{
    public class MsSqlDockerContainerStartupData
    {
        [AutoIncrement]
        [PrimaryKey]
        public int ID { get; set; }

        [Indexed]
        public string ContainerID { get; set; } = string.Empty;
        public string ContainerName { get; set; } = string.Empty;
        public string ContainerHostName { get; set; } = string.Empty;
        public string SAPassword { get; set; } = string.Empty;

        public string Username { get; set; } = string.Empty;
        public string Password { get; set; } = string.Empty;
        public int ContainerPort { get; set; }
        
        /// <summary>
        /// Holds DateTime's default value, MinValue, until it is set.
        /// </summary>
        public DateTime LastUpdate { get; set; } = new DateTime();
    }
}
