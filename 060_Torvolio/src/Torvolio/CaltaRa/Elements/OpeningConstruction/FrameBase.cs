namespace Torvolio.CaltaRa.Elements.OpeningConstruction {
  using System;
  using System.Collections.Generic;
  using System.Runtime.Serialization;

  using Torvolio.CyMath;
  using Torvolio.CyMath.Collections;
  using Torvolio.CyMath.Geo2D;
  using Torvolio.CyMath.Geo3D;
  using static Torvolio.CyMath.Util;
  using Torvolio.CySolid;
  using Torvolio.CySolid.Collections;

  using Torvolio.PrilaZo;
  using Torvolio.PrilaZo.Collections;

  /// <summary>
	/// Base class for Frame, Casement and Mullion.
	/// </summary>
	[Serializable]
	public abstract class FrameBase : ICloneable, ICopyable<FrameBase>, ISerializable {
    #region members
    /// <summary>
    /// Parent construction
    /// </summary>
    protected Construction parent;
    /// <summary>
    /// Distance to wall face (relative to construction's reference depth)
    /// </summary>
    protected double depthOffset;
    /// <summary>
    /// Base shape of rectangular outer contour
    /// </summary>
    protected Shape2 shape;
    /// <summary>
    /// Bar profile
    /// </summary>
    protected Profile profile;
    /// <summary>
    /// Index of reference of profile
    /// </summary>
    private int profileIDRef;
    /// <summary>
    /// Element list
    /// </summary>
    protected BaseList<ElementBase> elements;
    /// <summary>
    /// Initial capacity of the element list
    /// </summary>
    private const int DefaultElementCapacity = 1;
    #endregion members

    #region constructors
    /// <summary>
		/// Initializes a new FrameBase instance.
		/// </summary>
		/// <param name="parentConstruction">Parent object reference</param>
		/// <param name="defaultProfile">Profile</param>
		public FrameBase(Construction parentConstruction, Profile defaultProfile) {
      if (parentConstruction == null) {
        throw new BaseArgumentNullException("parentConstruction");
      }
      this.parent = parentConstruction;
      this.depthOffset = 0.0;
      this.profile = defaultProfile;
      // The index is kept next to the profile reference so that it is what gets serialized and
      // lets the reference be restored later.
      this.profileIDRef = this.parent.Profiles.IndexOfReference(this.profile);
      this.elements = new BaseList<ElementBase>(DefaultElementCapacity);
    }

    /// <summary>
    /// Initializes a new FrameBase instance.
    /// </summary>
    /// <param name="source">Source of values to initialize a new instance of the <see cref="FrameBase"/> class</param>
    public FrameBase(FrameBase source) {
      if (source == null) {
        throw new BaseArgumentNullException("source");
      }
      // Shape and elements are copied here, but the parent and profile stay shared references; the
      // clone keeps pointing at the source's construction until ReconstructReferences runs.
      this.shape = (Shape2)source.shape.Clone();
      this.elements = (BaseList<ElementBase>)source.elements.Copy();

      source.CopyReferences(this);
    }

    /// <summary>
    /// Initializes a new FrameBase instance.
    /// </summary>
    /// <param name="info">Serializes an object, or computes the size of an object.</param>
    /// <param name="context">Describes the source and destination of a given serialized stream, and provides an additional caller-defined context.</param>
    protected FrameBase(SerializationInfo info, StreamingContext context) {
      // Parent and profile are not restored here; ReconstructReferences must run after
      // deserialization, before CreateSolids or the profile setters are used.
      this.depthOffset = info.GetDouble("depthOffset");
      this.shape = (Shape2)info.GetValue("shape", typeof(Shape2));
      this.profileIDRef = info.GetInt32("profileID");
      this.elements = (BaseList<ElementBase>)info.GetValue("elements", typeof(BaseList<ElementBase>));
    }
    #endregion constructors

    #region operators
    /// <summary>
    /// Clones the current object.
    /// </summary>
    /// <returns>a deep copy of itself.</returns>
    public abstract object Clone();
    #endregion op

    #region methods
    ///<summary>
    ///Copies all values of this instance to <paramref name="destination"/>.
    ///</summary>
    ///<param name="destination">Destination object, to copy this instance to</param>
    public void CopyValuesTo(FrameBase destination) {
      if (destination == null) {
        throw new BaseArgumentNullException("destination");
      }
      if (destination == this) {
        return;
      }
      destination.CopyValuesFrom(this);
    }

    /// <summary>
    /// Copies all values of the specified object <paramref name="source"/> to this instance.
    /// </summary>
    /// <param name="source">Source object, to copy values from</param>
    public void CopyValuesFrom(FrameBase source) {
      if (source == null) {
        throw new BaseArgumentNullException("source");
      }
      if (source == this) {
        return;
      }
      // References are copied before the shape and elements, so a failure in the value copy leaves
      // this frame pointing at the source's construction.
      source.CopyReferences(this);
      this.shape.CopyValuesFrom(source.shape);
      this.elements.CopyValuesFrom(source.elements);
    }

    /// <summary>
    /// Gets the data necessary to serialize the target object.
    /// </summary>
    /// <param name="info">Serializes an object, or computes the size of an object.</param>
    /// <param name="context">Describes the source and destination of a given serialized stream, and provides an additional caller-defined context.</param>
    public virtual void GetObjectData(SerializationInfo info, StreamingContext context) {
      info.AddValue("depthOffset", this.depthOffset);
      info.AddValue("shape", this.shape);
      info.AddValue("profileID", this.profileIDRef);
      info.AddValue("elements", this.elements);
    }

    /// <summary>
    /// Gets the parent opening construction of this element.
    /// </summary>
    public Construction Parent {
      get {
        return this.parent;
      }
    }
    /// <summary>
    /// Gets or sets the offset value of the frame to the referenced depth line of its parent construction.
    /// </summary>
    public double DepthOffset {
      get {
        return this.depthOffset;
      }
      set {
        this.depthOffset = value;
      }
    }

    /// <summary>
    /// Gets the bounding rectangular shape.
    /// </summary>
    public Shape2 Shape {
      get {
        return this.shape;
      }
    }

    /// <summary>
    /// Gets the reference to the current profile of the element.
    /// </summary>
    public Profile Profile {
      get {
        return this.profile;
      }
    }

    /// <summary>
    /// Gets the list of inner elements, i.e. like glasses or transoms.
    /// </summary>
    public BaseList<ElementBase> Elements {
      get {
        return this.elements;
      }
    }
    #endregion properties

    #region methods
    /// <summary>
    /// Creates the contour line at the inner border.
    /// </summary>
    /// <returns></returns>
    public Poly2 CreateInnerContour() {
      if (this.shape == null || this.shape.IsEmpty) {
        return null;
      }

      try {
        // Shrinking by the profile width gives the inner edge of the bar; a wide profile on a
        // small shape can collapse or cross itself.
        Poly2 innerContour = this.shape.CreateInflatedContour(-this.profile.Width);
        if (!innerContour.IsValid || innerContour.IsSelfIntersecting) {
          return (Poly2)this.shape.Contour.Clone();
        }

        // The outline code relies on a counter-clockwise inner contour so that its indices run in
        // the same direction as the outer ones.
        innerContour.Winding = WindingRule.CCW;
        return innerContour;
      } catch (Exception ex) {
        Logging.Log(this, "CreateInnerContour", ex, LoggingType.Error);
        return (Poly2)this.shape.Contour.Clone();
      }
    }

    /// <summary>
    /// Creates the outlines of its internal solids.
    /// </summary>
    /// <param name="planeType">Plane type to project the 3D outlines</param>
    /// <returns>A 3D polygon list to create the bar solids or null in case of an error.</returns>
    public virtual Poly3List CreateSolidOutlines(PlaneType planeType) {
      try {
        Poly2 outerContour2d = this.shape.Contour;
        Poly2 innerContour2d = this.CreateInnerContour();
        // The inner contour is a copy of the outer one when inflating fails or self-intersects, so
        // equal contours mean the profile is too wide for the shape and no bar can be built.
        if (outerContour2d.AllPointsEqual(innerContour2d, false)) {
          return null;
        }

        List<Int32> outerIdxs = CreateSolidOutlines_Contour(outerContour2d);
        List<Int32> innerIdxs = CreateSolidOutlines_Contour(innerContour2d);

        Int32 tryMax = 0;
        // Outer and inner contours must split into the same number of break points before they can
        // be paired into bars; each pass drops one index from the longer list, and the cap of 100
        // ends the loop if the counts never meet.
        while (outerIdxs.Count != innerIdxs.Count && tryMax < 100) {
          CreateSolidOutlines_Resize(outerIdxs, innerIdxs);
          tryMax++;
        }
        if (outerIdxs.Count != innerIdxs.Count) {
          Logging.Log(this, "CreateSolids", "Contour analyzation failed.", LoggingType.Debug);
          return null;
        }

        // Two indices describe one open span, for example [0, 8]; inserting 4 splits it into two
        // bars so the frame yields at least two solids.
        if (outerIdxs.Count == 2) {
          // Add center index in the middle
          outerIdxs.Insert(1, (Int32)(0.5 * outerIdxs[1]));
          innerIdxs.Insert(1, (Int32)(0.5 * innerIdxs[1]));
        }
        Poly3List solidOutlines = new Poly3List(outerIdxs.Count - 1);
        for (Int32 i = 0; i < outerIdxs.Count - 1; i++) {
          // Only i up to Count - 2 is visited, so iNext is always i + 1 and the modulo never
          // wraps; the last index may equal PointCount and is wrapped to point 0 by the modulo on
          // each point access.
          Int32 iNext = (i + 1) % outerIdxs.Count;

          Poly3 polygon = new Poly3();
          polygon.Closed = true;
          // Each bar polygon walks the inner contour forward between two break points, then the
          // outer contour backward, so inner and outer edges join into one closed ring.
          for (Int32 j = innerIdxs[i]; j <= innerIdxs[iNext]; j++) {
            switch (planeType) {
              case PlaneType.XZ:
                polygon.Points.Add(new Vector3(innerContour2d.Points[j % innerContour2d.PointCount].x, 0.0, innerContour2d.Points[j % innerContour2d.PointCount].y));
                break;
              case PlaneType.YZ:
                polygon.Points.Add(new Vector3(0.0, innerContour2d.Points[j % innerContour2d.PointCount].x, innerContour2d.Points[j % innerContour2d.PointCount].y));
                break;
              case PlaneType.XY:
              default:
                polygon.Points.Add(new Vector3(innerContour2d.Points[j % innerContour2d.PointCount].x, innerContour2d.Points[j % innerContour2d.PointCount].y, 0.0));
                break;
            }
          }
          for (Int32 j = outerIdxs[iNext]; j >= outerIdxs[i]; j--) {
            switch (planeType) {
              case PlaneType.XZ:
                polygon.Points.Add(new Vector3(outerContour2d.Points[j % outerContour2d.PointCount].x, 0.0, outerContour2d.Points[j % outerContour2d.PointCount].y));
                break;
              case PlaneType.YZ:
                polygon.Points.Add(new Vector3(0.0, outerContour2d.Points[j % outerContour2d.PointCount].x, outerContour2d.Points[j % outerContour2d.PointCount].y));
                break;
              case PlaneType.XY:
              default:
                polygon.Points.Add(new Vector3(outerContour2d.Points[j % outerContour2d.PointCount].x, outerContour2d.Points[j % outerContour2d.PointCount].y, 0.0));
                break;
            }
          }
          // Polygons that come out invalid are dropped, so the list can hold fewer bars than
          // break-point pairs and may be empty.
          if (polygon.IsValid) {
            solidOutlines.Add(polygon);
          }
        }
        return solidOutlines;
      } catch (Exception ex) {
        Logging.Log(this, "CreateSolidOutlines", ex, LoggingType.Error);
      }
      return null;
    }

    /// <summary>
    /// Creates the solids of the frame bar.
    /// </summary>
    /// <param name="solids">Target solids collection to add the new solids to</param>
    public virtual void CreateSolids(SolidCollList solids) {
      if (solids == null || this.profile == null) {
        throw new BaseArgumentNullException("solids");
      }
      Poly3List solidOutlines = this.CreateSolidOutlines(PlaneType.XZ);
      if (solidOutlines == null || solidOutlines.Count == 0) {
        return;
      }

      Vector3 directrix;
      // With two materials the profile depth is split in half: one half-depth sweep for the inside
      // material at depthOffset, and a second one for the outside material, shifted by half the
      // depth behind it.
      if (this.profile.MaterialIndexInside != this.profile.MaterialIndexOutside) {
        directrix = Vector3.unitY * (0.5 * this.profile.Depth);
      } else {
        directrix = Vector3.unitY * this.profile.Depth;
      }
      foreach (Poly3 polygon in solidOutlines) {
        if (this.profile.MaterialIndexInside != this.profile.MaterialIndexOutside) {
          Solid solid0 = new Torvolio.CySolid.Solid();
          solid0.Sweep(polygon, directrix, this.profile.MaterialIndexInside, this.profile.MaterialIndexInside, this.profile.MaterialIndexInside);
          solid0.Translate(0.0, this.depthOffset, 0.0);
          // Textures are aligned to the first edge of each outline, so the first two points must
          // differ.
          solid0.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(polygon.Points[0], polygon.Points[1]);

          solids.Add(solid0);

          Solid solid1 = new Solid();
          solid1.Sweep(polygon, directrix, this.profile.MaterialIndexOutside, this.profile.MaterialIndexOutside, this.profile.MaterialIndexOutside);
          solid1.Translate(0.0, this.depthOffset + 0.5 * this.profile.Depth, 0.0);
          solid1.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(polygon.Points[0], polygon.Points[1]);

          solids.Add(solid1);
        } else {
          Solid solid = new Solid();
          solid.Sweep(polygon, directrix, this.profile.MaterialIndexOutside, this.profile.MaterialIndexOutside, this.profile.MaterialIndexOutside);
          solid.Translate(0.0, this.depthOffset, 0.0);
          solid.TextureMatrixInverted = Matrix34.FromTwoPointsInvers(polygon.Points[0], polygon.Points[1]);

          solids.Add(solid);
        }
      }

      foreach (ElementBase element in this.elements) {
        // Create solids only if the element's geometry is computed, too
        if (!element.IsComputed) {
          continue;
        }
        element.CreateSolids(solids);
      }
    }

    /// <summary>
    /// Sets the profile of the frame.
    /// </summary>
    /// <param name="width">Profile's width</param>
    /// <param name="depth">Profile's depth</param>
    public void SetProfile(Double width, Double depth) {
      if (this.parent == null) {
        return;
      }
      this.profile = this.parent.SetProfile(width, depth, ref this.profileIDRef);
    }

    /// <summary>
    /// Sets the profile of the frame.
    /// </summary>
    /// <param name="newProfile">New profile</param>
    public void SetProfile(Profile newProfile) {
      if (this.parent == null) {
        return;
      }
      this.profile = this.parent.SetProfile(newProfile, ref this.profileIDRef);
    }

    /// <summary>
    /// Reconstruct the references, e.g. after cloning or deserialization.
    /// </summary>
    /// <param name="parentConstruction">Parent construction</param>
    public virtual void ReconstructReferences(Construction parentConstruction) {
      this.parent = parentConstruction;
      if (this.parent != null) {
        // An index out of range, for example -1 from a profile the parent does not contain, falls
        // back to the first profile; this needs the parent to hold at least one profile.
        if (this.profileIDRef < 0 || this.profileIDRef >= this.parent.Profiles.Count) {
          this.profile = this.parent.Profiles[0];
        } else {
          this.profile = this.parent.Profiles[this.profileIDRef];
        }
      } else {
        this.profile = null;
      }

      foreach (ElementBase element in this.elements) {
        element.ReconstructReferences(this);
      }
    }

    /// <summary>
    /// Copies the element references and the reference indices of
    /// this instance to <paramref name="destination"/>.
    /// </summary>
    /// <param name="destination">Destination instance of <see cref="FrameBase"/></param>
    private void CopyReferences(FrameBase destination) {
      destination.parent = this.parent;
      destination.depthOffset = this.depthOffset;
      destination.profile = this.profile;
      // With no profile the old index is kept as it is, so ReconstructReferences can still resolve
      // it later.
      if (this.profile == null) {
        destination.profileIDRef = this.profileIDRef;
      } else {
        // The index is recomputed against the destination parent, which is the same parent here,
        // so it matches the profile reference that was just shared.
        destination.profileIDRef = destination.parent.Profiles.IndexOfReference(destination.profile);
      }
    }
    /// <summary>
    /// Create the index of a contour with all break points.
    /// </summary>
    /// <param name="poly">2d Polygon</param>
    /// <returns>A list with all polygon's break points.</returns>
    private static List<Int32> CreateSolidOutlines_Contour(Poly2 poly) {
      // The list always starts with index 0 and ends with an index up to PointCount, so
      // consecutive pairs cover the whole closed contour.
      List<Int32> indices = new List<Int32>(5);

      indices.Add(0);
      Boolean isPrev = false;
      for (Int32 i = 0; i < poly.PointCount; i++) {
        Int32 j = (i + 1) % poly.PointCount;
        Int32 k = (j + 1) % poly.PointCount;
        // An edge parallel to an axis is a straight rectangle side, so its end point is a break
        // point; a pending curved run before it is closed first by adding its start index.
        if (Util.NearZero(poly[j].x - poly[i].x) || Util.NearZero(poly[j].y - poly[i].y)) {
          if (isPrev) {
            indices.Add(i);
          }
          // Index 0 is stored as PointCount so the closing edge keeps the list ascending, e.g. a
          // 4-point rectangle gives [0, 1, 2, 3, 4].
          indices.Add(j == 0 ? poly.PointCount : j);
          isPrev = false;
          continue;
        }
        Double dot = (poly.Points[i] - poly.Points[j]).DotProduct(poly.Points[k] - poly.Points[j]);
        // A non-negative dot product means the corner at j is 90 degrees or sharper, so a bar must
        // end there; flatter angles belong to a curve and are merged into one bar.
        if (dot > 0 || Util.NearZero(dot, 1e-12)) {
          indices.Add(j == 0 ? poly.PointCount : j);
          isPrev = false;
          continue;
        }
        isPrev = true;
      }
      // A curved run still open at the end of the loop is closed at PointCount, the wrapped
      // position of point 0.
      if (isPrev) {
        indices.Add(poly.PointCount);
      }

      return indices;
    }

    /// <summary>
    /// Resizes the shorter list to the size of the larger one.
    /// </summary>
    /// <param name="tgtList">List to adapt to the size of <paramref name="srcList"/></param>
    /// <param name="srcList">List to delete values out of</param>
    private static void CreateSolidOutlines_Resize(List<Int32> tgtList, List<Int32> srcList) {
      if (tgtList == null || srcList == null || tgtList.Count == srcList.Count) {
        return;
      }

      // Whichever list is longer loses points, whatever the parameter order; the caller depends on
      // this to shrink either list.
      List<Int32> orgList = tgtList.Count > srcList.Count ? tgtList : srcList;
      List<Int32> resList = tgtList.Count > srcList.Count ? srcList : tgtList;

      // Try to detect a point removal in the complete rectangle part.
      for (Int32 i = 0; i < resList.Count - 1; i++) {
        Int32 orgIdx = (i + 1) % resList.Count;
        Int32 diffRes = resList[orgIdx] - resList[i];
        Int32 diffOrg = orgList[orgIdx] - orgList[i];
        if (diffRes == 1 && diffOrg > 1 || diffRes > 1 && diffOrg == 1) {
          orgList.RemoveAt(i);
          return;
        }
      }
      // Without a detected removal one index is removed next to the end, so each call shrinks the
      // longer list by exactly one entry.
      orgList.RemoveAt(orgList.Count - 2);
    }
    #endregion methods
  }
}
