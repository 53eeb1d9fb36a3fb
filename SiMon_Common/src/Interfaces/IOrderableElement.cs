namespace SiMon_Common.Interfaces
{
    /// <summary>
    /// Implemented by items whose position in a list can be read and changed through an explicit
    /// order value.
    /// </summary>
    public interface IOrderableElement
    {
        /// <summary>
        /// The value to be shows inside a list, where the order value is shown.
        /// </summary>
        string DisplayValue { get; }

        /// <summary>
        /// Returns the number, that the class has as it's order value.
        /// </summary>
        /// <returns></returns>
        int GetOrderValue();

        /// <summary>
        /// Updates the order value to the given value.
        /// </summary>
        /// <param name="value"></param>
        void SetOrderValue(int value);

    }
}
