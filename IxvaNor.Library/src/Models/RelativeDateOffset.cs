/*
 * Pairs a RelativeDateOffsets kind with an integer amount; both can be changed after construction.
 */
using IxvaNor.Library.Models.Enums;

namespace IxvaNor.Library.Models
{
    public class RelativeDateOffset(RelativeDateOffsets offsetType, int value)
    {
        public RelativeDateOffsets OffsetType { get; set; } = offsetType;
        public int Value { get; set; } = value;
    }
}
