/*
 * Holds a diagram date bound either as a fixed DateTime or as a relative anchor plus offset, with
 * IsAbsolute flagging which form is in use; the static defaults pair a Now anchor with a Days
 * offset of -2 for the start and a plain Now anchor for the end.
 */
using System;

namespace IxvaNor.Library.Models
{
    public class DiagramDateWrapper
    {

        public DiagramDateWrapper(DateTime? dateTime, RelativeDateOffset relativeDateOffset, Enums.RelativeDates? relativeDates, bool isAbsolute)
        {
            AbsoluteDateTime = dateTime;
            RelativeDateOffset = relativeDateOffset;
            RelativeDate = relativeDates;
            IsAbsolute = isAbsolute;
        }

        /// <summary>
        /// Each access builds a new instance, so a caller may change it without affecting other
        /// users.
        /// </summary>
        public static DiagramDateWrapper DefaultFrom { get { return new DiagramDateWrapper(null, new RelativeDateOffset(Enums.RelativeDateOffsets.Days, -2), Enums.RelativeDates.Now, false); } }

        /// <summary>
        /// The offset is null here, so the end bound carries only the Now anchor.
        /// </summary>
        public static DiagramDateWrapper DefaultTo { get { return new DiagramDateWrapper(null, null, Enums.RelativeDates.Now, false); } }

        public DateTime? AbsoluteDateTime { get; set; }
        public RelativeDateOffset RelativeDateOffset { get; set; }
        public Enums.RelativeDates? RelativeDate { get; set; }
        public bool IsAbsolute { get; set; }
    }
}
