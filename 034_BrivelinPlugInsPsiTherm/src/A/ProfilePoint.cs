namespace A {
    /// <summary>
    /// Profile point: a cell of a U-value section, by column and row.
    /// </summary>
    internal class ProfilePoint {
        /// <summary>
        /// Holds the column.
        /// </summary>
        public int Column;

        /// <summary>
        /// Holds the row.
        /// </summary>
        public int Row;

        /// <summary>
        /// Constructor.
        /// </summary>
        public ProfilePoint(int column, int row) {
            Column = column;
            Row = row;
        }
    }
}
