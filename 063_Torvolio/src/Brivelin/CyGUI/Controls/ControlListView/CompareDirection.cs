namespace Brivelin.CyGUI.Controls.ControlListView
{
    /// <summary>
    /// Direction of comparison used with QuickSelect.
    /// </summary>
    internal enum CompareDirection
    {
        /// <summary>
        /// Which side of the pivot the selection keeps.
        /// </summary>
        GreaterThan,
        LessThan,
    }
}
