using System;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CyCore;
using Torvolio.CyCore.Grids;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Wall.FacadeGrid
{
	/// <summary>
	/// Holds all row parameters of a <see cref="FacadeWallRowElement"/>.
	/// Rows arranged in a <see cref="FacadeWallGridProperties"/> (Copy-on-Write-Pattern). 
	/// </summary>
	[Serializable]
	public class FacadeWallRowElementProperties : BaseGridRowElementProperties
	{
		/// <summary>
		/// Texture transform of the row profile. The copy constructor always sets a fresh instance,
		/// while the default and typed constructors leave it null.
		/// </summary>
		Transform3D texTransformProfile;

		#region Constructors

		/// <summary>
		/// Copy Constructor
		/// </summary>
		/// <param name="source">The source.</param>
		public FacadeWallRowElementProperties(FacadeWallRowElementProperties source)
			: base(source)
		{
			// The source's transform is deep-copied here rather than shared, so the copy never
			// aliases the source's transform object.
			this.texTransformProfile = source.texTransformProfile != null ? new Transform3D(source.texTransformProfile) : new Transform3D();

			// Called on the source with this as target, so the row-specific copy step runs after
			// the base copy constructor has copied the inherited values.
			source.CopyValuesForEntryRow(this);
		}


		/// <summary>
		/// Initializes a new instance of the <see cref="FacadeWallRowElementProperties"/> class.
		/// </summary>
		public FacadeWallRowElementProperties() : base(typeof(FacadeWallRowElement), 0) { }

		#endregion // Constructors

		#region Serialization

		/// <summary>
		/// Special deserialization constructor (<em>ISerializable</em> interface; BinaryFormatter)
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo" />, which holds all <em>name-value</em> pairs of instance values to serialize.</param>
		/// <param name="context">The <see cref="StreamingContext" />, which provides the related streaming context.</param>
		protected FacadeWallRowElementProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
		{
			// Data streams without a "texTransformProfile" entry make GetValue throw; the empty
			// catch swallows that so loading still succeeds and the field stays null.
			try
			{
				this.texTransformProfile = (Transform3D)info.GetValue("texTransformProfile", typeof(Transform3D));
			}
			catch{ }
		}


		/// <summary>
		/// Initializes a new instance of the <see cref="FacadeWallRowElementProperties" /> class.
		/// </summary>
		/// <param name="type">The type.</param>
		/// <param name="subType">Sub type.</param>
		public FacadeWallRowElementProperties(Type type, int subType) : base(type, subType)
		{
		}

		#endregion // Serialization

		#region Methods

		#region CyDialogData methods

		/// <summary>
		/// Copies values of this object to the object, indicated with parameter destination.
		/// Copy values of this object to the destination object. 
		/// The parameter destination can be of the same type as this one or of some greater derivation (not a less derived type).  
		/// </summary>
		/// <param name="destination">The destination object.</param>
		/// <exception cref="BaseArgumentNullException">The parameter destination must not be null.</exception>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			// Copying onto itself is a no-op, which also avoids the base copy running with source
			// and destination being the same object.
			if (destination == this)
			{
				return;
			}

			// Inherited values are copied first, then the row-specific values below.
			base.CopyValuesTo(destination);
			
			// A direct cast throws InvalidCastException for a wrong type instead of yielding null,
			// so the null check below is only reached when the cast succeeds.
			FacadeWallRowElementProperties dest = (FacadeWallRowElementProperties)destination;
			if (dest == null)
			{
				throw new BaseArgumentException("Parameter has not type 'BaseGridRowElementProperties'.", "destination");
			}

			// Shares the row-specific copy step with the copy constructor, so both paths copy the
			// same set of fields.
			CopyValuesForEntryRow(dest);
		}

		/// <summary>
		/// Copies the values for entry row.
		/// </summary>
		/// <param name="dest">The destination.</param>
		private void CopyValuesForEntryRow(FacadeWallRowElementProperties dest)
		{
		}
		#endregion // CyDialogData methods

		#region ICloneable methods

		/// <summary>
		/// Creates a completely new <see cref="FacadeWallRowElementProperties"/> object as a copy of the current instance (Deep copy).
		/// </summary>
		/// <returns>
		/// A new <see cref="FacadeWallRowElementProperties"/> object that is a copy of the current instance.
		/// </returns>
		public override object Clone()
		{
			// Clone goes through the copy constructor, so any field copied there is also copied
			// here.
			return new FacadeWallRowElementProperties(this);
		}
		#endregion ICloneable methods
		#region ISerializable methods

		/// <summary>
		/// Computes a <see cref="SerializationInfo"/> containing all <em>name-value</em> pairs of instance values to serialize. Implements <see cref="ISerializable"/>.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo"/> to populate with data.</param>
		/// <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext" />) for this serialization.</param>
		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData(info, context);
			// Written under the same key the deserialization constructor reads; renaming either
			// side leaves the loaded field null without an error.
			info.AddValue("texTransformProfile", this.texTransformProfile);
		}
		#endregion ISerializable methods
		#endregion // Methods
	}

}
