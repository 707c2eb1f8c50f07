using System.Runtime.Serialization;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using TeighaX;

namespace Torvolio.PlugIns.DxfImport.Entities
{
	/// <summary>
	/// Represents an 'AcadImportLWPolyLine' object representing a lightweight poly line to be imported.
	/// </summary>
	[System.Serializable]
	public class AcadImportLWPolyLine :
		AcadImportEntity, System.IDisposable
	{
		#region Variables

		/// <summary>
		/// This field is readonly, so CopyValuesTo must overwrite the existing Poly2 in place
		/// rather than replace it.
		/// </summary>
		private readonly Poly2 poly;
		private LineProperties lineProps;
		private bool disposed;

		#endregion

		#region Constructors

		/// <summary>
		/// Creates a new instance of type 'AcadImportLWPolyLine'.
		/// </summary>
		/// <param name="entity">The 'IAcadEntity'-instance from 'Teigha' for this 'Torvolio'-instance.</param>
		/// <param name="poly">The poly</param>
		public AcadImportLWPolyLine(IAcadEntity entity, Poly2 poly)
			: base(entity)
		{
			// The polyline passed in is stored by reference; Translate will change the caller's
			// object too.
			this.poly = poly;
			this.lineProps = new LineProperties();
		}

		/// <summary>
		/// Creates a new instance of type 'AcadImportLWPolyLine' as a copy of the referenced instance.
		/// </summary>
		/// <param name="source">The instance from which to clone.</param>
		public AcadImportLWPolyLine(AcadImportLWPolyLine source)
			: base(source)
		{
			// A deep copy, so translating the clone leaves the source untouched.
			this.poly = (Poly2)source.poly.Clone();
			this.lineProps = (LineProperties) ((CyDialogData)source.lineProps).Clone();
		}

		/// <summary>
		/// Creates a new instance of type 'AcadImportLWPolyLine' from serialized data.
		/// </summary>
		/// <param name="info">The 'SerializationInfo'-instance.</param>
		/// <param name="context">The 'StreamingContext'.</param>
		protected AcadImportLWPolyLine(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// base = retrieved from stream
			this.poly = (Poly2)info.GetValue("poly", typeof(Poly2));
			// The keys must match those written in GetObjectData.
			this.lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
		}

		#endregion

		#region Methods

		/// <summary>
		/// Creates a copy of this instance.
		/// </summary>
		/// <returns>A newly created instance.</returns>
		public override object Clone()
		{
			return new AcadImportLWPolyLine(this);
		}

		/// <summary>
		/// Releases the resources used by this instance.
		/// The inheriting member accesses its instance members
		/// and dereferences local objects, but must leave the base class untouched.
		/// </summary>
		/// <param name="disposing">
		/// <c>true</c> if called by the 'Dispose'-method; <c>false</c> if called by the finalizer.
		/// </param>
		protected virtual void Dispose(bool disposing)
		{
			// The disposed flag makes repeated calls harmless; lineProps is released only once.
			if (!this.disposed)
			{
				// The finalizer path leaves lineProps alone, since it may already have been
				// collected.
				if (disposing)
				{
					if (this.lineProps != null)
					{
						((CyDialogData) this.lineProps).Dispose();
						this.lineProps = null;
					}
				}
			}

			this.disposed = true;
		}

		/// <summary>
		/// Releases all resources used by this instance.
		/// </summary>
		public void Dispose()
		{
			this.Dispose(true);
		}

		/// <summary>
		/// Fills the passed 'SerializationInfo' object with the data needed to serialize the instance.
		/// </summary>
		/// <param name="info">The 'SerializationInfo'-instance.</param>
		/// <param name="context">The 'StreamingContext'.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// base = stream to info
			base.GetObjectData(info, context);

			// ... = stream to info
			info.AddValue("poly", this.poly);
			info.AddValue("LineProps", this.lineProps);
		}

		/// <summary>
		/// Copies the values of this instance into another.
		/// </summary>
		/// <param name="destEntity">The <see cref="AcadImportEntity"/> to be set with the values from this instance.</param>
		public override void CopyValuesTo(AcadImportEntity destEntity)
		{
			if (destEntity == null)
			{
				throw new BaseArgumentNullException("destEntity");
			}

			// Copying onto itself would be a no-op, so it returns before the type check.
			if (destEntity == this)
			{
				return;
			}

			AcadImportLWPolyLine targetLWPolyLine = destEntity as AcadImportLWPolyLine;

			if (!(destEntity is AcadImportLWPolyLine))
			{
				throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportLWPolyLine'!");
			}

			// Call bases.
			base.CopyValuesTo(destEntity);

			// Common.
			targetLWPolyLine.poly.CopyValuesFrom(this.poly);
			((CyDialogData) targetLWPolyLine.lineProps).CopyValuesFrom((CyDialogData) this.lineProps);
		}

		/// <summary>
		/// Creates the corresponding 'V2DObject'.
		/// </summary>
		/// <returns>
		/// The corresponding 'V2DObject' instance; null if creation impossible.
		/// </returns>
		public override V2DObject CreateV2DObject()
		{
			// A fresh Poly2 is passed, so later edits to the drawing object do not reach the
			// stored polyline.
			return new V2DPolygon(new Poly2(this.poly), HatchFillProperties.Empty, this.lineProps, V2DObjectBehaviorFlags.Default);
		}

		/// <summary>
		/// Adds object bounds to the bounding box.
		/// </summary>
		/// <param name="boundingBox">The bounding box.</param>
		public override void AddBounds(BBox2 boundingBox)
		{
			// This assumes a non-null poly; unlike the ellipse, there is no minimum point count
			// here.
			BBox2 polyBbox = this.poly.GetBBox();
			boundingBox.AddBounds(polyBbox);
		}

		/// <summary>
		/// Translates this instance by a certain translation.
		/// </summary>
		/// <param name="translation">The translation to be applied.</param>
		public override void Translate(Vector2 translation)
		{
			this.poly.Translate(translation);
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets the line properties.
		/// </summary>
		public LineProperties LineProps
		{
			get
			{
				return this.lineProps;
			}
		}
		#endregion
	}
}
