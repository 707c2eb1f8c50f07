using System;
using System.Runtime.Serialization;

namespace Torvolio.CyGUI.Controls
{
  //================================================
  #region UniqueObject

	/// <summary>
	/// A class that encapsulates a unique identifier.
	/// </summary>
	[Serializable]
	public abstract class UniqueObject<T> : IUniqueObject<T>, ICloneable, ISerializable
	{
		#region Constructors (3)

		/// <summary>
		/// Initializes a new instance of the UniqueObject class with a specified identifier.
		/// </summary>
		/// <param name="identifier">
		/// The identifier of the UniqueObject.
		/// </param>
		protected UniqueObject(T identifier)
		{
			_identifier = identifier;
		}

		/// <summary>
		/// Initializes a new <see cref="UniqueObject"/> instance identically to a specified, existing 
		/// <paramref name="uniqueObject"/>.
		/// </summary>
		/// <param name="uniqueObject">
		/// The <see cref="UniqueObject"/> object to copy.
		/// </param>
		protected UniqueObject(UniqueObject<T> uniqueObject)
		{
			_identifier = uniqueObject._identifier;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="UniqueObject"/> class using the specified serialization information and 
		/// streaming context.
		/// </summary>
		/// <param name="info">
		/// The serialization object containing the data needed to instantiate a new <see cref="UniqueObject"/>.
		/// </param>
		/// <param name="context">
		/// A structure containing the stream context reference.
		/// </param>
		protected UniqueObject(SerializationInfo info, StreamingContext context)
		{
      // The identifier goes through SerializationInfo under the key "identifier", the same key
      // GetObjectData writes; the two must stay in step.
      _identifier = (T) info.GetValue("identifier", typeof(T));
		}

		#endregion Constructors (3)

		#region Methods (3)

    /// <summary>
    /// Gets or sets the identifier.
    /// </summary>
		public virtual T Identifier
		{
			get { return _identifier; }
			set { _identifier = value; }
		}

    /// <summary>
    /// Clone function.
    /// </summary>
    /// <returns></returns>
    public abstract object Clone();

    /// <summary>
    /// GetObjectData function.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // Derived classes that override this must call the base so the identifier is written under
      // the key the serialization constructor reads.
      info.AddValue("identifier", _identifier);
    }

		#endregion Methods (3)

    #region Fields (1)

      /// <summary>
      /// The UniqueObject identifier.
      /// </summary>
      [NonSerialized]
			private T _identifier;

    #endregion Fields (1)
	}

	#endregion UniqueObject
}
