namespace Torvolio.PrilaZo.Collections
{
    using System;
    
    /// <summary>
    /// A list of CheckableType items.
    /// </summary>
    [Serializable]
    public class CheckableTypeList : BaseList<CheckableType>
    {
        #region Constructors

        /// <summary>
        /// Constructor
        /// </summary>
        public CheckableTypeList() : base()
        {
        }

        /// <summary>
        /// Introduced capacity parameter.
        /// </summary>
        /// <param name="capacity"></param>
        public CheckableTypeList(int capacity) : base(capacity)
        {
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source"></param>
        public CheckableTypeList(CheckableTypeList source) : base(source)
        {
        }

        /// <summary>
        /// Serialization constructor
        /// </summary>
        /// <param name="info">serialization info</param>
        /// <param name="context">streaming context</param>
        protected CheckableTypeList(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
        }

        #endregion


        #region Cloning

        /// <summary>
        /// Only copies references. No fields are duplicated.
        /// </summary>
        /// <returns>Returns a shallow copy of the BaseList.</returns>
        public override object Clone()
        {
            // Uses the copy constructor, so the clone shares its items with this list and keeps
            // the same data version.
            return new CheckableTypeList(this);
        }

        /// <summary>
        /// Deep copy.
        /// </summary>
        /// <returns>Returns a deep copy of the BaseList.</returns>
        public override object Copy()
        {
            // Capacity is preset to the current count. DeepCopyFieldsTo then adds a clone of every
            // item and throws on the first item that isn't ICloneable.
            CheckableTypeList deepCopy = new CheckableTypeList(this.Count);
            DeepCopyFieldsTo(deepCopy);
            return deepCopy;
        }

        #endregion


        /// <summary>
        /// Sets the checked state of the contained CheckableType.
        /// </summary>
        /// <param name="type">The Type whose CheckableType checked state will be set.</param>
        /// <param name="checkedState">The checked state to set the CheckableType's checked state to. </param>
        public void SetCheckedState(Type type, bool checkedState)
        {
            // Only the first entry with a matching Type is changed. Later entries with the same
            // Type keep their state, and nothing happens when no entry matches.
            foreach (CheckableType value in this)
            {
                if (value.Type.Equals(type))
                {
                    value.Checked = checkedState;
                    return;
                }
            }
        }

        /// <summary>
        /// Specifies whether this CheckableTypeList contains a CheckableType whose Type is the same as that of the passed Type.
        /// </summary>
        /// <param name="type">The Type to test</param>
        /// <returns>True if this CheckableTypeList contains a CheckableType whose Type is the same as that of the passed Type, otherwise false.</returns>
        public bool ContainsType(Type type)
        {
            // Linear scan by Type equality that stops at the first match. An empty list always
            // returns false.
            foreach (CheckableType value in this)
            {
                if (value.Type.Equals(type))
                {
                    return true;
                }
            }
            return false;
        }
    }
}
