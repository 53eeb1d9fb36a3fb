/*
 * Holds the per-property options: two flags fixed by the constructor, both false unless passed,
 * and a settable Ignore flag.
 */
using System;

namespace SiMon_Classes.CSharp
{
    /// <summary>
    /// Marks a property that ShallowCompareHelper.AreShallowEqual compares, unless Ignore is set.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class ShallowEqualPropertyAttribute : Attribute
    {
        public ShallowEqualPropertyAttribute(bool enableTextDiff = false, bool normaliseWhitespace = false)
        {
            EnableTextDiff = enableTextDiff;
            NormaliseWhitespace = normaliseWhitespace;
        }

        public bool EnableTextDiff { get; }
        public bool NormaliseWhitespace { get; }
        /// <summary>
        /// Has a setter so an attribute usage can give it as a named argument, e.g.
        /// [ShallowEqualProperty(Ignore = true)].
        /// </summary>
        public bool Ignore { get; set; }
    }
}
