using System.Security.Permissions;
using Torvolio.PrilaZo;
using System;
using System.Runtime.Serialization;

namespace Torvolio.CyCore.Quantities
{
	/// <summary>
	/// Object informing about a result entity.
	/// </summary>
	[Serializable]
	public class AreaResultEntityInfo : ICloneable, ISerializable
	{
		#region ---- Constructor ------------------------------------------------

		/// <summary>
		/// Constructor, initializing new instance with given data.
		/// </summary>
		/// <param name="formula">formula</param>
		public AreaResultEntityInfo(string formula)
		{
			// The formula may be null; no check is made here.
			this.formula = formula;
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="srcInfo">source object</param>
		/// <exception cref="BaseArgumentNullException">thrown, if given argument is null</exception>
		public AreaResultEntityInfo (AreaResultEntityInfo srcInfo)
		{
			// The copy constructor used by Clone, so a clone carries the same formula string.
			if (srcInfo == null)
			{
				throw new BaseArgumentNullException("srcInfo");
			}
			formula = srcInfo.formula;
		}
		#endregion ---- Constructor ------------------------------------------------

		#region ---- Implementation of ISerializable ------------------------------------------------

		/// <summary>
		/// Constructor, initializing new instance with stored data.
		/// </summary>
		/// <param name="info">serialization info</param>
		/// <param name="context">streaming context</param>
		protected AreaResultEntityInfo(SerializationInfo info, StreamingContext context)
		{
			// Uses the "formula" key written by GetObjectData; renaming either key breaks stored
			// data.
			formula = info.GetString("formula");
		}
		#endregion ---- Implementation of ISerializable ------------------------------------------------

		#region ---- Implementation of ICloneable ------------------------------------------------

		/// <summary>
		/// See <see cref="ICloneable.Clone"/>.
		/// </summary>
		/// <returns>instance clone</returns>
		public virtual object Clone()
		{
			// Builds the clone through the copy constructor, so subclasses that add fields must
			// override this method.
			return new AreaResultEntityInfo(this);
		}

		#endregion ---- Implementation of ICloneable ------------------------------------------------

		#region ---- Implementation of ISerializable ------------------------------------------------

		/// <summary>
		/// See <see cref="ISerializable.GetObjectData"/>.
		/// </summary>
		/// <param name="info">serialization info</param>
		/// <param name="context">streaming context</param>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Must keep the same key that the deserialization constructor reads.
			info.AddValue("formula", formula);
		}
		#endregion ---- Implementation of ISerializable ------------------------------------------------

		#region ---- Public properties ------------------------------------------------

		/// <summary>
		/// Formula for entity.
		/// </summary>
		public string Formula
		{
			// Read-only; the formula changes only through CopyValuesFrom.
			get { return this.formula; }
		}
		#endregion ---- Public properties ------------------------------------------------

		#region ---- Public methods ------------------------------------------------

		/// <summary>
		/// Copies the properties' values of the current instance to the given destination object.
		/// </summary>
		/// <param name="destination">Destination object to copy properties' values to.</param>
		/// <exception cref="BaseArgumentNullException">thrown, if given argument is null</exception>
		public virtual void CopyValuesTo(AreaResultEntityInfo destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			// Copying onto itself is a no-op.
			if (destination == this)
			{
				return;
			}
			// Delegates to the destination so that an override of CopyValuesFrom in a subclass is
			// honoured.
			destination.CopyValuesFrom(this);
		}

		/// <summary>
		/// Copies the properties' values of the specified source object to the current instance.
		/// </summary>
		/// <param name="source">Source object to copy properties' values from</param>
		/// <exception cref="BaseArgumentNullException">thrown, if given argument is null</exception>
		public virtual void CopyValuesFrom(AreaResultEntityInfo source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			// Copying from itself is a no-op.
			if (source == this)
			{
				return;
			}

			this.formula = source.formula;
		}

		#endregion ---- Public methods ------------------------------------------------

		#region ---- Member variables ------------------------------------------------

		/// <summary>
		/// Formula for entity.
		/// </summary>
		private string formula;

		#endregion ---- Member variables ------------------------------------------------
	}
}
