using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
	/// <summary>
	/// Represents a bar line
	/// </summary>
	[Serializable]
	public class BarLine : BarBase
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="BarLine"/> class.
		/// </summary>
		/// <param name="parentArrangement">The parent <see cref="BarArrangement" />.</param>
		/// <param name="axis">The axis.</param>
		public BarLine(BarArrangement parentArrangement, Line2 axis)
			: base(parentArrangement)
		{
			this.axis = axis;
			directional = false;
			angle = 0.0;
			length = 0.0;
			infiniteLength = false;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="BarLine"/> class from a specified <see cref="BarLine" />
		/// </summary>
		/// <param name="source">The object to copy the initial values from</param>
		public BarLine(BarLine source)
			: base(source)
		{
			// Note: if the geometry is computed, it's copied by the base class construtor
			if (source == null)
				throw new BaseArgumentNullException("source");

			this.axis = new Line2(source.axis);

			source.CopyScalarValuesTo(this);
		}

		/// <summary>
		/// Serialization constructor.
		/// </summary>
		/// <param name="info">The serialization info</param>
		/// <param name="context">The serialization context</param>
		protected BarLine(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			axis = (Line2)info.GetValue("axis", typeof(Line2));
			directional = info.GetBoolean("directional");
			angle = info.GetDouble("angle");
			length = info.GetDouble("length");
			infiniteLength = info.GetBoolean("infiniteLength");
		}

		#region ICloneable methods
		/// <summary>
		/// Creates a new <see cref="BarLine" /> instance as a copy of the current instance.
		/// </summary>
		/// <remarks>Note: <see cref="BarArrangement.ReconstructReferences" /> must be called for the returned instance.</remarks>
		/// <returns>The new instance.</returns>
		public override object Clone()
		{
			return new BarLine(this);
		}
		#endregion

		#region ICopyable methods
		/// <summary>
		/// Copies the initial values of a specified <see cref="BarBase" /> to this instance
		/// </summary>
		/// <param name="source">The bar from which to copy the values (It must be type 'BarLine')</param>
		public override void CopyValuesFrom(BarBase source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
			if (source == this)
				return;

			// Note: if the geometry is computed, it's copied by the base class construtor
			base.CopyValuesFrom(source);

			BarLine barLine = source as BarLine;
			if (barLine == null)
				throw new BaseArgumentException("Parameter has not type 'BarLine'.", "source");

			barLine.CopyScalarValuesTo(this);
		}
		#endregion

		#region ISerializable methods
		/// <summary>
		/// Populates a <see cref="SerializationInfo"/> with the data needed to serialize the target object.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo"/> to populate with data.</param>
		/// <param name="context">The destination <see cref="StreamingContext"/> for this serialization.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("axis", axis);
			info.AddValue("directional", directional);
			info.AddValue("angle", angle);
			info.AddValue("length", length);
			info.AddValue("infiniteLength", infiniteLength);
		}
		#endregion

		#region Properties
		/// <summary>
		/// Gets the axis.
		/// </summary>
		public Line2 Axis { get { return axis; } }

		/// <summary>
		/// Gets the start pos.
		/// </summary>
		/// <value>The start pos.</value>
		public override Vector2 StartPos
		{
			get { return axis.p1; }
		}

		/// <summary>
		/// Gets the end pos.
		/// </summary>
		/// <value>The end pos.</value>
		public override Vector2 EndPos
		{
			get { return axis.p2; }
		}
		#endregion

		#region Compute geometry
		/// <summary>
		/// Computes the geometry
		/// </summary>
		/// <param name="preCalcAreaBox">Reference to pre-calculated area bounding box</param>
		protected internal override void ComputeGeometry(BBox2 preCalcAreaBox)
		{
			// Bail out if no parent or zero length axis
			if ((parent == null) || (Util.NearZero(axis.Length)))
			{
				contour = null;
				return;
			}

			// Get the profile
			Profile localProfile = null;
			if (parent != null)
			{
				localProfile = parent.DefaultProfile;
				if (parent.Profile != null)
					localProfile = parent.Profile;
			}
			if (localProfile == null) // No profile, abort
			{
				contour = null;
				return;
			}

			// Find BBox to use
			BBox2 areaBBox = preCalcAreaBox;
			if (areaBBox == null)
				areaBBox = parent.AreaContour.GetBBox();

			// Adjust the size:
			double scale_x = areaBBox.Width / parent.RefWidth;
			double scale_y = areaBBox.Height / parent.RefHeight;
			Line2 scaledAxis = new Line2(axis);
			scaledAxis.Scale(scale_x, scale_y);

			if (directional)
			{
				scaledAxis.p2.x = scaledAxis.p1.x + Math.Cos(angle) * length;
				scaledAxis.p2.y = scaledAxis.p1.y + Math.Sin(angle) * length;
			}

			// Set profile axises
			Line2 profileAxisLower = scaledAxis.CreateParallel(-0.5 * localProfile.Width);
			Line2 profileAxisUpper = scaledAxis.CreateParallel(0.5 * localProfile.Width);
			// Clip lines to area bounding contour
			parent.AreaContour.ClipLine(profileAxisLower);
			parent.AreaContour.ClipLine(profileAxisUpper);

			// Create contour
			Vector2 vDirLower = profileAxisLower.p2 - profileAxisLower.p1;
			vDirLower.Normalize();
			Vector2 vDirUpper = profileAxisUpper.p2 - profileAxisUpper.p1;
			vDirUpper.Normalize();

			contour = new Poly2();
			contour.Closed = true;
			contour.Points.Add(new Vector2(profileAxisLower.p1.x, profileAxisLower.p1.y));
			contour.Points.Add(new Vector2(profileAxisLower.p2.x, profileAxisLower.p2.y));
			if (vDirLower.NearEqual(vDirUpper))
			{
				// Line crossed without any clipping
				contour.Points.Add(new Vector2(profileAxisUpper.p2.x, profileAxisUpper.p2.y));
				contour.Points.Add(new Vector2(profileAxisUpper.p1.x, profileAxisUpper.p1.y));
			}
			else
			{
				// At least one was clipped...
				contour.Points.Add(new Vector2(profileAxisUpper.p1.x, profileAxisUpper.p1.y));
				contour.Points.Add(new Vector2(profileAxisUpper.p2.x, profileAxisUpper.p2.y));
			}
			// Fixed winding for extrusion direction
			contour.Winding = Util.WindingRule.Counterclockwise;
		}
		#endregion

		#region Subroutines
		private void CopyScalarValuesTo(BarLine destination)
		{
			if (destination.axis != null)
				destination.axis.CopyValuesFrom(axis);
			else
				destination.axis = new Line2(axis);

			destination.directional = directional;
			destination.angle = angle;
			destination.length = length;
			destination.infiniteLength = infiniteLength;
		}
		#endregion

		#region Fields
		/// <summary>
		/// Axis
		/// </summary>
		protected Line2 axis;

		/// <summary>
		/// Directional
		/// </summary>
		protected bool directional;

		/// <summary>
		/// Angle
		/// </summary>
		protected double angle;

		/// <summary>
		/// Length
		/// </summary>
		protected double length;

		/// <summary>
		/// Infinite length
		/// </summary>
		protected bool infiniteLength;
		#endregion
	}
}
