namespace Brivelin.CyGUI.Controls
{
    /// <summary>
    /// Used by some collections that require uniqueness.
    /// </summary>
    public interface IUniqueObject<T>
    {
        /// <summary>
        /// The unique identifier for an object.
        /// </summary>
        T Identifier { get; }
    }
}
