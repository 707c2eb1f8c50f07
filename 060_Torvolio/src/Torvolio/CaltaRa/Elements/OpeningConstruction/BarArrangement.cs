using System;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.CySolid;
using Torvolio.CySolid.Collections;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction
{
	/// <summary>
	/// Represents a bar construction
	/// </summary>
	[Serializable]
	public class BarArrangement : ICloneable, ICopyable<BarArrangement>, ISerializable, IDeserializationCallback
	{
		#region Constructor
		/// <summary>
		/// Initializes a new instance of the <see cref="BarArrangement"/> class
		/// </summary>
		/// <param name="parentFilling">A reference to the parent filling instance</param>
		/// <param name="defaultProfile">A reference to the default profile of the filling's parent casement</param>
		public BarArrangement(Filling parentFilling, Profile defaultProfile)
		{
			this.parent = parentFilling;
			refWidth = 1.0;
			refHeight = 1.0;
			depthOffset = 0.0;

			profile = defaultProfile;
			if (parent != null)
				profileIndex = parent.Parent.Parent.Profiles.IndexOfReference(profile);
			else
				profileIndex = -1;

			bars = new BaseList<BarBase>();
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="BarArrangement" /> class from a specified <see cref="BarArrangement" />
		/// </summary>
		/// <param name="source">The object to copy the initial values from</param>
		public BarArrangement(BarArrangement source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");

			bars = (BaseList<BarBase>)source.bars.Copy();
			source.CopyScalarValuesTo(this);
		}

		/// <summary>
		/// Serialization constructor.
		/// </summary>
		/// <param name="info">The serialization info</param>
		/// <param name="context">The serialization context</param>
		protected BarArrangement(SerializationInfo info, StreamingContext context)
		{
			refWidth = info.GetDouble("refWidth");
			refHeight = info.GetDouble("refHeight");
			depthOffset = info.GetDouble("depthOffset");
			profileIndex = info.GetInt32("profileID");

			bars = (BaseList<BarBase>)info.GetValue("bars", typeof(BaseList<BarBase>));
		}
		#endregion

		#region ICloneable methods
		/// <summary>
		/// Creates a new <see cref="BarArrangement" /> instance as a copy of the current instance.
		/// </summary>
		/// <remarks>Note: <see cref="ReconstructReferences" /> must be called for the returned instance.</remarks>
		/// <returns>The new instance.</returns>
		public virtual object Clone()
		{
			return new BarArrangement(this);
		}
		#endregion

		#region ICopyable methods
		/// <summary>
		/// Copies the initial values of this instance to a specified <see cref="BarArrangement" />
		/// </summary>
		/// <param name="destination">The bar arrangement to which to copy the values</param>
		public virtual void CopyValuesTo(BarArrangement destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			if (destination == this)
				return;

			destination.CopyValuesFrom(this);
		}

		/// <summary>
		/// Copies the initial values of a specified <see cref="BarArrangement" /> to this instance
		/// </summary>
		/// <param name="source">The bar arrangement from which to copy the values</param>
		public virtual void CopyValuesFrom(BarArrangement source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
			if (source == this)
				return;

			source.CopyScalarValuesTo(this);
			bars.CopyValuesFrom(source.bars);

			ReconstructReferences(parent);
		}
		#endregion

		#region ISerializable methods
		/// <summary>
		/// Populates a <see cref="SerializationInfo"/> with the data needed to serialize the target object.
		/// </summary>
		/// <param name="info">The <see cref="SerializationInfo"/> to populate with data.</param>
		/// <param name="context">The destination <see cref="StreamingContext"/> for this serialization.</param>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("refWidth", refWidth);
			info.AddValue("refHeight", refHeight);
			info.AddValue("depthOffset", depthOffset);
			info.AddValue("profileID", profileIndex);

			info.AddValue("bars", bars);
		}
		#endregion

		#region IDeserializationCallback methods
		/// <summary>
		/// Runs when the entire object graph has been deserialized.
		/// </summary>
		public void OnDeserialization(object sender)
		{
			if (parent == null)
				ReconstructReferences(null);
		}
		#endregion

		#region Properties
		/// <summary>
		/// Gets the parent <see cref="Filling" /> instance
		/// </summary>
		public Filling Parent { get { return parent; } }

		/// <summary>
		/// Gets or sets the reference width
		/// </summary>
		/// <value>The reference width</value>
		/// <remarks>All user input from bar editor is ralated to this dimension</remarks>
		public double RefWidth
		{
			get { return refWidth; }
			set { refWidth = value;	}
		}

		/// <summary>
		/// Gets or sets the reference height
		/// </summary>
		/// <value>The reference height</value>
		/// <remarks>All user input from bar editor is ralated to this dimension</remarks>
		public double RefHeight
		{
			get { return refHeight; }
			set	{ refHeight = value; }
		}

		/// <summary>
		/// Gets or sets the depth offset
		/// </summary>
		/// <remarks>This is an additional offset. Default is 0.
		/// Note: this is not related to the Depth Offset Filling / Casement and will also add 
		/// to this offset</remarks>
		public double DepthOffset
		{
			get { return depthOffset; }
			set { depthOffset = value; }
		}

		/// <summary>
		/// Gets the profile.
		/// </summary>
		public Profile Profile { get { return profile; } }

		/// <summary>
		/// Gets the default profile.
		/// </summary>
		public Profile DefaultProfile { get { return defaultProfile; } }

		/// <summary>
		/// Gets the bar collection
		/// </summary>
		public BaseList<BarBase> Bars { get { return bars; } }
		#endregion

		///<summary>
		///Gets a value indicating whether this instance is computed.
		///</summary>
		public bool IsComputed
		{
			get
			{
				return (areaContour != null) && (areaContour.IsValid);
			}
		}

		///<summary>
		///Gets the area contour.
		///</summary>
		public Poly2 AreaContour
		{
			get { return areaContour; }
		}

		///<summary>
		///Gets the area width.
		///</summary>
		public double AreaWidth
		{
			get { return areaWidth; }
		}

		///<summary>
		///Gets the area height.
		///</summary>
		public double AreaHeight
		{
			get { return areaHeight; }
		}

		///<summary>
		///Gets the bar contours.
		///</summary>
		public Poly2List BarContours
		{
			get { return barContours; }
		}

		///<summary>
		///Gets the bar edges.
		///</summary>
		public Line2List BarEdges
		{
			get { return barEdges; }
		}

		/// <summary>
		/// Gets the total depth offset, including the offsets of the parent filling and casement
		/// </summary>
		private double DepthOffsetHelper
		{
			get
			{
				if (parent != null)
				{
					Casement casement = parent.Parent;
					if (casement != null)
						return depthOffset + parent.DepthOffset + casement.DepthOffset + 0.5 * casement.Profile.Depth;
					return depthOffset + parent.DepthOffset;
				}
				return depthOffset;
			}
		}

		#region Construct solids
		/// <summary>
		/// Creates the solids.
		/// </summary>
		/// <param name="solids">The solids.</param>
		public void CreateSolids(SolidCollList solids)
		{
			if (solids == null)
				throw new BaseArgumentNullException("solids");

			Profile prof = profile;
			if (prof == null)
				prof = defaultProfile;
			int matIn = prof.MaterialIndexInside;
			int matOut = prof.MaterialIndexOutside;
			foreach (Poly2 contour2D in barContours)
			{
				// Keep Original winding for extrusion direction
				Poly3 contour3D = contour2D.Raise(Util.AxisType.Y, Plane.planeXZ);
				Vector3 extVector;
				if (matIn != matOut)
				{
					extVector = Vector3.unitY * (0.5 * prof.Depth);
				}
				else
					extVector = Vector3.unitY * prof.Depth;

				if (matIn != matOut)
				{
					Solid solidIn = new Solid();
					solidIn.Sweep(contour3D, extVector, matIn, matIn, matIn);
					solidIn.Translate(0.0, this.DepthOffsetHelper - 0.5 * prof.Depth, 0.0);
					solidIn.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(contour3D.Points[0], contour3D.Points[1]);
					solids.Add(solidIn);

					Solid solidOut = new Solid();
					solidOut.Sweep(contour3D, extVector, matOut, matOut, matOut);
					solidOut.Translate(0.0, this.DepthOffsetHelper, 0.0);
					solidOut.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(contour3D.Points[0], contour3D.Points[1]);
					solids.Add(solidOut);
				}
				else
				{
					Solid solidOut = new Solid();
					solidOut.Sweep(contour3D, extVector, matOut, matOut, matOut);
					solidOut.Translate(0.0, this.DepthOffsetHelper - 0.5 * prof.Depth, 0.0);
					solidOut.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(contour3D.Points[0], contour3D.Points[1]);
					solids.Add(solidOut);
				}
			}
		}

		#endregion

		#region Profile methods
		/// <summary>
		/// Sets the profile.
		/// </summary>
		/// <remarks>In most cases, a reference match with the list of the available profiles of the owning construction is found.
		/// If this is not the case, the list of available profiles will be updated.
		/// If this is not possible, a new profile will be created.</remarks>
		public void SetProfile(double width, double depth)
		{
			if (parent == null || parent.Parent == null || parent.Parent.Parent == null)
				return;

			profile = parent.Parent.Parent.SetProfile(width, depth, ref profileIndex);
		}

		/// <summary>
		/// Sets the profile.
		/// </summary>
		/// <remarks>In most cases, a reference match with the list of the available profiles of the owning construction is found.
		/// If this is not the case, the list of available profiles will be updated.
		/// If this is not possible, a new profile will be created.</remarks>
		public void SetProfile(Profile newProfile)
		{
			if (parent == null || parent.Parent == null || parent.Parent.Parent == null)
				return;

			profile = parent.Parent.Parent.SetProfile(newProfile, ref profileIndex);
		}
		#endregion

		#region Copy computed data methods
		/// <summary>
		/// Copies the computed results from another <see cref="BarArrangement" />
		/// </summary>
		/// <param name="source">The instance from which to copy the computed results</param>
		public void CopyResultsFrom(BarArrangement source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
			if (source == this)
				return;

			if (!source.IsComputed)
				return;

			profile = source.profile;
			if (source.profile == null || parent == null || parent.Parent == null || parent.Parent.Parent == null)
				profileIndex = source.profileIndex;
			else
				profileIndex = parent.Parent.Parent.Profiles.IndexOfReference(profile);

			refWidth = source.refWidth;
			refHeight = source.refHeight;

			bars.CopyValuesFrom(source.bars);
			areaContour = new Poly2(source.areaContour);
			areaHeight = source.areaHeight;
			areaWidth = source.areaWidth;
			barContours = source.barContours.Copy();
			barEdges = source.barEdges.Copy();
		}
		#endregion

		#region Internal
		/// <summary>
		/// Reconstructs the references.
		/// </summary>
		/// <param name="parentFilling">The parent filling.</param>
		protected internal virtual void ReconstructReferences(Filling parentFilling)
		{
			parent = parentFilling;

			if (parent != null && parent.Parent != null && parent.Parent.Parent != null)
			{
				// A single bar profile:
				// Note: Don't rely on the parentage of Casement Fillings, they aren't always correct
				if (profileIndex < 0 || profileIndex >= parent.Parent.Parent.Profiles.Count)
					profile = parent.Parent.Parent.Profiles[0];
				else
					profile = parent.Parent.Parent.Profiles[profileIndex];
			}
			else
				profile = null;

			// Only single bar profile is supported
			foreach (BarBase bar in bars)
				bar.ReconstructReferences(this);
		}
		#endregion

		#region Construct geometry
		/// <summary>
		/// Computes the geometry.
		/// </summary>
		protected internal virtual void ComputeGeometry()
		{
			BBox2 areaBBox = null;

			if (parent != null)
			{
				// The bar arrangement belongs to a Filling, which means it will be clipped by the Filling shape
				if (areaContour != null)
					areaContour.CopyValuesFrom(parent.Shape.Contour);
				else
					areaContour = new Poly2(parent.Shape.Contour);
			}
			else if ((areaContour != null) && (areaContour.IsValid))
			{
				areaBBox = areaContour.GetBBox();
				refHeight = areaBBox.Height;
				refWidth = areaBBox.Width;
			}
			else
				areaContour = Poly2.CreateShapeRectangular(refWidth, refHeight);

			if (areaBBox == null)
				areaBBox = areaContour.GetBBox();
			areaHeight = areaBBox.Height;
			areaWidth = areaBBox.Width;

			Vector2 areaCenter = areaContour.GetCenter();

			// Work in local contour coordinates
			areaContour.Translate(-areaCenter);

			Poly2List contours = new Poly2List(bars.Count);
			foreach (BarBase bar in bars)
			{
				bar.ComputeGeometry(areaBBox);
				if (bar.IsComputed)
					contours.Add(new Poly2(bar.Contour));
			}

			if (contours.Count > 1)
				barContours = Poly2Clipper.UnifyPolygons(contours);
			else
				barContours = new Poly2List(contours);

			barEdges = new Line2List();
			foreach (Poly2 contour in barContours)
			{
				barEdges.AddRange(contour.GetEdges());
			}

			Line2List overlapEdges = new Line2List();

			Line2List clipEdges = areaContour.GetEdges();

			// Remove any overlaping edges
			foreach (Line2 barEdge in barEdges)
			{
				// First, do trivial intersection test.
				bool nearEqual = false;
				foreach (Line2 clipEdge in clipEdges)
				{
					if (barEdge.p1.OnLineSegment(clipEdge.p1, clipEdge.p2) && barEdge.p2.OnLineSegment(clipEdge.p1, clipEdge.p2))
					{
						overlapEdges.Add(barEdge);
						nearEqual = true;
						break;
					}
				}

				// Second, do near equal test.
				if (!nearEqual)
				{
					// Special case for BarLine: This is to remove the cut line from the list
					// Note: Area bounding shape should be rectangular

					double verticalTolerance = (profile != null) ? profile.Width : defaultProfile.Width;
					if (barEdge.Length < 2.0 * verticalTolerance)
					{
						// We assume only closed(convex) shapes
						double d1 = double.MaxValue;
						double d2 = double.MaxValue;
						foreach (Line2 clipEdge in clipEdges)
						{
							double dTemp = clipEdge.GetDistanceTo(barEdge.p1);
							if (dTemp < d1)
								d1 = dTemp;
							dTemp = clipEdge.GetDistanceTo(barEdge.p2);
							if (dTemp < d2)
								d2 = dTemp;
						}
						if ((d1 < 0.01) && (d2 < 0.01))
						{
							overlapEdges.Add(barEdge);
						}
					}
				}
			}

			// Do the cleanup
			foreach (Line2 barEdge in overlapEdges)
			{
				barEdges.Remove(barEdge);
			}

			barContours.Clear();
			barContours.AddRange(contours);
			
			// Return to world coordinates:
			areaContour.Translate(areaCenter);
			barContours.Translate(areaCenter.x, areaCenter.y);
			barEdges.Transform(Matrix4.Translation(areaCenter.x, areaCenter.y, 0.0));
		}
		#endregion

		#region Subroutines
		private void CopyScalarValuesTo(BarArrangement destination)
		{
			destination.parent = parent;
			destination.refWidth = refWidth;
			destination.refHeight = refHeight;
			destination.depthOffset = depthOffset;

			destination.profile = this.profile;
			if (this.profile == null || destination.parent == null || destination.parent.Parent == null || destination.parent.Parent.Parent == null)
				destination.profileIndex = profileIndex;
			else
				destination.profileIndex = destination.parent.Parent.Parent.Profiles.IndexOfReference(destination.profile);

			if (areaContour != null)
			{
				if (destination.areaContour == null)
					destination.areaContour = new Poly2(areaContour);
				else
					destination.areaContour.CopyValuesFrom(areaContour);
			}
			
			destination.areaHeight = areaHeight;
			destination.areaWidth = areaWidth;
			if(barContours != null)
				destination.barContours = (Poly2List)barContours.Copy();
			if(barEdges != null)
				destination.barEdges = (Line2List)barEdges.Copy();
		}

		internal static Profile GetDefaultProfile()
		{
			// Note: This is neccessary as long a the 'Default' Profile in CyCore is in static library form
			return new Profile() { Width = 0.03, Depth = 0.02 };
		}
		#endregion

		#region Fields
		/// <summary>
		/// Parent filling instance
		/// </summary>
		protected Filling parent;

		/// <summary>
		/// Reference width
		/// </summary>
		/// <remarks>All user input from bar editor is ralated to this dimension</remarks>
		protected double refWidth;

		/// <summary>
		/// Reference height
		/// </summary>
		/// <remarks>All user input from bar editor is ralated to this dimension</remarks>
		protected double refHeight;

		/// <summary>
		/// Depth offset (from casement profile center)
		/// </summary>
		/// <remarks>This is an additional offset. Default is 0.
		/// Note: this is not related to the Depth Offset Filling / Casement and will also add 
		/// to this offset</remarks>
		protected double depthOffset;

		/// <summary>
		/// Profile used to construct the bars
		/// </summary>
		/// <remarks>If this is null, the default profile is used</remarks>
		protected Profile profile;
		#endregion

		#region Private fields
		/// <summary>
		/// Readonly reference for a default profile if something goes wrong
		/// </summary>
		readonly Profile defaultProfile = GetDefaultProfile();

		private int			profileIndex;
		private readonly BaseList<BarBase>	bars;

		/// <summary>
		/// The area shape this arrangement is clipped by
		/// </summary>
		private Poly2				areaContour;
		private double				areaWidth	 = 1.0;
		private double				areaHeight	= 1.0;

		/// <summary>
		/// The resulting contours
		/// </summary>
		private Poly2List			barContours;

		/// <summary>
		/// List of edges that trace the outline of all constructed bar contours
		/// </summary>
		private Line2List			barEdges;
		#endregion
	}
}
