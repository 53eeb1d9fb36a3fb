/*
 * Empty marker records that carry no data and differ only by type.
 */
namespace SiMon_Common.Messages;
public record AppPreShutdownMessage;
public record AppShutdownMessage;
