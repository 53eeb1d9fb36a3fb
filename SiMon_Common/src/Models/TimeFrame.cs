/*
 * An immutable value-type time range; From and To are not checked for order.
 */
namespace SiMon_Common.Models;
public readonly record struct TimeFrame(DateTime From, DateTime To);
