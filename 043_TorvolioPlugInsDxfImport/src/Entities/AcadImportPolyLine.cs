/*
 * Wraps one imported 3D polyline with its line properties and turns it into a snappable,
 * selectable 2D polygon without hatch fill. Translation moves the polyline in x and y only, and
 * bounds come from its 3D box. The copy constructor clones the polyline and line properties, while
 * CopyValuesTo writes into the destination's existing objects. Serialization stores them under
 * poly and LineProps, and Dispose releases the line properties and sets them to null.
 */
using System;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using static Torvolio.CyMath.Util;
using Torvolio.CyMath.Geo2D;

using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;

using Torvolio.CyGUI.Drawing;

using System.Runtime.Serialization;

using TeighaX;


namespace Torvolio.PlugIns.DxfImport.Entities
{
	#region Class 'AcadImportPolyLine'

	[Serializable]
	public class AcadImportPolyLine : AcadImportEntity, IDisposable
	{
		#region Fields

		private readonly Poly3 mPoly;
		private LineProperties mLineProps;
		private bool mIsDisposed = false;

		#endregion Fields

		#region Constructors

		/// <summary>
		/// Line properties start as a new default LineProperties that this object owns and
		/// disposes.
		/// </summary>
		public AcadImportPolyLine(IAcadEntity entity, Poly3 poly)
			: base(entity)
		{
			mPoly = poly;
			mLineProps = new LineProperties();
		}

		public AcadImportPolyLine(AcadImportPolyLine source)
			: base(source)
		{
			mPoly = (Poly3)source.mPoly.Clone();
			mLineProps = (LineProperties)source.mLineProps.Clone();
		}

		#endregion Constructors

		#region Serialization-Constructor

		protected AcadImportPolyLine(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			mPoly = (Poly3)info.GetValue("poly", typeof(Poly3));
			mLineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
		}

		#endregion Serialization-Constructor

		#region Clone

		public override object Clone()
		{
			return new AcadImportPolyLine(this);
		}

		#endregion Clone

		#region Dispose

		/// <summary>
		/// Only the line properties are released, and only when called with true; the flag makes
		/// later calls do nothing.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (!mIsDisposed)
			{
				if (disposing)
				{
					if (mLineProps != null)
					{
						mLineProps.Dispose();
						mLineProps = null;
					}
				}
			}
			mIsDisposed = true;
		}

		public void Dispose()
		{
			Dispose(true);
		}

		#endregion Dispose

		#region ISerializable-Implementation (ISerializable-Members)

		/// <summary>
		/// The keys poly and LineProps must match the ones the serialization constructor reads.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("poly", mPoly);
			info.AddValue("LineProps", mLineProps);
		}

		#endregion ISerializable-Implementation (ISerializable-Members)

		#region CopyValuesTo (AcadImportEntity-Implementation)

		/// <summary>
		/// mPoly is readonly, so values are copied into the destination's existing polyline and
		/// line properties; copying onto itself does nothing, and any other entity type throws.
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
			AcadImportPolyLine poly = destEntity as AcadImportPolyLine;
			if (poly == null)
			{
				throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportPolyLine'!");
			}

			base.CopyValuesTo(destEntity);
			poly.mPoly.CopyValuesFrom(mPoly);
			poly.mLineProps.CopyValuesFrom(mLineProps);
		}

		#endregion CopyValuesTo (AcadImportEntity-Implementation)

		#region Translate (AcadImportEntity-Implementation)

		public override void Translate(Vector2 translation)
		{
			mPoly.Translate(translation.x, translation.y, 0.0);
		}

		#endregion Translate (AcadImportEntity-Implementation)

		#region AddBounds (AcadImportEntity-Implementation)

		/// <summary>
		/// Adds the polyline's own 3D bounding box to the 2D box.
		/// </summary>
		public override void AddBounds(BBox2 boundingBox)
		{
			BBox3 box = mPoly.GetBBox();
			boundingBox.AddBounds(box);
		}

		#endregion AddBounds (AcadImportEntity-Implementation)

		#region CreateV2DObject (AcadImportEntity-Implementation)

		/// <summary>
		/// The 2D outline is built from the 3D polyline with AxisType.Z; the line properties are
		/// passed on, and the fill is HatchFillProperties.Empty.
		/// </summary>
		public override V2DObject CreateV2DObject()
		{
			return new V2DPolygon(new Poly2(mPoly, AxisType.Z), HatchFillProperties.Empty, mLineProps, V2DObjectBehaviorFlags.SnapAllowed | V2DObjectBehaviorFlags.SelectAllowed);
		}

		#endregion CreateV2DObject (AcadImportEntity-Implementation)

		#region Properties

		/// <summary>
		/// Returns the field itself, not a copy; it is null after Dispose.
		/// </summary>
		public LineProperties LineProps
		{
			get { return mLineProps; }
		}

		#endregion Properties
	}

	#endregion Class 'AcadImportPolyLine'
}
