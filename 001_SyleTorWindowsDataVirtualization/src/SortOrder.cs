namespace SyleTor.Windows.DataVirtualization
{
    /// <summary>
    /// Sort orders.
    /// </summary>
    public enum SortOrder
    {
        /// <summary>
        /// No sort order is applied.
        /// </summary>
        None,
        /// <summary>
        /// Ascending sort order.
        /// </summary>
        Ascending,
        /// <summary>
        /// Descending sort order.
        /// </summary>
        Descending
    };
}
