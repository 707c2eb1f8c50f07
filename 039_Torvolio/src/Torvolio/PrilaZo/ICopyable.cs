namespace Torvolio.PrilaZo
{
    /// <summary>
    /// An object whose field values can be copied to and from another object of its type.
    /// </summary>
    /// <typeparam name="T">The type that takes or gives the values.</typeparam>
    public interface ICopyable<T>
    {
        /// <summary>Copies the values of this object's fields to the fields of <paramref name="destination"/>.</summary>
        void CopyValuesTo(T destination);

        /// <summary>Copies the values of the fields of <paramref name="source"/> to this object's fields.</summary>
        void CopyValuesFrom(T source);
    }
}
