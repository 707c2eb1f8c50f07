namespace Torvolio.PrilaZo
{
    /// <summary>
    /// An object whose assignable properties (<see cref="Attributes.AssignablePropertyAttribute"/>)
    /// can be taken over from another object; it is told once the values were assigned.
    /// </summary>
    public interface IAssignableObject
    {
        /// <summary>Called after the properties were assigned to this object.</summary>
        void OnAssignedProperties(params object[] parameters);
    }
}
