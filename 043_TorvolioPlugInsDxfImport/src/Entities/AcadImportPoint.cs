/*
 * Wraps one imported point with its marker properties and turns it into a snappable, selectable 2D
 * point. The 3D point moves only in x and y, widens a bounding box to include it, and becomes a
 * Vector2 when the 2D object is created. The copy constructor and Clone clone the point and marker
 * properties, while CopyValuesTo writes into the destination's existing ones. Serialization stores
 * both under the names point and MarkerProps.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

using Torvolio.CyCore.V2D;

using System.Runtime.Serialization;

using TeighaX;


namespace Torvolio.PlugIns.DxfImport.Entities
{
	#region Class 'AcadImportPoint'

	[Serializable]
	public class AcadImportPoint : AcadImportEntity
	{
		#region Fields

		private readonly Vector3 mPoint;
		private readonly MarkerProperties mMarkerProps;

		#endregion Fields

		#region Constructors

		/// <summary>
		/// Marker properties start as a new default MarkerProperties.
		/// </summary>
		public AcadImportPoint(IAcadEntity entity, Vector3 point)
			: base(entity)
		{
			mPoint = point;
			mMarkerProps = new MarkerProperties();
		}

		public AcadImportPoint(AcadImportPoint source)
			: base(source)
		{
			mPoint = (Vector3)source.mPoint.Clone();
			mMarkerProps = (MarkerProperties)source.mMarkerProps.Clone();
		}

		#endregion Constructors

		#region Serialization-Constructor

		protected AcadImportPoint(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			mPoint = (Vector3)info.GetValue("point", typeof(Vector3));
			mMarkerProps = (MarkerProperties)info.GetValue("MarkerProps", typeof(MarkerProperties));
		}

		#endregion Serialization-Constructor

		#region Clone

		public override object Clone()
		{
			return new AcadImportPoint(this);
		}

		#endregion Clone

		#region ISerializable-Implementation (ISerializable-Members)

		/// <summary>
		/// The keys point and MarkerProps must match the ones the serialization constructor reads.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("point", mPoint);
			info.AddValue("MarkerProps", mMarkerProps);
		}

		#endregion ISerializable-Implementation (ISerializable-Members)

		#region CopyValuesTo (AcadImportEntity-Implementation)

		/// <summary>
		/// Both fields are readonly, so values go into the destination's existing objects; copying
		/// onto itself does nothing, and any other entity type throws.
		/// </summary>
		public override void CopyValuesTo(AcadImportEntity destEntity)
		{
			if (destEntity == null)
			{
				throw new BaseArgumentNullException("destEntity");
			}

			if (destEntity == this)
			{
				return;
			}
			AcadImportPoint point = destEntity as AcadImportPoint;
			if (point == null)
			{
				throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportPoint'!");
			}

			base.CopyValuesTo(destEntity);
			point.mPoint.CopyValuesFrom(mPoint);
			point.mMarkerProps.CopyValuesFrom(mMarkerProps);
		}

		#endregion CopyValuesTo (AcadImportEntity-Implementation)

		#region Translate (AcadImportEntity-Implementation)

		public override void Translate(Vector2 translation)
		{
			mPoint.Translate(translation.x, translation.y, 0.0);
		}

		#endregion Translate (AcadImportEntity-Implementation)

		#region AddBounds (AcadImportEntity-Implementation)

		/// <summary>
		/// Grows the box only where the point lies outside it; the box is never shrunk.
		/// </summary>
		public override void AddBounds(BBox2 boundingBox)
		{
			if (mPoint.x < boundingBox.min.x)
			{
				boundingBox.min.x = mPoint.x;
			}
			if (mPoint.y < boundingBox.min.y)
			{
				boundingBox.min.y = mPoint.y;
			}
			if (mPoint.x > boundingBox.max.x)
			{
				boundingBox.max.x = mPoint.x;
			}
			if (mPoint.y > boundingBox.max.y)
			{
				boundingBox.max.y = mPoint.y;
			}
		}

		#endregion AddBounds (AcadImportEntity-Implementation)

		#region CreateV2DObject (AcadImportEntity-Implementation)

		public override V2DObject CreateV2DObject()
		{
			return new V2DPoint(new Vector2(mPoint), mMarkerProps, V2DObjectBehaviorFlags.SnapAllowed | V2DObjectBehaviorFlags.SelectAllowed);
		}

		#endregion CreateV2DObject (AcadImportEntity-Implementation)

		#region Properties

		/// <summary>
		/// Returns the field itself, not a copy, so changes through it change this entity's marker
		/// settings.
		/// </summary>
		public MarkerProperties MarkerProps
		{
			get { return mMarkerProps; }
		}

		#endregion Properties
	}

	#endregion Class 'AcadImportPoint'
}
