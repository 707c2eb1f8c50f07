using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using System;
using System.Drawing.Design;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CySolid;

namespace FenviVan.MelvaTix.Elements.Roof
{
	/// <summary>
	/// Plate property type for roof surfaces; it adds no fields of its own, and copying and
	/// serialization pass through to RoofSurfaceProperties.
	/// </summary>
	[Serializable()]
	public class RoofSurfacePlateProperties : RoofSurfaceProperties, ICyDialogPageProvider
	{
		#region Constructor

		/// <summary>
		/// Creates a new 'RoofSurfaceProperties'.
		/// </summary>
		public RoofSurfacePlateProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		/// <summary>
		/// Copy contructor.
		/// </summary>
		/// <param name="source">Source 'RoofSurfaceProperties' object.</param>
		public RoofSurfacePlateProperties(RoofSurfacePlateProperties source) : base(source)
		{
			// CyValues is empty; all values come from the base copy constructor.
			RoofSurfacePlateProperties.CopyValues(this, source);
		}

		/// <summary>
		/// Constructor for deserialization handling.
		/// </summary>
		/// <param name="info">Serialization information.</param>
		/// <param name="context">Streaming context.</param>
		protected RoofSurfacePlateProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
		#endregion

		#region Private Functions

		/// <summary>
		/// Copies the values of the source to the destination instance.
		/// </summary>
		/// <param name="destination">Destination trace style.</param>
		/// <param name="source">Source trace style.</param>
		private static void CopyValues(RoofSurfacePlateProperties destination, RoofSurfacePlateProperties source)
		{
		}
		#endregion

		#region CyDialogData Members

		/// <summary>
		/// Copy all values to the descination.
		/// </summary>
		/// <param name="destination">Target trace style.</param>
		/// <exception cref="ArgumentNullException"><paramref name="destination"/> is a null reference.</exception>
		/// <exception cref="ArgumentException"><paramref name="destination"/> has not type 'RoofSurfaceProperties'.</exception>
		public override void	CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination"); 
			}

			// Copying onto itself returns early before any base copy is made.
			if (destination == this)
			{
				return;
			}

			RoofSurfacePlateProperties target = destination as RoofSurfacePlateProperties;

			// Only a RoofSurfacePlateProperties or a derived type is accepted as destination.
			if (target == null)
			{
				throw new BaseArgumentException("Parameter has not type 'RoofSurfacePlateProperties'.", "destination");
			}

			base.CopyValuesTo(destination);

			RoofSurfacePlateProperties.CopyValues(target, this);
		}

		/// <summary>
		/// Copy all values from the source to the current instance.
		/// </summary>
		/// <param name="source">Source trace style.</param>
		/// <exception cref="ArgumentNullException"><paramref name="source"/> is a null reference.</exception>
		/// <exception cref="ArgumentException"><paramref name="source"/> has not type 'RoofSurfaceProperties'.</exception>
		public override void	CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source"); 
			}

			// Copying from itself returns early before any base copy is made.
			if (source == this)
			{
				return;
			}

			RoofSurfacePlateProperties source2 = source as RoofSurfacePlateProperties;

			// Only a RoofSurfacePlateProperties or a derived type is accepted as source.
			if (source2 == null)
			{
				throw new BaseArgumentException("Parameter has not type 'RoofSurfacePlateProperties'.", "source");
			}

			base.CopyValuesFrom(source);

			RoofSurfacePlateProperties.CopyValues(this, source2);
		}
		#endregion

		#region Public Functions

		/// <summary>
		/// Create a new instance with the same properties values.
		/// </summary>
		/// <returns>New object.</returns>
		public override Object Clone()
		{
			// The copy constructor runs the base copy and the empty CopyValues, so the clone
			// equals the base values.
			return new RoofSurfacePlateProperties(this);
		}

		/// <summary>
		/// Returns the serialization information for the given instance.
		/// </summary>
		/// <param name="info">Target data.</param>
		/// <param name="context">Streaming context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// No extra fields; the deserialization constructor reads nothing extra either, so the
			// two stay in step.
			base.GetObjectData(info, context);
		}
		#endregion
	}

	/// <summary>
	/// Living-surface plate properties; no extra fields, and the type is what tells them apart from
	/// other plate properties.
	/// </summary>
	[Serializable()]
	public class RoofLivingSurfaceProperties : RoofSurfacePlateProperties, ICyDialogPageProvider
	{
		#region Constructor

		/// <summary>
		/// Creates a new 'RoofSurfaceLivingProperties'.
		/// </summary>
		public RoofLivingSurfaceProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		/// <summary>
		/// Copy contructor.
		/// </summary>
		/// <param name="source">Source 'RoofSurfaceLivingProperties' object.</param>
		public RoofLivingSurfaceProperties(RoofLivingSurfaceProperties source) : base(source)
		{
			// CopyValues is empty; the base copy constructor already copies every value.
			RoofLivingSurfaceProperties.CopyValues(this, source);
		}

		/// <summary>
		/// Constructor for deserialization handling.
		/// </summary>
		/// <param name="info">Serialization information.</param>
		/// <param name="context">Streaming context.</param>
		protected RoofLivingSurfaceProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
		#endregion

		#region Private Functions

		/// <summary>
		/// Copies the values of the source to the destination instance.
		/// </summary>
		/// <param name="destination">Destination trace style.</param>
		/// <param name="source">Source trace style.</param>
		private static void CopyValues(RoofLivingSurfaceProperties destination, RoofLivingSurfaceProperties source)
		{
		}
		#endregion

		#region CyDialogData Members

		/// <summary>
		/// Copy all values to the descination.
		/// </summary>
		/// <param name="destination">Target trace style.</param>
		/// <exception cref="ArgumentNullException"><paramref name="destination"/> is a null reference.</exception>
		/// <exception cref="ArgumentException"><paramref name="destination"/> has not type 'RoofSurfaceLivingProperties'.</exception>
		public override void	CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination"); 
			}

			if (destination == this)
			{
				return;
			}

			// A plain RoofSurfacePlateProperties is rejected here; the destination must be the
			// living type.
			RoofLivingSurfaceProperties target = destination as RoofLivingSurfaceProperties;

			if (target == null)
			{
				throw new BaseArgumentException("Parameter has not type 'RoofSurfaceLivingProperties'.", "destination");
			}

			base.CopyValuesTo(destination);

			RoofLivingSurfaceProperties.CopyValues(target, this);
		}

		/// <summary>
		/// Copy all values from the source to the current instance.
		/// </summary>
		/// <param name="source">Source trace style.</param>
		/// <exception cref="ArgumentNullException"><paramref name="source"/> is a null reference.</exception>
		/// <exception cref="ArgumentException"><paramref name="source"/> has not type 'RoofSurfaceLivingProperties'.</exception>
		public override void	CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source"); 
			}

			if (source == this)
			{
				return;
			}

			// A plain RoofSurfacePlateProperties is rejected here; the source must be the living
			// type.
			RoofLivingSurfaceProperties source2 = source as RoofLivingSurfaceProperties;

			if (source2 == null)
			{
				throw new BaseArgumentException("Parameter has not type 'RoofSurfaceLivingProperties'.", "source");
			}

			base.CopyValuesFrom(source);

			RoofLivingSurfaceProperties.CopyValues(this, source2);
		}
		#endregion

		#region Public Functions

		/// <summary>
		/// Create a new instance with the same properties values.
		/// </summary>
		/// <returns>New object.</returns>
		public override Object Clone()
		{
			// The copy keeps the runtime type, so the clone is still a living-surface object.
			return new RoofLivingSurfaceProperties(this);
		}

		/// <summary>
		/// Returns the serialization information for the given instance.
		/// </summary>
		/// <param name="info">Target data.</param>
		/// <param name="context">Streaming context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
		}
		#endregion
	}

	/// <summary>
	/// Outer-surface plate properties; no extra fields, and the type is what tells them apart from
	/// other plate properties.
	/// </summary>
	[Serializable()]
	public class RoofOuterSurfaceProperties : RoofSurfacePlateProperties, ICyDialogPageProvider
	{
		#region Constructor

		/// <summary>
		/// Creates a new 'RoofSurfaceOuterProperties'.
		/// </summary>
		public RoofOuterSurfaceProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		/// <summary>
		/// Copy contructor.
		/// </summary>
		/// <param name="source">Source 'RoofSurfaceOuterProperties' object.</param>
		public RoofOuterSurfaceProperties(RoofOuterSurfaceProperties source) : base(source)
		{
			// CopyValues is empty; the base copy constructor already copies every value.
			RoofOuterSurfaceProperties.CopyValues(this, source);
		}

		/// <summary>
		/// Constructor for deserialization handling.
		/// </summary>
		/// <param name="info">Serialization information.</param>
		/// <param name="context">Streaming context.</param>
		protected RoofOuterSurfaceProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
		#endregion

		#region Private Functions

		/// <summary>
		/// Copies the values of the source to the destination instance.
		/// </summary>
		/// <param name="destination">Destination trace style.</param>
		/// <param name="source">Source trace style.</param>
		private static void CopyValues(RoofOuterSurfaceProperties destination, RoofOuterSurfaceProperties source)
		{
		}
		#endregion

		#region CyDialogData Members

		/// <summary>
		/// Copy all values to the descination.
		/// </summary>
		/// <param name="destination">Target trace style.</param>
		/// <exception cref="ArgumentNullException"><paramref name="destination"/> is a null reference.</exception>
		/// <exception cref="ArgumentException"><paramref name="destination"/> has not type 'RoofSurfaceOuterProperties'.</exception>
		public override void	CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination"); 
			}

			if (destination == this)
			{
				return;
			}

			// A living or plain plate properties object is rejected; only the outer type or a type
			// derived from it is accepted.
			RoofOuterSurfaceProperties target = destination as RoofOuterSurfaceProperties;

			if (target == null)
			{
				throw new BaseArgumentException("Parameter has not type 'RoofSurfaceOuterProperties'.", "destination");
			}

			base.CopyValuesTo(destination);

			RoofOuterSurfaceProperties.CopyValues(target, this);
		}

		/// <summary>
		/// Copy all values from the source to the current instance.
		/// </summary>
		/// <param name="source">Source trace style.</param>
		/// <exception cref="ArgumentNullException"><paramref name="source"/> is a null reference.</exception>
		/// <exception cref="ArgumentException"><paramref name="source"/> has not type 'RoofSurfaceOuterProperties'.</exception>
		public override void	CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source"); 
			}

			if (source == this)
			{
				return;
			}

			// A living or plain plate properties object is rejected; only the outer type or a type
			// derived from it is accepted.
			RoofOuterSurfaceProperties source2 = source as RoofOuterSurfaceProperties;

			if (source2 == null)
			{
				throw new BaseArgumentException("Parameter has not type 'RoofSurfaceOuterProperties'.", "source");
			}

			base.CopyValuesFrom(source);

			RoofOuterSurfaceProperties.CopyValues(this, source2);
		}
		#endregion

		#region Public Functions

		/// <summary>
		/// Create a new instance with the same properties values.
		/// </summary>
		/// <returns>New object.</returns>
		public override Object Clone()
		{
			// The copy keeps the runtime type, so the clone is still an outer-surface object.
			return new RoofOuterSurfaceProperties(this);
		}

		/// <summary>
		/// Returns the serialization information for the given instance.
		/// </summary>
		/// <param name="info">Target data.</param>
		/// <param name="context">Streaming context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Nothing beyond the base is written, matching the empty deserialization constructor.
			base.GetObjectData(info, context);
		}
		#endregion

	}
}
