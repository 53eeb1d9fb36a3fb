namespace SiMon_Unsafe
{
    public static class ByteArrayComparison
    {
        /// <summary>
        /// Compares two arrays by content, eight bytes at a time through pointers, the rest byte by byte.
        /// </summary>
        public static unsafe bool UnsafeLongByteComparison(byte[] a1, byte[] a2)
        {
            if (a1 == a2) return true;
            if (a1 == null || a2 == null || a1.Length != a2.Length) return false;
            fixed (byte* p1 = a1, p2 = a2)
            {
                int i = 0;
                for (; i + 8 <= a1.Length; i += 8)
                    if (*(long*)(p1 + i) != *(long*)(p2 + i)) return false;
                for (; i < a1.Length; i++)
                    if (p1[i] != p2[i]) return false;
            }
            return true;
        }
    }
}
