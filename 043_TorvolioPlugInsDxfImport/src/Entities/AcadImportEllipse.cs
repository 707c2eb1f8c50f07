using System;
using System.Runtime.Serialization;
using TeighaX;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.DxfImport.Entities
{
	/// <summary>
	/// Represents an 'AcadImportEllipse' object representing a ellipse / circle / (elliptical) arc to be imported.
	/// </summary>
	[Serializable]
	public class AcadImportEllipse :
		AcadImportEntity, IDisposable
	{
		#region Variables

		private Arc3 arc;
		private Ellipse3 ellipse;
		private LineProperties lineProps;
		private bool disposed;

		#endregion

		#region Constructors

		/// <summary>
		/// Creates a new instance of type 'AcadImportEllipse'.
		/// </summary>
		/// <param name="entity">The 'IAcadEntity'-instance from 'Teigha' for this 'Torvolio'-instance.</param>
		/// <param name="center">The center point.</param>
		/// <param name="radiusX">The radius in X-direction.</param>
		/// <param name="radiusY">The radius in Y-direction.</param>
		/// <param name="startPoint">The start point (on the ellipse or arc).</param>
		/// <param name="endPoint">The end point (on the ellipse or arc).</param>
		/// <param name="normal">The normal vector of the plane.</param>
		public AcadImportEllipse(IAcadEntity entity, Vector3 center, double radiusX, double radiusY, Vector3 startPoint, Vector3 endPoint, Vector3 normal)
			: base(entity)
		{
			// Only an IAcadEllipse carries start and end angles; circles, arcs and any other
			// entity skip the arc test and become a full Ellipse3.
			IAcadEllipse tempEllipse = entity as IAcadEllipse;

			// A full sweep (start equals end, or end minus start equals 2π) is kept as a closed
			// ellipse; any other span becomes an open Arc3.
			if ((tempEllipse != null) && IsArc(tempEllipse.StartAngle, tempEllipse.EndAngle))
			{
				// Exactly one of arc and ellipse is non-null after construction; every method
				// below relies on that.
				this.arc = new Arc3(center, radiusX, radiusY, startPoint, endPoint, normal);
				this.ellipse = null;
			}
			else
			{
				this.arc = null;
				this.ellipse = new Ellipse3(center, radiusX, radiusY, normal);
			}

			this.lineProps = new LineProperties();
		}

		/// <summary>
		/// Creates a new instance of type 'AcadImportEllipse' as a copy of the referenced instance.
		/// </summary>
		/// <param name="source">The instance from which to clone.</param>
		public AcadImportEllipse(AcadImportEllipse source)
			: base(source)
		{
			// Geometry is cloned so the copy can be translated without moving the source.
			this.arc = (source.arc != null) ? (Arc3)source.arc.Clone() : null;
			this.ellipse = (source.ellipse != null) ? (Ellipse3)source.ellipse.Clone() : null;
			this.lineProps = (LineProperties)((CyDialogData)source.lineProps).Clone();
		}

		/// <summary>
		/// Creates a new instance of type 'AcadImportEllipse' from serialized data.
		/// </summary>
		/// <param name="info">The 'SerializationInfo'-instance.</param>
		/// <param name="context">The 'StreamingContext'.</param>
		protected AcadImportEllipse(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// base = retrieved from stream
			this.arc = (Arc3)info.GetValue("arc", typeof(Arc3));
			// Either field may come back null, matching whichever shape was stored; the keys must
			// match GetObjectData.
			this.ellipse = (Ellipse3)info.GetValue("ellipse", typeof(Ellipse3));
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
			return new AcadImportEllipse(this);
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

			// Null arc or ellipse is written as is, so the reader gets back the same one-of-two
			// state.
			info.AddValue("arc", this.arc);
			info.AddValue("ellipse", this.ellipse);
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

			AcadImportEllipse acadImpEllipse = destEntity as AcadImportEllipse;

			if (acadImpEllipse == null)
			{
				throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportEllipse'!");
			}

			// Call bases.
			base.CopyValuesTo(destEntity);

			// Common.
			if (this.arc != null)
			{
				// An existing target arc is overwritten in place; otherwise a clone is made so the
				// two never share geometry.
				if (acadImpEllipse.arc == null)
				{
					acadImpEllipse.arc = (Arc3) this.arc.Clone();
				}
				else
				{
					acadImpEllipse.arc.CopyValuesFrom(this.arc);
				}

				// The target's ellipse is cleared so it keeps only one shape, like this instance.
				acadImpEllipse.ellipse = null;
			}

			// This check is not an else branch; it still works because at most one of arc and
			// ellipse is set.
			if (this.ellipse != null)
			{
				acadImpEllipse.arc = null;

				if (acadImpEllipse.ellipse == null)
				{
					acadImpEllipse.ellipse = (Ellipse3) this.ellipse.Clone();
				}
				else
				{
					acadImpEllipse.ellipse.CopyValuesFrom(this.ellipse);
				}
			}

			((CyDialogData) acadImpEllipse.lineProps).CopyValuesFrom((CyDialogData) this.lineProps);
		}

		/// <summary>
		/// Creates the corresponding 'V2DObject'.
		/// </summary>
		/// <returns>
		/// The corresponding 'V2DObject' instance; null if creation impossible.
		/// </returns>
		public override V2DObject CreateV2DObject()
		{
			Poly3 poly3 = null;

			if (this.ellipse != null)
			{
				// Closed ellipses and open arcs use different discretization methods; both return
				// a 3D polyline that is flattened below.
				poly3 = this.ellipse.DiscretizeOld();
			}
			else if (this.arc != null)
			{
				poly3 = this.arc.Discretize(false);
			}

			// With neither shape set, or no points produced, no drawing object is made.
			if (poly3 == null)
			{
				return null;
			}

			// Points are projected along Z into the XY plane, so any tilt from the normal is
			// dropped.
			return new V2DPolygon(new Poly2(poly3, Util.AxisType.Z), HatchFillProperties.Empty, this.lineProps, V2DObjectBehaviorFlags.Default);
		}

		/// <summary>
		/// Adds object bounds to the bounding box.
		/// </summary>
		/// <param name="boundingBox">The bounding box.</param>
		public override void AddBounds(BBox2 boundingBox)
		{
			Poly3 poly3 = null;

			if (this.ellipse != null)
			{
				poly3 = this.ellipse.DiscretizeOld();
			}
			else if (this.arc != null)
			{
				poly3 = this.arc.Discretize(false);
			}

			// Polylines with two points or fewer add nothing to the bounds.
			if ((poly3 != null) && (poly3.PointCount > 2))
			{
				var polyBbox = poly3.GetBBox();
				boundingBox.AddBounds(polyBbox);
			}
		}

		/// <summary>
		/// Translates this instance by a certain translation.
		/// </summary>
		/// <param name="translation">The translation to be applied.</param>
		public override void Translate(Vector2 translation)
		{
			// Only X and Y move; Z stays the same because the 2D translation is widened to a 3D
			// vector.
			if (this.ellipse != null)
			{
				this.ellipse.Translate(new Vector3(translation));
			}

			if (this.arc != null)
			{
				this.arc.Translate(new Vector3(translation));
			}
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

		#region Helper Methods

		/// <summary>
		/// Checks whether given start and end angles say that the ellipse is not a real ellipse.
		/// </summary>
		/// <param name="startAngle">Ellipse start angle.</param>
		/// <param name="endAngle">Ellipse end angle.</param>
		/// <returns>
		/// Value indicating whether the ellipse is an arc.
		/// </returns>
		private static bool IsArc(double startAngle, double endAngle)
		{
			// Start equals end, or a span of exactly 2π, means a complete loop. For example 0 to
			// 2π is a full ellipse, while 0 to π is an arc.
			return !Util.NearEqual(startAngle, endAngle)
				&& !Util.NearEqual(endAngle - startAngle, 2.0 * Math.PI);
		}

		#endregion
	}
}
