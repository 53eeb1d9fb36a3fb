/*
 * A record message that hands a cache instance to whoever receives it.
 */
using SiMon_Classes;
using SiMon_Common.Interfaces;

namespace SiMon_Common.Messages;

public record ApplicationCacheHasBeenInitialisedMessage(clsCacheBase Cache) : IMessage;
