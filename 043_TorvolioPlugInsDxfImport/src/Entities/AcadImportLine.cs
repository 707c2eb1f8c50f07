using System.Runtime.Serialization;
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
	/// Represents an 'AcadImportLine' object representing a line to be imported.
	/// </summary>
	[System.Serializable]
	public class AcadImportLine : AcadImportEntity, System.IDisposable
	{
		#region Variables

		private Vector3 p1;
		private Vector3 p2;
		private LineProperties lineProps;
		private bool disposed = false;

		#endregion

		#region Constructors

		/// <summary>
		/// Creates a new instance of type 'AcadImportLine'.
		/// </summary>
		/// <param name="entity">The 'IAcadEntity'-instance from 'Teigha' for this 'Torvolio'-instance.</param>
		/// <param name="startPoint">The start point</param>
		/// <param name="endPoint">The end point</param>
		public AcadImportLine(IAcadEntity entity, Vector3 startPoint, Vector3 endPoint)
			: base(entity)
		{
			// The points are stored as given, not copied, so the caller's vectors stay linked to
			// this line.
			this.p1 = startPoint;
			this.p2 = endPoint;
			this.lineProps = new LineProperties();
		}

		/// <summary>
		/// Creates a new instance of type 'AcadImportLine' as a copy of the referenced instance.
		/// </summary>
		/// <param name="source">The instance from which to clone.</param>
		public AcadImportLine(AcadImportLine source)
			: base(source)
		{
			// Points are cloned so that Translate on the copy does not move the source.
			this.p1 = (Vector3)source.p1.Clone();
			this.p2 = (Vector3)source.p2.Clone();
			this.lineProps = (LineProperties) ((CyDialogData)source.lineProps).Clone();
		}

		/// <summary>
		/// Creates a new instance of type 'AcadImportLine' from serialized data.
		/// </summary>
		/// <param name="info">The 'SerializationInfo'-instance.</param>
		/// <param name="context">The 'StreamingContext'.</param>
		protected AcadImportLine(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// base = retrieved from stream
			this.p1 = (Vector3)info.GetValue("p1", typeof(Vector3));
			// The keys must match those written in GetObjectData.
			this.p2 = (Vector3)info.GetValue("p2", typeof(Vector3));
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
			return new AcadImportLine(this);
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
			info.AddValue("p1", this.p1);
			info.AddValue("p2", this.p2);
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

			AcadImportLine targetAcadImportLine = destEntity as AcadImportLine;

			if (!(destEntity is AcadImportLine))
			{
				throw new BaseArgumentException("Parameter 'destEntity' is not of type 'AcadImportLine'!");
			}

			// Call bases.
			base.CopyValuesTo(destEntity);

			// Common.
			targetAcadImportLine.p1.CopyValuesFrom(this.p1);
			// Values are copied into the target's own vectors, so the target never shares point
			// instances with this line.
			targetAcadImportLine.p2.CopyValuesFrom(this.p2);
			((CyDialogData) targetAcadImportLine.lineProps).CopyValuesFrom((CyDialogData) this.lineProps);
		}

		/// <summary>
		/// Creates the corresponding 'V2DObject'.
		/// </summary>
		/// <returns>
		/// The corresponding 'V2DObject' instance; null if creation impossible.
		/// </returns>
		public override V2DObject CreateV2DObject()
		{
			// Only X and Y are used; Z is dropped when the line becomes 2D.
			Line2 line2 = new Line2(this.p1.x, this.p1.y, this.p2.x, this.p2.y);

			// Lines shorter than 1e-5 are treated as degenerate and produce no drawing object.
			if (line2.Length < 1e-5)
			{
				return null;
			}

			return new V2DLine(line2, this.lineProps, V2DObjectBehaviorFlags.Default);
		}

		/// <summary>
		/// Adds object bounds to the bounding box.
		/// </summary>
		/// <param name="boundingBox">The bounding box.</param>
		public override void AddBounds(BBox2 boundingBox)
		{
			// Each coordinate of both endpoints widens the box on its own axis. For example,
			// points (1,5) and (3,2) added to an empty box give min (1,2) and max (3,5).
			if (this.p1.x < boundingBox.min.x)
			{
				boundingBox.min.x = this.p1.x;
			}

			if (this.p1.y < boundingBox.min.y)
			{
				boundingBox.min.y = this.p1.y;
			}

			if (this.p2.x < boundingBox.min.x)
			{
				boundingBox.min.x = this.p2.x;
			}

			if (this.p2.y < boundingBox.min.y)
			{
				boundingBox.min.y = this.p2.y;
			}

			if (this.p1.x > boundingBox.max.x)
			{
				boundingBox.max.x = this.p1.x;
			}

			if (this.p1.y > boundingBox.max.y)
			{
				boundingBox.max.y = this.p1.y;
			}

			if (this.p2.x > boundingBox.max.x)
			{
				boundingBox.max.x = this.p2.x;
			}

			if (this.p2.y > boundingBox.max.y)
			{
				boundingBox.max.y = this.p2.y;
			}
		}

		/// <summary>
		/// Translates this instance by a certain translation.
		/// </summary>
		/// <param name="translation">The translation to be applied.</param>
		public override void Translate(Vector2 translation)
		{
			// Z is left unchanged; only the plan position moves.
			this.p1.Translate(translation.x, translation.y, 0.0);
			this.p2.Translate(translation.x, translation.y, 0.0);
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
