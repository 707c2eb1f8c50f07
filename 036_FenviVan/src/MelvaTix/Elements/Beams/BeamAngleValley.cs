/*
 * Models a beam that follows a roof edge where two roof surfaces meet, named as a valley rafter or
 * an angle rafter depending on IsValley. ComputePlacingParameter reads a roof edge and stores four
 * things: the edge line oriented upward, one plane for each adjoining surface, and the rafter
 * height of each surface as a thickness. ComputeTimberAxis uses this stored state to work out the
 * beam axis and the minimal cross-section height, and may swap the plane and thickness pairs in
 * place. CreateBasicNcNode then builds the NC beam node with its saw cuts. CreateAndInsert runs
 * this sequence for each selected edge inside one undo entry, so ComputePlacingParameter must
 * always run before the other two.
 */
using elements = FenviVan.MelvaTix.Elements;
using elementsCommon = FenviVan.MelvaTix.Elements.Common;
using elementsRoof = FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix.GeoTools;
using FenviVan.MelvaTix.Tools;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;

using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Windows.Forms;


namespace FenviVan.MelvaTix.Elements.Beams
{
  /// <summary>
  /// The element's own state goes through GetObjectData and the deserialization constructor under
  /// the keys edge, plane1, plane2, t1 and t2. These keys must stay the same in both places.
  /// </summary>
  [Serializable]
  public class BeamAngleValley : AECNcNodeElement, IBarNcBaseElement, ICloneable
  {
    #region private data

    /// <summary>
    /// Stored without the roof level height. Consumers such as GetMeasurementLineOnTop add
    /// BaseRoofShape.GetLevelZ to reach the frame of the Bough, which CreateAndInsert translates by
    /// that same level.
    /// </summary>
    private Line3 edgeCoords = new Line3();
    /// <summary>
    /// Rafter height of the first surface's crease. It stays paired with plane1, and SwapPlanes
    /// exchanges the two together.
    /// </summary>
    public double thickness1;
    public double thickness2;
    /// <summary>
    /// Built from a point on the surface found beside the edge, plus that surface's polygon normal.
    /// ComputeTimberAxis may exchange it with plane2.
    /// </summary>
    public PlanePN plane1 = new PlanePN();
    public PlanePN plane2 = new PlanePN();

    public object roofEdgeReference;

    #endregion private data

    #region constructors

    /// <summary>
    /// create a new element of this type, and assign a properties object for location and format
    /// </summary>
    /// <param name="doc">the document this element will belong to. At least, it will reference
    /// some document methods and utilities.</param>
    /// <param name="properties">if null, a default set of properties will be allocated. </param>
    public BeamAngleValley(Document doc, BeamAngleValleyProperties properties)
      : base(doc, properties, true)
    {
    }

    /// <summary>
    /// copy ctor
    /// </summary>
    /// <param name="src"></param>
    public BeamAngleValley(BeamAngleValley src)
      : base(src)
    {
      // after cloning copy all variable data members
      this.EdgeCoords.CopyValuesFrom(src.EdgeCoords);

      // A failure while copying planes is only logged. The affected plane then keeps the fresh
      // default from its field initializer, and the thicknesses below are still copied.
      try
      {
        // A plane is copied only when the source plane and its Normal both exist. Otherwise this
        // copy keeps an empty default PlanePN.
        if ((src.plane1 != null) && (src.plane1.Normal != null))
        {
          this.plane1 = new PlanePN(src.plane1);
        }
        if ((src.plane2 != null) && (src.plane2.Normal != null))
        {
          this.plane2 = new PlanePN(src.plane2);
        }
      }
      catch (Exception ex)
      {
        Logging.Log(null, ex.StackTrace, LoggingType.Error);
      }

      this.thickness1 = src.thickness1;
      this.thickness2 = src.thickness2;
    }

    /// <summary>
    /// deserialization ctor
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    public BeamAngleValley(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      // The keys and types must match those written in GetObjectData, or GetValue throws during
      // deserialization.
      this.EdgeCoords = (Line3)info.GetValue("edge", typeof(Line3));
      this.plane1 = (PlanePN)info.GetValue("plane1", typeof(PlanePN));
      this.plane2 = (PlanePN)info.GetValue("plane2", typeof(PlanePN));
      this.thickness1 = (double)info.GetValue("t1", typeof(double));
      this.thickness2 = (double)info.GetValue("t2", typeof(double));
    }

    #endregion constructors

    #region serialization

    /// <summary>
    /// Add the object data to the supplied serialization info.
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // The base data is written first. The five keys below are read back by the deserialization
      // constructor.
      base.GetObjectData(info, context);

      info.AddValue("edge", this.EdgeCoords);
      info.AddValue("plane1", this.plane1);
      info.AddValue("plane2", this.plane2);
      info.AddValue("t1", this.thickness1);
      info.AddValue("t2", this.thickness2);
    }

    #endregion serialization

    #region implementation of "ICloneable"

    #region Function [PUBLIC] object Clone()

    /// <summary>
    /// Gives the copy a new objectGuid so it becomes a distinct element. CloneUndo does not
    /// reassign the guid, so an undo copy keeps whatever the copy constructor carried over.
    /// </summary>
    public override object Clone()
    {
      object cln = new BeamAngleValley(this);
      ((BeamAngleValley)cln).objectGuid = Guid.NewGuid();
      return cln;
    }

    /// <summary>
    /// Create a new BeamAngleValley
    /// </summary>
    /// <returns></returns>
    public override object CloneUndo()
    {
      return new BeamAngleValley(this);
    }

    #endregion Function [PUBLIC] object Clone()

    #endregion implementation of "ICloneable"

    #region implementation of "IAECElement"

    #region Function [PUBLIC] string GetTypeName(TypeNameCase)

    /// <summary>
    /// The name strings are picked by IsValley. When no BeamAngleValleyProperties is attached, the
    /// generic beam strings remain. Short returns the plural form, while Full, ExShort and any
    /// other value return the singular.
    /// </summary>
    public override string GetTypeName(TypeNameCase nameCase)
    {
      String singular = ResourceHelper.GetString("strBeamAngleValley");
      String plural = ResourceHelper.GetString("strBeamAngleValleys");
      String shorter = ResourceHelper.GetString("strBeamAngleValley");

      if (this.BeamProperties != null)
      {
        if (this.BeamProperties.IsValley == false)
        {
          singular = ResourceHelper.GetString("strAngleRafter");
          plural = ResourceHelper.GetString("strAngleRafters");
          shorter = ResourceHelper.GetString("strAngleRafter");
        }
        else
        {
          singular = ResourceHelper.GetString("strValleyRafter");
          plural = ResourceHelper.GetString("strValleyRafters");
          shorter = ResourceHelper.GetString("strValleyRafter");
        }
      }

      switch (nameCase)
      {
        case TypeNameCase.Full:
          {
            return singular;
          }
        case TypeNameCase.Short:
          {
            return plural;
          }
        case TypeNameCase.ExShort:
          {
            return shorter;
          }
        default:
          return singular;
      }
    }

    #endregion Function [PUBLIC] string GetTypeName(TypeNameCase)

    #region Function [PUBLIC] void CreateBarNcBaseElementViewObject()

    /// <summary>
    /// Construct and insert this roof element's view objects of the document manager
    /// </summary>
    public void CreateBarNcBaseElementViewObject()
    {
      // The old view object is removed before the solid is rebuilt. If ConstructSolidGeometry
      // throws, the exception is logged and ViewManInsert is not reached.
      try
      {
        //remove old solid, new one will be constructed
        Document.ViewManRemove(this, true);

        this.ConstructSolidGeometry();
        Document.ViewManInsert(this, true);
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }

    #endregion Function [PUBLIC] void CreateBarNcBaseElementViewObject()

    #region Function [PUBLIC] bool HasEdits()

    /// <summary>
    /// Counts as edited as soon as this element's Bough has any child node, such as a saw cut
    /// placed under the beam.
    /// </summary>
    public bool HasEdits()
    {
      if (Bough.Clients.Count > 0)
      {
        return true;
      }
      return false;
    }

    #endregion Function [PUBLIC] bool HasEdits()

    #region Function [PUBLIC] bool RemoveEdits()

    /// <param name="bough"></param>
    /// <returns></returns>
    public bool RemoveEdits(NcNode bough)
    {
      // The check looks at this element's own Bough, while the clearing acts on the node passed
      // in. With a null argument it still returns true whenever this element has edits.
      if (!HasEdits())
      {
        return false;
      }

      if ((bough != null) && (bough.Clients.Count > 0))
      {
        bough.Clients.Clear();
      }

      return true;
    }

    #endregion Function [PUBLIC] bool RemoveEdits()

    #endregion implementation of "IAECElement"

    #region interface IBarNcBaseElement

    #region Property [PUBLIC] Tool Tool3D

    public Tool Tool3D
    {
      get
      {
        return multiTool3D;
      }
    }

    #endregion Property [PUBLIC] Tool Tool3D

    #region Property [PUBLIC] IBarNcBaseProperties IBarNcBaseProperties

    public IBarNcBaseProperties IBarNcBaseProperties
    {
      get
      {
        #region find and return element properties

        // Returns the first entry of the Properties list that is a BaseNcBeamProperties, or null
        // when none is present.
        foreach (BaseProperties props in this.Properties)
        {
          BaseNcBeamProperties beamProperties = props as BaseNcBeamProperties;
          if (beamProperties != null)
          {
            return beamProperties;
          }
        }
        return null;

        #endregion find and return element properties
      }
    }

    #endregion Property [PUBLIC] IBarNcBaseProperties IBarNcBaseProperties

    #endregion interface IBarNcBaseElement

    #region implementation of "AECNcNodeElement"

    #region Function [PUBLIC] void InitDelegates(TreeMutationReason reason)

    /// <summary>
    /// sets the tree delegates for redraw, update, undo ... of the transformed tree.
    /// </summary>
    public override void InitDelegates(TreeMutationReason reason)
    {
      #region find roof parent

      // Without a roof shape ancestor the element behaves like a plain node element and uses the
      // base delegates.
      elementsRoof.BaseRoofShape BaseRoofShape = this.FindParent(typeof(elementsRoof.BaseRoofShape)) as elementsRoof.BaseRoofShape;

      if (BaseRoofShape == null)
      {
        base.InitDelegates(reason);
        return;
      }

      #endregion find roof parent

      #region set the delegates

      if (reason == TreeMutationReason.Building3D)
      {
        base.InitDelegates(reason);
      }
      else
      {
        // Outside Building3D, undo entries, updates and update data come from this element, but
        // rebuilds go to the roof shape. This way a change rebuilds the whole roof rather than
        // just this beam.
        Tree.SetUndoEntryDelegate = this;
        Tree.SetUpdateDelegates = this;
        Tree.SetRebuildDelegates = BaseRoofShape;
        Tree.SetTransformedTreeDelegate = null;
        Tree.SetGetUpdateDataDelegate = this;
      }

      #endregion set the delegates
    }

    #endregion Function [PUBLIC] void InitDelegates(TreeMutationReason reason)

    #region Function [PUBLIC] void RebuildTree( AECElement sender, object data )

    public override void RebuildTree(AECElement sender, object data)
    {
      base.RebuildTree(sender, data);
    }

    #endregion Function [PUBLIC] void RebuildTree( AECElement sender, object data )

    #region Function [PUBLIC] object GetRebuildElement(object sender, TreeMutationReason reason)

    /// <summary>
    /// return the data object that supports embedding that object into undo entries.
    /// </summary>
    public override object GetRebuildElement(object sender, TreeMutationReason reason)
    {
      // Returns the roof shape ancestor so that rebuilds and undo snapshots cover the whole roof.
      // The base result is used only when no roof is found.
      AECElement roofElement = this.FindParent(typeof(elementsRoof.BaseRoofShape)) as AECElement;

      if (roofElement != null)
      {
        return roofElement;
      }

      return base.GetRebuildElement(sender, reason);
    }

    #endregion Function [PUBLIC] object GetRebuildElement(object sender, TreeMutationReason reason)

    #region Function [PUBLIC] RayXYZ GetMeasurementLineOnTop()

    /// <summary>
    /// Returns the ray on which the page length measurements are made.
    /// </summary>
    /// <returns></returns>
    public override RayXYZ GetMeasurementLineOnTop()
    {
      // The page is built from the Bough with eRefPageTyp.None and is used only for its size and
      // ray helpers. Three cases follow: a cut on the last page, DeepMove, or the plain centre
      // line.
      NcPage page = new NcPage(Bough, eRefPageTyp.None, true);// Calculate general rafter length without geometry features

      NcNode rafterElem = null;
      // Looks for the first child that is a valley or hip ridge cut referencing the BahnLast page.
      // Later matches are ignored.
      foreach (NcNode elem in Bough.Clients)
      {
        if (elem.Typ == Torvolio.CyNcStruct.NcNodeTypes.CNCMachineTyp.eVALLEY_CUT
        || elem.Typ == Torvolio.CyNcStruct.NcNodeTypes.CNCMachineTyp.eHIP_RIDGE_CUT)
        {
          // Only a valley or hip ridge cut child on the top page shifts the measurement ray. The
          // ray is then clipped to the edge end points projected onto it.
          if (elem.RefPageTyp == eRefPageTyp.BahnLast)
          {
            rafterElem = elem;
            break;
          }
        }
      }

      RayXYZ result = null;

      if (rafterElem != null)
      {
        // The cut's origin y moves the ray sideways from the page centre. For example, with sizeY
        // 0.12 and origin y 0.02, the ray runs at 0.08 across the page and at half its depth.
        double x = rafterElem.Matrix.Origin.y;
        result = page.GetRay(0.5 * page.sizeY + x, 0.5 * page.sizeZ);

        elementsRoof.BaseRoofShape theRoofShape = this.FindParent(typeof(elementsRoof.BaseRoofShape)) as elementsRoof.BaseRoofShape;
        if (theRoofShape != null)
        {
          Line3 aa = this.EdgeCoords.Clone() as Line3;
          if (aa != null)
          {
            // Both edge ends are lifted by the roof level so they share the frame of the Bough
            // before being projected.
            aa.p1.z += theRoofShape.GetLevelZ();
            aa.p2.z += theRoofShape.GetLevelZ();

            // Each value is the position of an edge end's perpendicular foot along the ray. After
            // sorting, the result always runs from the lower to the higher value. For example,
            // values 3 and 1 are swapped, giving a ray from the position at 1 to the position at
            // 3.
            double lamb1 = RayXYZ.GetLambdaPlumb(result, aa.p1);
            double lamb2 = RayXYZ.GetLambdaPlumb(result, aa.p2);

            if (lamb1 > lamb2)
            {
              double lambT = lamb1;
              lamb1 = lamb2;
              lamb2 = lambT;
            }

            Vector3 dir = Vector3.Normalize(result.Dir);
            result = new RayXYZ(true, (result.Org + dir * lamb1), (result.Org + dir * lamb2));
          }
        }
      }
      else if (BeamProperties.DeepMove)
      {
        // With DeepMove the centre line is replaced by the lifted edge ends dropped
        // perpendicularly onto the page's mid-depth XY plane.
        result = page.GetRay(0.5 * page.sizeY, 0.5 * page.sizeZ);

        elementsRoof.BaseRoofShape theRoofShape = this.FindParent(typeof(elementsRoof.BaseRoofShape)) as elementsRoof.BaseRoofShape;
        if (theRoofShape != null)
        {
          // plane of the mating surface, the opposing surface of which the page is based
          PlanePN aa = page.GetPlaneXY(0.5 * page.sizeZ);

          // beam line
          Line3 bb = this.EdgeCoords.Clone() as Line3;
          if (bb != null)
          {
            bb.p1.z += theRoofShape.GetLevelZ();
            bb.p2.z += theRoofShape.GetLevelZ();

            Vector3 pnt1 = GeoMath.GetPlumbPointToPlane(aa, bb.p1);
            Vector3 pnt2 = GeoMath.GetPlumbPointToPlane(aa, bb.p2);
            result = new RayXYZ(true, pnt1, pnt2);
          }
        }
      }
      else
      {
        // No cut and no DeepMove: the measurement ray is the page's centre line at half width and
        // half depth.
        result = page.GetRay(0.5 * page.sizeY, 0.5 * page.sizeZ);
      }

      return result;
    }

    #endregion Function [PUBLIC] RayXYZ GetMeasurementLineOnTop()

    #endregion implementation of "AECNcNodeElement"

    #region important class specific methods

    #region property edgeCoords

    /// <summary>
    /// edge line of the beam in global coordinates, p1 is the lower end
    /// </summary>
    public override Line3 EdgeCoords
    {
      #region Getter

      get
      {
        return this.edgeCoords;
      }

      #endregion Getter

      #region Setter

      // Replaces the reference itself. The copy constructor uses CopyValuesFrom on its own Line3
      // instead, so a copy does not share this line with its source.
      set
      {
        this.edgeCoords = value;
      }

      #endregion Setter
    }

    #endregion property edgeCoords

    #region Function [PUBLIC] bool ComputePlacingParameter(CyRoofEdge edge)

    /// <summary>
    /// Compute the coordinates that define the beam rafter, and store the results in member attributes.
    /// </summary>
    public bool ComputePlacingParameter(CyRoofEdge edge)
    {
      try
      {
        // The ray runs from the edge's own point to P2. Its z direction decides which end becomes
        // p1.
        Vector3 pnt1 = new Vector3(edge);
        Vector3 pnt2 = new Vector3(edge.P2);
        RayXYZ theRay = new RayXYZ(true, pnt1, pnt2);

        // Orients the stored edge upward, so p1 is the lower end. For a level edge (Dir.z of 0),
        // P2 comes first.
        if (theRay.Dir.z > 0)
          this.EdgeCoords = new Line3(theRay.Org, theRay.End);
        else
          this.EdgeCoords = new Line3(theRay.End, theRay.Org);

        // Both casts throw if a surface is not a Poly3. The catch below then logs the error and
        // returns false.
        Plane plane1 = ((Poly3)edge.Info.ParentSurface).GetPolygonPlane();
        Plane plane2 = ((Poly3)edge.Info.NeighbourSurface).GetPolygonPlane();

        // navigate a little inside each roof surface to find out which is what
        Vector3 sideMiddle = theRay.Org + theRay.Dir * 0.5;
        // A horizontal vector perpendicular to the edge in plan view, the edge direction rotated a
        // quarter turn. For example, Dir (1, 0, z) gives (0, 1, 0), and dir2 points the opposite
        // way.
        Vector3 dir1 = Vector3.Normalize(new Vector3(-theRay.Dir.y, theRay.Dir.x, 0.0));
        Vector3 dir2 = dir1 * -1.0;

        // Steps 2 units to each side of the point at Org + 0.5·Dir. Each stepped point is dropped
        // vertically onto one surface plane to obtain a point lying on that plane.
        Vector3 thePoint1 = sideMiddle + dir1 * 2.0;
        Vector3 thePoint2 = sideMiddle + dir2 * 2.0;

        // The plane's reference point is taken as Normal·D. Which side ends up paired with which
        // surface is not checked here; ComputeTimberAxis reorders the planes through SwapPlanes
        // when needed.
        Vector3 plan1Centre = Vector3.PiercingVertialWidthPlane(thePoint1, plane1.Normal * plane1.D, plane1.Normal);
        Vector3 plan2Centre = Vector3.PiercingVertialWidthPlane(thePoint2, plane2.Normal * plane2.D, plane2.Normal);
        this.plane1 = new PlanePN(plan1Centre, plane1.Normal.Clone() as Vector3);
        this.plane2 = new PlanePN(plan2Centre, plane2.Normal.Clone() as Vector3);

        // The thicknesses come from each surface crease's rafter height. A crease reference that
        // is not a Crease gives null, so the lookup throws and the method returns false.
        Crease parentCrease = edge.Info.ParentSurface.Crease.CreaseDataReference as Crease;
        Crease neighbourCrease = edge.Info.NeighbourSurface.Crease.CreaseDataReference as Crease;

        thickness1 = parentCrease.Rafter.Height;
        thickness2 = neighbourCrease.Rafter.Height;

        // Only TypeID 8 and 9 mark the Bough as a valley rafter. Every other value marks it as a
        // hip rafter.
        switch (edge.Info.TypeID)
        {
          case 8:
          case 9:
          {
            this.Bough.Typ = Torvolio.CyNcStruct.NcNodeTypes.AxisTyp.Timber.eVALLEYRAFTER;
            break;
          }
          default:
          {
            this.Bough.Typ = Torvolio.CyNcStruct.NcNodeTypes.AxisTyp.Timber.eHIPRAFTER;
            break;
          }
        }

        return true;
      }
      catch (Exception ex)
      {
        Logging.Log(null, ex.StackTrace, LoggingType.Error);
        return false;
      }
    }

    #endregion Function [PUBLIC] bool ComputePlacingParameter(CyRoofEdge edge)

    #region Function [PRIVAT] void SwapPlanes

    /// <summary>
    /// swaps the roof planes and the given vectors when the roof sides
    /// were found in the wrong order.
    /// </summary>
    private void SwapPlanes(ref Vector3 vec1, ref Vector3 vec2)
    {
      // Exchanges the planes, the thicknesses and the caller's two vectors together, so each plane
      // keeps its own thickness and normal direction. The change to the fields persists after
      // ComputeTimberAxis returns.
      PlanePN thePity = plane1;
      plane1 = plane2;
      plane2 = thePity;

      double theThickness = thickness1;
      thickness1 = thickness2;
      thickness2 = theThickness;

      Vector3 thePoint = vec1;
      vec1 = vec2;
      vec2 = thePoint;
    }

    #endregion Function [PRIVAT] void SwapPlanes

    #region Function [PRIVAT] RayXYZ ComputeTimberAxis()

    /// <summary>
    /// Returns the beam axis in global coordinates, or null on failure. As a side effect it writes
    /// MinThickness into the properties and may swap plane1 and plane2. The cross-section is worked
    /// in 2D, where x maps to the local y of mat and y maps to its local z, as the placement of llx
    /// and rafty in vec1 shows.
    /// </summary>
    internal RayXYZ ComputeTimberAxis()
    {
      try
      {
        BeamAngleValleyProperties beamprops = this.BeamProperties;

        // The axis length equals the edge length, measured along local x from 0 to side.
        double side = this.EdgeCoords.Length;

        // calculate crease edges direction
        Vector3 d1 = Vector3.Normalize(this.EdgeCoords.p2 - this.EdgeCoords.p1);

        // coords of the rafter
        Matrix34 mat;
        // The frame always runs from the lower end to the higher one. For a downward or level
        // edge, the ends are swapped and d1 is flipped so it points upward.
        if (d1.z > 1e-08)
        {
          mat = Matrix34.FromTwoPoints(this.EdgeCoords.p1, this.EdgeCoords.p2);
        }
        else // goes down
        {
          mat = Matrix34.FromTwoPoints(this.EdgeCoords.p2, this.EdgeCoords.p1);
          d1 *= -1;
        }

        // The inverse maps the surface normals into the timber frame. MultNormalNotNormalize keeps
        // their length, which the ray directions below rely on.
        Matrix34 mtimber = Matrix34.Invert(mat);

        Vector3 dir01 = mtimber.MultNormalNotNormalize(this.plane1.Normal);
        Vector3 dir02 = mtimber.MultNormalNotNormalize(this.plane2.Normal);

        double teiling = 0.0;
        double height1 = 0.0;
        double height2 = 0.0;

        double lang1 = 0.0;
        double lang2 = 0.0;
        double pitch1 = 0.0;
        double pitch2 = 0.0;

        double b1 = this.thickness1;
        double b2 = this.thickness2;

        // Each ray is the trace of a surface in the cross-section: direction (z, -y) is
        // perpendicular to the normal's (y, z). The first trace starts at the beam's left edge (x
        // 0) and the second at its right edge (x Width).
        RayXYZ ray1 = new RayXYZ(0.0, 0.0, dir01.z, (-dir01.y));
        RayXYZ ray2 = new RayXYZ(beamprops.Width, 0.0, (-dir02.z), dir02.y);

        Vector3 mtimberPoint = RayXYZ.InterSectionTwoRays(ray1, ray2);
        // Parallel traces give no intersection, so no axis can be placed.
        if (mtimberPoint == null)
        {
          return null;
        }

        // w is the edge's elevation angle. For example, d1 (0.6, 0, 0.8) gives a horizontal length
        // of 0.6 and w = atan2(0.8, 0.6) ≈ 53.13°.
        double opWinkel = Util.Sqrt(d1.x * d1.x + d1.y * d1.y);
        double w = Util.Atan2(d1.z, opWinkel);

        double llx = 0.0;
        double rafty = 0.0;

        bool groundMove = beamprops.GroundMove;
        bool deepMove = beamprops.DeepMove;

        if (beamprops.IsValley == true)
        {
          // For a valley, a crossing point above 0.0001 means the sides are in the wrong order.
          // The traces are mirrored and the planes swapped, and b1 and b2 are reloaded to follow
          // the swap.
          if (mtimberPoint.y > 0.0001)
          {
            ray1 = new RayXYZ(beamprops.Width, 0.0, dir01.z, (-dir01.y));
            ray2 = new RayXYZ(0.0, 0.0, (-dir02.z), dir02.y);

            mtimberPoint = RayXYZ.InterSectionTwoRays(ray1, ray2);
            this.SwapPlanes(ref dir01, ref dir02);
            b1 = this.thickness1;
            b2 = this.thickness2;
          }

          // Both thicknesses must be set for this branch.
          if (((Math.Abs(b1) > 0.001) && (Math.Abs(b2) > 0.001)))
          {
            // b/cos(pitch) is the vertical depth of a rafter of height b on a slope of that pitch.
            // Multiplying by cos(w) turns that vertical depth into the depth perpendicular to the
            // inclined edge. For example, b 0.2 at 45° gives 0.2828, and with w 30° that becomes
            // 0.2449. The larger of the two sides wins.
            pitch1 = PlanePN.Pitch(this.plane1.Normal);
            pitch2 = PlanePN.Pitch(this.plane2.Normal);

            lang1 = (b1 / Math.Cos(pitch1));
            lang2 = (b2 / Math.Cos(pitch2));

            height1 = ((lang1 * Math.Cos(w)));
            height2 = ((lang2 * Math.Cos(w)));

            teiling = Math.Max(height1, height2);
          }

          // Without ground or deep move, both traces restart at x 0 and are intersected with the
          // vertical lines at ±half width. The highest intersection, never below 0, lifts the
          // axis. For example, heights −0.05, 0.03, 0.02 and −0.01 give a rafty of 0.03.
          if (!groundMove && !deepMove)
          {
            ray1 = new RayXYZ(0.0, 0.0, dir01.z, (-dir01.y));
            ray2 = new RayXYZ(0.0, 0.0, (-dir02.z), dir02.y);

            RayXYZ ray3 = new RayXYZ((-0.5 * beamprops.Width), 0.0, 0.0, 1.0);
            RayXYZ ray4 = new RayXYZ((0.5 * beamprops.Width), 0.0, 0.0, 1.0);

            Vector3 itp1 = RayXYZ.InterSectionTwoRays(ray1, ray3);
            Vector3 itp2 = RayXYZ.InterSectionTwoRays(ray2, ray3);
            Vector3 itp3 = RayXYZ.InterSectionTwoRays(ray1, ray4);
            Vector3 itp4 = RayXYZ.InterSectionTwoRays(ray2, ray4);

            rafty = (0.0);

            if (itp1 != null)
            {
              rafty = Math.Max(rafty, itp1.y);
            }
            if (itp2 != null)
            {
              rafty = Math.Max(rafty, itp2.y);
            }
            if (itp3 != null)
            {
              rafty = Math.Max(rafty, itp3.y);
            }
            if (itp4 != null)
            {
              rafty = Math.Max(rafty, itp4.y);
            }
          }
          else
          {
            // llx shifts the axis sideways so the crossing point sits at half the width. DeepMove
            // keeps rafty at 0 and adds the crossing height to the minimal thickness, while
            // GroundMove moves the axis by −mtimberPoint.y instead.
            llx = (0.5 * beamprops.Width - mtimberPoint.x);
            if (deepMove)
            {
              rafty = 0.0;
              teiling += mtimberPoint.y;
            }
            else
            {
              rafty = -mtimberPoint.y;
            }
          }
        }
        else
        {
          // For an angle rafter, a crossing point below −0.0001 triggers the reorder. A crossing
          // near zero also triggers it when either trace has a negative 2D x direction.
          if ((mtimberPoint.y < -0.0001)
          || ((Util.NearZero(mtimberPoint.y) && (ray2.Dir.y < -0.0001)))
          || ((Util.NearZero(mtimberPoint.y) && (ray1.Dir.y < -0.0001))))
          {
            ray1 = new RayXYZ(beamprops.Width, 0.0, dir01.z, (-dir01.y));
            ray2 = new RayXYZ(0.0, 0.0, (-dir02.z), dir02.y);
            mtimberPoint = RayXYZ.InterSectionTwoRays(ray1, ray2);
            this.SwapPlanes(ref dir01, ref dir02);
            b1 = this.thickness1;
            b2 = this.thickness2;
          }

          // The sideways shift applies to both move modes, but only DeepMove also moves the axis
          // vertically, by −mtimberPoint.y.
          if (groundMove || deepMove)
          {
            llx = (0.5 * beamprops.Width - mtimberPoint.x);
          }
          if (deepMove)
          {
            rafty = -mtimberPoint.y;
          }

          // As in the valley branch, both thicknesses are tested here.
          if (((Math.Abs(b1) > 0.001) && (Math.Abs(b2) > 0.001)))
          {
            pitch1 = PlanePN.Pitch(this.plane1.Normal);
            pitch2 = PlanePN.Pitch(this.plane2.Normal);

            lang1 = (b1 / Math.Cos(pitch1));
            lang2 = (b2 / Math.Cos(pitch2));

            height1 = ((lang1 * Math.Cos(w)));
            height2 = ((lang2 * Math.Cos(w)));

            teiling = Math.Max(height1, height2);
          }

          // With no move mode, llx is still 0. Each side's depth is reduced by the height at which
          // its trace crosses the vertical line on its own side of the beam, and the larger
          // remainder becomes the minimal thickness.
          if (!(groundMove || deepMove))
          {
            ray1 = new RayXYZ(0.0, 0.0, dir01.z, (-dir01.y));
            ray2 = new RayXYZ(0.0, 0.0, (-dir02.z), dir02.y);

            RayXYZ ray3 = new RayXYZ((-0.5 * beamprops.Width + llx), 0.0, 0.0, 1.0);
            RayXYZ ray4 = new RayXYZ((0.5 * beamprops.Width + llx), 0.0, 0.0, 1.0);

            Vector3 itp1 = RayXYZ.InterSectionTwoRays(ray1, ray3);
            Vector3 itp2 = RayXYZ.InterSectionTwoRays(ray2, ray4);

            height1 = height1 - itp1.y;
            height2 = height2 - itp2.y;
            teiling = Math.Max(height1, height2);
          }
          else if (!deepMove)
          {
            // Only GroundMove reaches here. The crossing height is added to the minimal thickness
            // because the axis itself is not lifted in this mode.
            teiling = teiling + mtimberPoint.y;
          }
        }

        // Both axis ends lie on the line local x = 0 to side, offset by llx and rafty, and are
        // mapped back to global coordinates through mat.
        Vector3 vec1 = mat.MultPoint(new Vector3(0.0, llx, rafty));
        Vector3 vec2 = mat.MultPoint(new Vector3(side, llx, rafty));

        // Written on every successful run, even when only the height is wanted, as in
        // ComputeMinCrossHeigth.
        beamprops.MinThickness = teiling;

        return new RayXYZ(true, vec1, vec2);
      }
      catch (Exception ex)
      {
        Logging.Log(null, ex.StackTrace, LoggingType.Error);
        return null;
      }
    }

    #endregion Function [PRIVAT] RayXYZ ComputeTimberAxis()

    #region Function [PRIVAT] NcNode CreateBasicNcNode()

    /// <summary>
    /// Create roof pitch beams in proper orientation and placement.
    /// </summary>
    internal NcNode CreateBasicNcNode()
    {
      // Requires ComputePlacingParameter to have filled the edge, planes and thicknesses. Returns
      // null when no axis can be computed or no beam node is created.
      try
      {
        RayXYZ line = this.ComputeTimberAxis();
        if (line != null)
        {
          BeamAngleValleyProperties properties = this.BeamProperties;

          NcTree theTree = new NcTree();

          // The beam is created in a throwaway tree. CreateAndInsert later inserts it into its own
          // tree through InsertBough.
          NcNode beam = theTree.Root.CreateBeamNode(true, properties.Name, line, eAxisPosture.Height, properties.Width,
            properties.Height, 0.0, 0);

          if (beam != null)
          {
            // Attributes and node type come from the properties' Bough, which
            // ComputePlacingParameter set to a valley or hip rafter type.
            beam.Attributes.CopyValuesFrom(properties.Bough.Attributes);
            beam.Typ = properties.Bough.Typ;

            // there the groove by the end of the raft is milled
            if (!properties.DeepMove)
            {
              Vector3 tistroni = line.Org;
              CncSaws.CNC_PlaceSawValleyHipRidge(beam, tistroni, this.plane1, this.plane2);
            }

            if (properties.BotGroove)
            {
              // The groove reference point lies 0.2 along the first page and at the bottom of its
              // depth (−half of sizeZ).
              NcPage aBeam0 = new NcPage(beam, eRefPageTyp.BahnFirst);
              Vector3 gelenkpunkt = aBeam0.matrix.MultPoint(new Vector3(0.2, 0.0, -0.5 * aBeam0.sizeZ));

              // compute two planes to suit the slope of both roof surfaces
              PlanePN plan1 = this.plane1.Clone() as PlanePN;
              PlanePN plan2 = this.plane2.Clone() as PlanePN;
              // Each surface plane is displaced by its own negative rafter height, so the groove
              // follows planes offset from the roof surfaces by the thickness of their rafters.
              plan1.InParallelDisplace(-thickness1);
              plan2.InParallelDisplace(-thickness2);

              CncSaws.CNC_PlaceSawValleyHipRidge(beam, gelenkpunkt, plan1, plan2);
            }
            return beam;
          }
        }
        return null;
      }
      catch (Exception ex)
      {
        Logging.Log(null, ex.StackTrace, LoggingType.Error);
        return null;
      }
    }

    #endregion Function [PRIVAT] NcNode CreateBasicNcNode()

    #region Function [PUBLIC] GetNcNode( CyRoofEdge edge )

    /// <param name="edge"></param>
    /// <returns></returns>
    public NcNode GetNcNode(CyRoofEdge edge)
    {
      // Returns null when placing fails, without trying to build the node.
      bool b = this.ComputePlacingParameter(edge);
      return (b) ? this.CreateBasicNcNode() :
      null;
    }

    #endregion Function [PUBLIC] GetNcNode( CyRoofEdge edge )

    #region Function [PUBLIC] void ComputeMinCrossHeigth()

    /// <summary>
    /// Compute the minimal cross section height of the beam.
    /// </summary>
    public void ComputeMinCrossHeigth()
    {
      // Runs only for its side effect of writing BeamProperties.MinThickness. The returned axis is
      // discarded.
      this.ComputeTimberAxis();
    }

    #endregion Function [PUBLIC] void ComputeMinCrossHeigth()

    #region Function [PUBLIC] void CreateAndInsert()

    /// <summary>
    /// The caller's properties change only after the dialog succeeds, when the last beam's values
    /// are copied back. Any error is logged, and the view managers are re-enabled if this method
    /// disabled them.
    /// </summary>
    public static void CreateAndInsert(ToolMulti3D theTool, BeamAngleValleyProperties properties,
      List<CyRoofEdge> edgeList)
    {
      Document doc = theTool.Document;

      // there is high potential to interfere with event handlers during document updates. Disable these.
      bool disabled = false;

      try
      {
        BFoil foilRef = theTool.FoilRef;
        String undoText = theTool.UndoTextRef;

        // Works on a clone so that dialog edits and name changes do not reach the caller's object
        // before the run succeeds.
        BeamAngleValleyProperties beamProperties = properties.Clone() as BeamAngleValleyProperties;
        if (beamProperties == null)
        {
          return;
        }

        if (beamProperties.IsValley == false)
        {
          beamProperties.Bough.Name = ResourceHelper.GetString("strAngleRafter");
        }
        else
        {
          beamProperties.Bough.Name = ResourceHelper.GetString("strValleyRafter");
        }

        // An empty list throws here. The outer catch logs it and nothing is created.
        CyRoofEdge first = edgeList[0];
        // The roof is found from the first edge only, through its parent surface's Tag. Every edge
        // in the list is assumed to belong to this roof.
        elementsRoof.BaseRoofShape aRoof = (((Poly3W)first.Info.ParentSurface).Tag as
          elementsRoof.BaseRoofSurface).FindParent(typeof(elementsRoof.BaseRoofShape)) as elementsRoof.BaseRoofShape;

        if (aRoof == null)
        {
          throw new Exception("no parent roof was found");
        }

        // Dialog shown just once for the test beam
        BeamAngleValley testBeam = new BeamAngleValley(doc, beamProperties);
        if (testBeam != null)
        {
          // The test beam is placed on the first edge only so the dialog can show values for a
          // real edge.
          testBeam.ComputePlacingParameter(first);

          // Cancelling the dialog leaves the document, the undo history and the caller's
          // properties untouched.
          if (DialogResult.OK == testBeam.ShowDialog(Torvolio.CyCore.Application.MDIParent as IWin32Window))
          {
            // create undo entry
            elementsCommon.TreeUndoEntry undoEntry = new elementsCommon.TreeUndoEntry(doc, UndoManager.UndoType.Undo, undoText);
            // The undo entry snapshots the whole roof before any rafter is added, so one undo step
            // reverts the entire run.
            undoEntry.AddUndoElement(aRoof); // create undo entry for Parent element
            undoEntry.CloseEntry();

            // disable view manager entries during several updates of actions
            disabled = elementsCommon.BatiUtils.GetDisableAllViewMans(doc);

            // remove roof since we add new children
            aRoof.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);

            // Create objects from the edges in a loop
            foreach (CyRoofEdge polyline in edgeList)
            {
              // A failing edge is logged as a warning and skipped, and the remaining edges are
              // still processed.
              try // resume on errors during looped activities
              {
                beamProperties.Bough.Tag = null; // bough is reused, removing retained parent
                // Each edge gets its own beam with a fresh clone of the dialogged properties, so
                // no two beams share a properties object.
                testBeam = new BeamAngleValley(doc, beamProperties.Clone() as BeamAngleValleyProperties);
                testBeam.ComputePlacingParameter(polyline);

                // GetNcNode runs ComputePlacingParameter for this edge again, then builds the
                // node. A null result skips the edge.
                NcNode NcRoot = testBeam.GetNcNode(polyline);

                if (NcRoot != null)
                {
                  NcTree theTree = new NcTree();
                  testBeam.Bough = theTree.Root.InsertBough(NcRoot);

                  // add translation to allow coordinates in building coordinates
                  testBeam.Bough.Movements.Add(new NcMovementTranslation(new Vector3(0.0, 0.0, aRoof.GetLevelZ())));

                  // Walks from the edge's surface up to its crease and then to the section. The
                  // new beam becomes a child of that section.
                  AECElement seg = ((Poly3W)polyline.Info.ParentSurface).Tag as elementsRoof.BaseRoofSurface;
                  seg = seg.FindParent(typeof(elementsRoof.BaseRoofCrease)) as
                    elementsRoof.BaseRoofCrease;
                  elementsRoof.BaseRoofSection section = seg.FindParent(typeof(elementsRoof.BaseRoofSection)) as
                    elementsRoof.BaseRoofSection;

                  // may throw a warning if no rafter is inserted because of an error with the geometry
                  section.AddChildElement(testBeam, false);
                }
              }
              catch (Exception insideException)
              {
                Logging.Log(null, insideException.StackTrace, LoggingType.Warning);
              }
            }

            // The solid geometry is rebuilt while the roof is out of the document, then the roof
            // is inserted again on its original foil.
            bool hasMemberElements = elementsCommon.RoofUtils.AskTimberDetailsRestrict(aRoof);
            aRoof.ConstructSolidGeometryEx(true, hasMemberElements, true);

            // now roof data are repaired, the roof can re-emerge
            aRoof.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foilRef, true);

            // store and remember the dialogged properties into the parameter of the run.
            properties.CopyValuesFrom(testBeam.BeamProperties);
          } // if DialogResult.OK
        } // if testBeam != null
      }
      catch (Exception ex)
      {
        Logging.Log(null, ex.StackTrace, LoggingType.Error);
      }
      finally
      {
        // Only re-enables the view managers when this call disabled them, so a setting that was
        // already off stays off.
        if (disabled)
        {
          doc.EnableAllViewMans(true);
        }
      }
    }

    #endregion Function [PUBLIC] void CreateAndInsert()

    #endregion important class specific methods

    #region transform and update data members and geometry

    #region Function [PUBLIC] void UpdateModified( BaseObjectEventArgs eventArgs )

    /// <summary>
    /// called by the run-time roof event handler
    /// </summary>
    /// <param name="eventArgs"></param>
    public override void UpdateModified(BaseObjectEventArgs eventArgs)
    {
      // A Modified event on a beam inside a roof replaces the whole roof in the document. A beam
      // without a roof rebuilds only its own solid. The base handler runs in both cases.
      try
      {
        #region Case modified by roof updates. This is the normal case during editing roofes.

        if (eventArgs.Description == BaseObjectEventDescription.Modified)
        {
          elementsRoof.BaseRoofShape theTopLevelRoof = null;
          theTopLevelRoof = this.FindParent(typeof(elementsRoof.BaseRoofShape)) as elementsRoof.BaseRoofShape;

          if (theTopLevelRoof != null)
          {
            theTopLevelRoof.ReplaceRoofInDocument(false, null);
          }
          else
          {
            this.ConstructSolidGeometry();
          }
        }

        #endregion

        base.UpdateModified(eventArgs);
      }
      catch (Exception ex)
      {
        Logging.Log(null, ex.StackTrace, LoggingType.Error);
      }
    }

    #endregion Function [PUBLIC] void UpdateModified( BaseObjectEventArgs eventArgs )

    #region Function [PUBLIC] void TransformCoordinates( Matrix4 relTrans )

    /// <summary>
    /// the element has transformed. Transform the members that describe locations in space.
    /// </summary>
    public override void TransformCoordinates(Matrix4 relTrans)
    {
      // The base transform runs first. Then the edge line is transformed in place and both planes
      // are mapped by the 3×4 part of the relative matrix.
      base.TransformCoordinates(relTrans);

      try
      {
        // transform the locations by the relative transformation
        this.edgeCoords.Transform(relTrans);

        Matrix34 R = relTrans.GetMatrix34();
        this.plane1 = this.plane1 * R;
        this.plane2 = this.plane2 * R;
      }
      catch (Exception ex)
      {
        Logging.Log(null, ex.StackTrace, LoggingType.Error);
      }
    }

    #endregion Function [PUBLIC] void TransformCoordinates( Matrix4 relTrans )

    #endregion transform and update data members and geometry

    #region overriden properties

    #region Property [PUBLIC] BeamAngleValleyProperties BeamProperties

    /// <summary>
    /// Returns the first BeamAngleValleyProperties in the Properties list, or null. The
    /// cross-section and texture getters below dereference it without a null check, so they need
    /// such properties attached.
    /// </summary>
    public BeamAngleValleyProperties BeamProperties
    {
      get
      {
        foreach (BaseProperties props in this.Properties)
        {
          BeamAngleValleyProperties theProperties = props as BeamAngleValleyProperties;
          if (theProperties != null)
          {
            return theProperties;
          }
        }
        return null;
      }
    }

    #endregion Property [PUBLIC] BeamAngleValleyProperties BeamProperties

    #region Property [PUBLIC] eBeamDrawingType BeamDrawingType

    public override eBeamDrawingType BeamDrawingType
    {
      get
      {
        return eBeamDrawingType.eBeamAngleValley;
      }
    }

    #endregion Property [PUBLIC] eBeamDrawingType BeamDrawingType

    #region Property [PUBLIC] double CrossSectionHeight

    public override double CrossSectionHeight
    {
      get
      {
        return this.BeamProperties.Height;
      }
    }

    #endregion Property [PUBLIC] double CrossSectionHeight

    #region Property [PUBLIC] double CrossSectionWidth

    public override double CrossSectionWidth
    {
      get
      {
        return this.BeamProperties.Width;
      }
    }

    #endregion Property [PUBLIC] double CrossSectionWidth

    #region Property [PUBLIC] Transform3D TextureTransform

    public override Transform3D TextureTransform
    {
      get
      {
        return this.BeamProperties.TextureTransform;
      }
    }

    #endregion Property [PUBLIC] Transform3D TextureTransform

    #region Property [PUBLIC] bool Exclude

    /// <summary>
    /// Returns true unless the parent chain BaseBeamArea, then BaseRoofSurface, then section, then
    /// roof shape is complete and that roof's IsFreeTimberWork is true. Any missing link yields
    /// true.
    /// </summary>
    public override bool Exclude
    {
      get
      {
        elementsRoof.BaseRoofShape theBaseRoofShape = null;
        BaseBeamArea parentBeamArea = this.Parent as BaseBeamArea;
        if (parentBeamArea != null)
        {
          elementsRoof.BaseRoofSurface sectionSegment = parentBeamArea.Parent as elementsRoof.BaseRoofSurface;
          theBaseRoofShape = sectionSegment?.ParentSectionElement?.ParentRoofShape;
        }
        return (theBaseRoofShape?.ShapeProps.IsFreeTimberWork != true);
      }
    }

    #endregion Property [PUBLIC] bool Exclude

    #endregion overriden properties
  }
}
