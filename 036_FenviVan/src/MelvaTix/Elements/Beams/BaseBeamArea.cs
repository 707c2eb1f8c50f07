/*
 * Turns a BeamDivideProperties set into beam child elements and a schematic outline for the plan
 * view. GetBeams asks the divider for beam axes and builds one beam per axis; when the area sits
 * under a roof crease, the axes are clipped against that crease's surfaces. RebuildTree puts those
 * beams in as children and then calls ConstructSolidGeometry. ConstructSolidGeometry rebuilds the
 * cached polygons frontPoly, borderPolyList and symbolPolyList in global coordinates. Under a
 * crease it first resets the area's own matrix to the crease frame. Insert2DRep draws the cached
 * polygons, and Move and Transform keep them in step with the element between rebuilds.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using FenviVan.MelvaTix.Elements.BeamTools;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof;
using System.Drawing;
using System.Runtime.Serialization;
using FenviVan.MelvaTix.GeoTools;
using FenviVan.MelvaTix.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

namespace FenviVan.MelvaTix.Elements.Beams
{
  [Serializable]
  public class BaseBeamArea : AECElement, IAECTreeElement, ISerializable, ICloneable
  {
    public ToolMulti3D multiTool3D;
    /// <summary>
    /// Vertical rectangle at local y = 0 spanning the beam height between startpos and endpos, in
    /// global coordinates; rebuilt by ConstructSolidGeometry and drawn in top view in place of any
    /// border polygon that stands vertical.
    /// </summary>
    public Poly3 frontPoly;
    /// <summary>
    /// Area outlines in global coordinates: one rectangle without a crease, or the pieces of the
    /// crease's roof surfaces inside the start/end strip.
    /// </summary>
    public Poly3List borderPolyList = new Poly3List();
    /// <summary>
    /// Open polylines, each a line with angled ends, drawn gray in top view; cleared on each
    /// rebuild and filled only when the area is wide and long enough.
    /// </summary>
    public Poly3List symbolPolyList = new Poly3List();
    /// <summary>
    /// Scene node released in Dispose; Move shifts its 3D lines directly instead of rebuilding
    /// them.
    /// </summary>
    protected ISceneNode visuContainer;
    /// <summary>
    /// Blue material created once on the first ConstructSolidGeometry call and registered in
    /// visualizationMaterials; later rebuilds reuse it.
    /// </summary>
    protected IMaterial areaMaterial;

    /// <summary>
    /// How an area is inserted: insert_divide and insert_equal are the sub types of its divide
    /// properties (variable or equal spacing); roof_auto_placed is the manual-status flag of an
    /// area placed by the automatic roof structure (ComponentManuelFlags.roofAutoPlaced):
    /// 036_FenviVan/src/MelvaTix/IxreTia/RoofStructureAutomatic.cs ORs it into the divide properties' ManuelStatus
    /// (aBeamPlaceSettings, hallPurlinPlaceSettings) and tests those areas with IsManuel(ComponentManuelFlags.roofAutoPlaced).
    /// </summary>
    public enum InsertFlags
    {
      insert_divide = 0,
      insert_equal = 1,
      roof_auto_placed = (int)ComponentManuelFlags.roofAutoPlaced
    }

    /// <summary>
    /// The properties go into objectProps, where DivideProperties finds them. trans becomes the
    /// area frame, but under a crease ConstructSolidGeometry replaces it.
    /// </summary>
    public BaseBeamArea(Document doc, BeamDivideProperties properties, Matrix34 trans)
      : base(doc)
    {
      objectProps.Add(properties);
      Transformation.Matrix = new Matrix4(trans);
    }

    public BaseBeamArea(BaseBeamArea src)
      : base(src)
    {
      // Each cached polygon is taken from the source only when present; otherwise the copy keeps
      // its empty initialized lists or a null frontPoly. visuContainer, areaMaterial and
      // multiTool3D are not carried over.
      if (src.borderPolyList != null)
      {
        borderPolyList = src.borderPolyList.Clone() as Poly3List;
      }
      if (src.frontPoly != null)
      {
        frontPoly = src.frontPoly.Clone() as Poly3;
      }
      if (src.symbolPolyList != null)
      {
        symbolPolyList = src.symbolPolyList.Clone() as Poly3List;
      }
    }

    /// <summary>
    /// Only base data is read; the polygon fields are not serialized, so they stay empty or null
    /// until ConstructSolidGeometry runs.
    /// </summary>
    public BaseBeamArea(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    }

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
    }

    public override object Clone()
    {
      // A fresh Guid keeps the clone from sharing identity with the source element.
      return new BaseBeamArea(this) { objectGuid = Guid.NewGuid() };
    }

    public override object CloneUndo()
    {
      return CloneWithChildren(null, true, null, true) as BaseBeamArea;
    }

    protected override void Dispose(bool disposing)
    {
      try
      {
        // LockDispose is cleared before disposal so the scene manager releases the node;
        // base.Dispose runs in finally even if this throws.
        if (disposing && visuContainer != null)
        {
          visuContainer.LockDispose = false;
          SceneManager.DisposeSceneNode(visuContainer);
          visuContainer = null;
        }
      }
      finally
      {
        base.Dispose(disposing);
      }
    }

    /// <summary>
    /// Starts from zero, so the status ends up holding only the given flag and any earlier flags
    /// are cleared. If DivideProperties is null the exception is swallowed and nothing changes.
    /// </summary>
    public void SetManuel(ComponentManuelFlags flag)
    {
      try
      {
        int val = 0;
        FlagSet.SetFlag(ref val, (int)flag);
        DivideProperties.ManuelStatus = val;
      }
      catch
      { }
    }

    public virtual void RebuildTree(AECElement sender, object data)
    {
      try
      {
        // Re-links the area into its parent's child list when the parent does not yet hold it, so
        // a rebuild also repairs that link.
        var parent = Parent as AECElement;
        if (parent != null && !parent.Children.Contains(this))
        {
          parent.AddChildElement(this, false);
        }

        // Beams are regenerated only when neither AreaNetPolyAdaptAll nor DividePosAdaptAll is set
        // in the manual status; otherwise the existing children stay untouched.
        if (!(FlagSet.AnyFlagsSet(DivideProperties.ManuelStatus, (int)ComponentManuelFlags.AreaNetPolyAdaptAll)
          || FlagSet.AnyFlagsSet(DivideProperties.ManuelStatus, (int)ComponentManuelFlags.DividePosAdaptAll)))
        {
          // Old children are removed before the new beams are added so that regenerated beams
          // never duplicate the previous ones.
          var beamList = GetBeams();
          // GetBeams returns null after a logged exception; in that case the old children are kept
          // rather than removed.
          if (beamList != null)
          {
            RemoveChildren();
            foreach (var beam in beamList)
            {
              AECElement child = (AECElement)beam;
              AddChildElement(child, false);
            }
          }
        }
        // Geometry is rebuilt whether or not the beams were regenerated.
        ConstructSolidGeometry();
      }
      catch (Exception ex)
      {
        // Only the stack trace is logged; the exception is not rethrown.
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }

    protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
    {
      base.OnBaseObjectNotification(eventArgs);
    }

    public override void RemoveBough(AECElement treeElement, Document.UndoMode undoMode)
    {
      base.RemoveBough(treeElement, undoMode);
    }

    public override void UpdateModified(BaseObjectEventArgs eventArgs)
    {
      try
      {
        base.UpdateModified(eventArgs);

        var eventDescr = eventArgs.Description;
        if (eventDescr != BaseObjectEventDescription.NoNotifiation)
        {
          if (eventDescr == BaseObjectEventDescription.PropertyChanged)
          {
            // A non-reactive property change sent by a beam area marks the enclosing extended roof
            // shape as free timber work.
            if (!eventArgs.Reactive && eventArgs.Sender is BaseBeamArea)
            {
              var roof = FindParent(typeof(BaseRoofShapeEx)) as BaseRoofShapeEx;
              if (roof != null)
              {
                roof.ShapeProps.IsFreeTimberWork = true;
              }
            }
          }
        }
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }

    public override object GetUpdateData(TreeMutationReason reason)
    {
      // Returning null on a transformation means no update data is passed on for a plain move or
      // transform.
      if (reason == TreeMutationReason.Transformation)
      {
        return null;
      }
      else
      {
        return this;
      }
    }

    public override void InitDelegates(TreeMutationReason reason)
    {
      // Under a crease, undo entries come from this area, and update and rebuild go to the
      // enclosing roof shape on Update, or to the crease otherwise. Undo, and areas outside a
      // crease, use the base setup.
      var crease = FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
      if (crease != null)
      {
        if (reason != TreeMutationReason.Undo)
        {
          if (reason == TreeMutationReason.Update)
          {
            var shape = crease.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
            Tree.SetUndoEntryDelegate = this;
            if (shape != null)
            {
              Tree.SetUpdateDelegates = shape;
              Tree.SetRebuildDelegates = shape;
            }
            else
            {
              Tree.SetUpdateDelegates = crease;
              Tree.SetRebuildDelegates = crease;
            }
            Tree.SetTransformedTreeDelegate = null;
            Tree.SetGetUpdateDataDelegate = this;
          }
          else
          {
            Tree.SetUndoEntryDelegate = this;
            Tree.SetUpdateDelegates = crease;
            Tree.SetRebuildDelegates = crease;
            Tree.SetTransformedTreeDelegate = null;
            Tree.SetGetUpdateDataDelegate = this;
          }
        }
        else
        {
          base.InitDelegates(reason);
        }
      }
      else
      {
        base.InitDelegates(reason);
      }
    }

    public override bool IsMutableBy(Modifications modification)
    {
      // Transform is the only modification this area accepts; any set containing it returns true.
      if (FlagSet.AnyFlagsSet(modification, Modifications.Transform))
      {
        return true;
      }
      return false;
    }

    public override void OnReconstructSolidGeometry()
    {
      base.OnReconstructSolidGeometry();
      var crease = FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
      // The pattern is false for a null crease, so the area rebuilds itself only when no crease
      // encloses it.
      if (!(crease is BaseRoofCrease))
      {
        ConstructSolidGeometry();
      }
    }

    public override int AddChildElement(IAECElement childElement, bool undoRedo)
    {
      // Each added beam builds its own solid right away, unless this area is a group object.
      int index = base.AddChildElement(childElement, undoRedo);
      var beam = childElement as AECNcNodeElement;
      if (beam != null)
      {
        if (!IsGroupObject)
        {
          beam.ConstructSolidGeometry();
        }
      }
      return index;
    }

    public AECElementList GetBeams()
    {
      try
      {
        AECElementList beamList = new AECElementList();
        // divider is the live object held by the divide properties, so the mBeamRotX written below
        // stays on the properties after this call.
        ParamFieldDivider divider = DivideProperties.Divider;

        // Shared beam defaults come from the application's base properties; a free-timber default
        // set is used when none is registered.
        BaseNcBeamProperties beamProps = (BaseNcBeamProperties)Application.BaseProps.FindBaseProperties(typeof(BaseNcBeamProperties), 0);
        if (beamProps == null)
        {
          beamProps = new BaseNcBeamProperties(typeof(BaseNcBeam), eNcBeamTypes.FreeTimber, true);
        }

        Matrix34 areamatrix = Transformation.Matrix.GetMatrix34();
        Matrix34 transMat = new Matrix34();
        Poly3List roofPolyList = new Poly3List();

        bool isRoofCreaseVar = false;
        var roofCrease = FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
        if (roofCrease != null)
        {
          // Roof surfaces are brought into area-local coordinates, matching the frame in which the
          // divider lays its axes.
          Matrix34 invareamatrix = Matrix34.Invert(areamatrix);
          var surfaceList = roofCrease.FindRoofSurfaces(false);
          foreach (IBaseObject surface in surfaceList)
          {
            CyRoofSurface roofsurface = ((BaseRoofSurface)surface).GetRoofSurface(invareamatrix);
            if (roofsurface != null)
            {
              roofPolyList.Add(roofsurface);
            }
          }
          // isRoofCreaseVar is true only when the crease actually has roof surfaces.
          isRoofCreaseVar = surfaceList.Count > 0;

          if (roofCrease.CreaseMatrix == null)
          {
            roofCrease.UpdateCreaseMatrix();
          }

          Vector3 roofYAxis = roofCrease.CreaseMatrix.MultNormalNotNormalize(new Vector3(0.0, 1.0, 0.0));
          // Wall direction in the area plane from the divider angle: angle 0 gives (0, 1, 0), the
          // local Y axis.
          Vector3 wallAxis = new Vector3(Math.Sin(divider.mAngleZ), Math.Cos(divider.mAngleZ), 0.0);
          Vector3 wallDirGlobal = areamatrix.MultNormalNotNormalize(wallAxis);

          // Tilt is only recomputed when the wall direction is not parallel or antiparallel to the
          // crease's Y axis, with a tolerance of 1E-05 on |dot| − 1.
          if (Util.Abs(Util.Abs(Vector3.DotProduct(Vector3.Normalize(wallDirGlobal), roofYAxis)) - 1.0) > 1E-05)
          {
            Matrix34 mat_ = Matrix34.FromTwoPoints(areamatrix.Origin, areamatrix.Origin + wallDirGlobal);
            Vector3 roofYAxisGlobal = mat_.MultNormalNotNormalize(new Vector3(0.0, 1.0, 0.0));
            // The Y axis of a frame built along the wall direction, taken back into area
            // coordinates; its z part gives the slope.
            Vector3 roofYAxisLocal = invareamatrix.MultNormalNotNormalize(roofYAxisGlobal);

            if(Util.Abs(roofYAxisLocal.z) > 1E-05)
            {
              double dist = Math.Sqrt(Util.Sqr(roofYAxisLocal.x) + Util.Sqr(roofYAxisLocal.y));
              // The tilt is the elevation of that axis: for a local axis (0.707, 0, 0.707), dist =
              // 0.707 and atan2 gives π/4.
              divider.mBeamRotX = Util.Atan2(roofYAxisLocal.z, dist);
            }
            else
            {
              divider.mBeamRotX = 0.0;
            }
          }
        }

        var beamAxis = divider.GetBeamAxisList(transMat, roofPolyList);
        foreach (Line3 axis in beamAxis)
        {
          BaseNcBeamProperties currBeamProps = beamProps.Clone() as BaseNcBeamProperties;
          // A Vector3 tag on an axis's first point overrides the beam cross section: its y is the
          // width and its z the height.
          Vector3 liveLoad = axis.p1.Tag as Vector3;
          if (liveLoad != null)
          {
            currBeamProps.Width = liveLoad.y;
            currBeamProps.Height = liveLoad.z;
          }

          currBeamProps.AxisPosture = eAxisPosture.PositivX;
          // The axis runs in area-local coordinates; combining it with the area matrix places the
          // beam in the document.
          Matrix34 beamPos = Matrix34.FromTwoPoints(axis.p1, axis.p2) * areamatrix;
          BaseNcBeam beam = null;

          // A hall purlin area lays hall purlins, which the roof structure takes as its children.
          if (this is BeamCouplingPurlinArea)
          {
            beam = new BeamCouplingPurlin(Document, beamPos, axis.Length, currBeamProps);
          }
          else if (isRoofCreaseVar)
          {
            if (roofCrease == null)
            {
              beam = new BeamRafter(Document, beamPos, axis.Length, currBeamProps);
            }
            else
            {
              beam = roofCrease.CreateRafter(Document, beamPos, axis.Length, currBeamProps);
            }
          }
          else
          {
            beam = new BaseNcBeam(Document, beamPos, axis.Length, currBeamProps);
          }
          beamList.Add(beam);
        }
        return beamList;
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return null;
      }
    }

    /// <summary>
    /// Draws only in top view. Polygons with a vertical plane (|normal.z| &lt; 1E-05) would
    /// collapse to a line, so frontPoly is drawn instead of them.
    /// </summary>
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      if (viewMan != null)
      {
        if (viewMan is ViewManTopView && borderPolyList != null)
        {
          bool symbolsDrawn = false;
          for (int i = 0; i < borderPolyList.Count; i++)
          {
            Poly3 border = borderPolyList[i];
            if(Util.Abs(border.GetPolygonPlane().Normal.z) < 1E-05)
            {
              viewMan.InsertPoly3Ex(this, new Poly3Ex(frontPoly), new LineProperties(), new HatchFillProperties(), V2DObjectBehaviorFlags.PolyHatchLines);
            }
            else
            {
              viewMan.InsertPoly3Ex(this, new Poly3Ex(border), new LineProperties(), new HatchFillProperties(), V2DObjectBehaviorFlags.PolyHatchLines);
              // The symbol polylines belong to the whole area and are drawn only once, with the
              // first non-vertical border polygon.
              if (!symbolsDrawn)
              {
                symbolsDrawn = true;
                LineProperties grayLines = new LineProperties();
                grayLines.LineColor = Color.DarkGray;
                grayLines.Width = 0.5f;
                foreach (Poly3 border_ in symbolPolyList)
                {
                  // Points are joined pairwise without a closing segment, so each symbol stays an
                  // open polyline.
                  for (int j = 0; j < border_.Points.Count - 1; j++)
                  {
                    viewMan.InsertLineSegment(this, border_.Points[j], border_.Points[j + 1], grayLines, V2DObjectBehaviorFlags.PolyHatchLines);
                  }
                }
              }
            }
          }
        }
      }
    }

    public override void Insert3DRep(ViewMan3D viewMan)
    {
    }

    public override ISceneNode GetVisualizationObject()
    {
      var visuObject = base.GetVisualizationObject();
      if (visuObject != null)
      {
        visuObject.Transparent = true;
      }
      return visuObject;
    }

    public override void Move(Vector3 translation, bool createUndoEntry)
    {
      // In a group, the cached polygons and scene lines are not shifted, but base.Move always
      // runs.
      if (!IsGroupObject)
      {
        foreach (var poly in borderPolyList)
        {
          poly.Translate(translation);
        }
        frontPoly?.Translate(translation);
        symbolPolyList.Translate(translation);
        if (visuContainer != null)
        {
          foreach (ColoredLine3 coloredLine in visuContainer.Lines3D)
          {
            coloredLine.Line.p1.Translate(translation);
            coloredLine.Line.p2.Translate(translation);
          }
        }
      }
      base.Move(translation, createUndoEntry);
    }

    public override void Transform(Matrix4 matrix, bool createUndoEntry)
    {
      // Cached polygons are transformed along with the element, so the plan view follows without a
      // rebuild.
      foreach (var poly in borderPolyList)
      {
        poly.Transform(matrix);
      }
      frontPoly?.Transform(matrix);
      symbolPolyList.Transform(matrix);
      base.Transform(matrix, createUndoEntry);
    }

    /// <summary>
    /// Returns the crease's global frame. For a trapezoidal dormer crease, the frame is turned so
    /// that its local Y runs across the dormer's bottom edge; ConstructSolidGeometry adjusts its
    /// frame the same way. Any exception is logged and null is returned.
    /// </summary>
    internal static Matrix34 GetCreaseMatrix(BaseRoofCrease crease)
    {
      try
      {

      Matrix34 localMatrix = crease.GetGlobalMatrix();

      if(crease.CreaseProperties.Data.CreaseReference is CyDormerCreaseTrapezoidal)
      {
        BaseObjectCollList childSurfaceList = crease.FindChildren(typeof(BaseRoofSurface), false);
        if (childSurfaceList != null)
        {
          Matrix34 invLocalMatrix = Matrix34.Invert(localMatrix);

          // The bottom edge is taken from the first child roof surface.
          CyRoofEdge bottomEdge = (childSurfaceList[0] as BaseRoofSurface).RoofSurface.FindEdge(4);
          if ((Vector3)bottomEdge != null)
          {
            double fussBodenZ = ((AECRoofElement)(crease.FindParent(typeof(BaseRoofShape)) as BaseRoofShape)).GetLevelZ();
            Line3 bottomLineGlobal_ = new Line3((Vector3)bottomEdge, bottomEdge.P2);
            // The edge is ordered from its lower to its higher end, so the derived direction
            // points uphill.
            if (bottomEdge.P2.z < ((Vector3)bottomEdge).z)
            {
              bottomLineGlobal_ = new Line3(bottomEdge.P2, (Vector3)bottomEdge);
            }

            // Edge heights are raised by the roof shape's level Z before conversion into the
            // crease frame.
            bottomLineGlobal_.Translate(0.0, 0.0, fussBodenZ);

            RayXYZ bottomLineLocal = new RayXYZ(true, bottomLineGlobal_.p1, bottomLineGlobal_.p2);
            bottomLineLocal = RayXYZ.TransCoordinates(bottomLineLocal, invLocalMatrix);
            // Rotating the edge direction (dx, dy) by 90° in XY to (−dy, dx) gives the wall axis;
            // a frame built from it is prepended to the crease frame.
            RayXYZ localWallAxis = new RayXYZ(false, bottomLineLocal.Org, new Vector3(-bottomLineLocal.Dir.y, bottomLineLocal.Dir.x, 0));

            localMatrix = Matrix34.FromTwoPoints(localWallAxis.Org, localWallAxis.End) * localMatrix;
          }           
        }
      }
      return localMatrix;

      }
      catch (Exception ex)
      {
        Logging.Log(null, ex.StackTrace, LoggingType.Error);
        return null;
      }
    }

    public override void ConstructSolidGeometry()
    {
      try
      {
        if (visualizationObject != null)
        {
          DisposeVisualizationObject(false);
        }

        // The symbols are cleared first, so an area that no longer qualifies for symbols ends up
        // with none.
        symbolPolyList.Clear();
        ClearSolidGeometry();

        if (areaMaterial == null)
        {
          areaMaterial = SceneManager.CreateBaseMaterial();
          areaMaterial.BaseColor.CopyValuesFrom(System.Drawing.Color.Blue);
          visualizationMaterials.Add(areaMaterial);
        }

        var divider = DivideProperties.Divider;
        double startpos = divider.mStartPos;
        double endpos = divider.mEndPos;
        // Without a crease, the area runs in Y from −mOverhang1 to mAreaLen + mOverhang2.
        double y1 = -divider.mOverhang1;
        double y2 = divider.mAreaLen + divider.mOverhang2;
        double z1 = divider.mSuppHeight;

        // z1 becomes the beam top: support height 3.0 with beam height 0.2 gives 3.1 for center,
        // 3.2 for bottom, and stays 3.0 otherwise.
        switch (divider.mBeamHeightOrientation)
        {
          case ePlacePosHeightTyp.center:
            z1 += 0.5 * divider.mBeamHeight;
            break;
          case ePlacePosHeightTyp.bottom:
            z1 += divider.mBeamHeight;
            break;
        }

        // z2 is the beam bottom and keeps this value even when z1 is reset to 0 under a crease
        // below.
        double z2 = z1 - divider.mBeamHeight;

        Poly3List surfacePolyList = new Poly3List();
        var divideCrease = FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
        if (divideCrease != null)
        {
          z1 = 0;
          Matrix34 mat = divideCrease.GetGlobalMatrix();
          // Hall purlins run across the rafters: their area frame is the crease frame turned about Z, as the roof
          // structure makes it.
          if (this is BeamCouplingPurlinArea)
          {
            mat = Matrix34.RotationZ(0.0, -1.0) * mat;
          }

          BaseObjectCollList surfaceList = divideCrease.FindRoofSurfaces(false);

          if (surfaceList != null)
          {
            // Roof surfaces are converted into this frame, so their y values can bound the area
            // directly.
            Matrix34 invmat = Matrix34.Invert(mat);
            if (divideCrease.CreaseProperties.Data.CreaseReference is CyDormerCreaseTrapezoidal)
            {
              CyRoofEdge bottomEdge = (surfaceList[0] as BaseRoofSurface).RoofSurface.FindEdge(4);
              if ((Vector3)bottomEdge != null)
              {
                double fussBodenZ = ((AECRoofElement)(divideCrease.FindParent(typeof(BaseRoofShape)) as BaseRoofShape)).GetLevelZ();
                Line3 bottomLineGlobal_ = new Line3((Vector3)bottomEdge, bottomEdge.P2);
                if (bottomEdge.P2.z < ((Vector3)bottomEdge).z)
                {
                  bottomLineGlobal_ = new Line3(bottomEdge.P2, (Vector3)bottomEdge);
                }

                bottomLineGlobal_.Translate(0.0, 0.0, fussBodenZ);

                RayXYZ bottomLineLocal = new RayXYZ(true, bottomLineGlobal_.p1, bottomLineGlobal_.p2);
                bottomLineLocal = RayXYZ.TransCoordinates(bottomLineLocal, invmat);
                RayXYZ localWallAxis = new RayXYZ(false, bottomLineLocal.Org, new Vector3(-bottomLineLocal.Dir.y, bottomLineLocal.Dir.x, 0));

                mat = Matrix34.FromTwoPoints(localWallAxis.Org, localWallAxis.End) * mat;
                invmat = Matrix34.Invert(mat);
              }
            }

            foreach (IBaseObject surface in surfaceList)
            {
              // Surfaces for which GetRoofSurface returns null are skipped.
              CyRoofSurface roofsurface = ((BaseRoofSurface)surface).GetRoofSurface(invmat);
              if (roofsurface != null)
              {
                surfacePolyList.Add(roofsurface);
              }
            }
          }

          // The area matrix follows the crease (turned for hall purlins) on every rebuild, which
          // overwrites any matrix set at construction.
          Transformation.Matrix = new Matrix4(mat);
        }

        Poly3 frontPoly = null;

        // Surface polygons only exist under a crease with surfaces. There the Y range comes from
        // the surface points, and the outline is the part of the surfaces inside the
        // startpos–endpos strip.
        if (surfacePolyList.Count > 0)
        {
          double roofYMin = +1E+99;
          double roofYMax = -1E+99;
          foreach (Poly3 surfacePoly in surfacePolyList)
          {
            foreach (Vector3 point in surfacePoly.Points)
            {
              roofYMin = Util.Min(roofYMin, point.y);
              roofYMax = Util.Max(roofYMax, point.y);
            }
          }

          y1 = roofYMin;
          y2 = roofYMax;

          frontPoly = new Poly3();
          // The strip reaches 1.0 past the roof's Y range on both sides, so the intersection is
          // bounded in Y only by the surfaces themselves.
          frontPoly.Points.Add(new Vector3(startpos, roofYMin - 1.0, 0.0));
          frontPoly.Points.Add(new Vector3(endpos, roofYMin - 1.0, 0.0));
          frontPoly.Points.Add(new Vector3(endpos, roofYMax + 1.0, 0.0));
          frontPoly.Points.Add(new Vector3(startpos, roofYMax + 1.0, 0.0));

          Poly3List roofPlaneList = new Poly3List() { frontPoly };
          borderPolyList.Clear();

          Poly3List borderPolyList_ = Poly3W.Intersection(surfacePolyList, roofPlaneList);

          if (borderPolyList_ != null)
          {
            foreach (Poly3 javaPoly in borderPolyList_)
            {
              // Intersection pieces with two or fewer points are degenerate and are dropped.
              if (javaPoly.Points.Count > 2)
              {
                javaPoly.Translate(0.0, 0.0, z1);
                // Borders are stored in global coordinates, which Insert2DRep and Move expect.
                javaPoly.Transform(Transformation.Matrix);
                borderPolyList.Add(javaPoly);
              }
            }
          }
        }
        else
        {
          frontPoly = new Poly3();
          frontPoly.Points.Add(new Vector3(startpos, y1, z1));
          frontPoly.Points.Add(new Vector3(endpos, y1, z1));
          frontPoly.Points.Add(new Vector3(endpos, y2, z1));
          frontPoly.Points.Add(new Vector3(startpos, y2, z1));

          // When y2 < y1, for example overhang1 = 0 with mAreaLen + mOverhang2 = −2, the bounds
          // are swapped and the rectangle is reversed, so later steps get y1 ≤ y2 and a consistent
          // winding.
          if (y2 < y1)
          {
            double dummy = y1;
            y1 = y2;
            y2 = dummy;
            frontPoly.Revert();
          }

          borderPolyList.Clear();
          var borderPoly = frontPoly.Clone() as Poly3;
          borderPoly.Transform(Transformation.Matrix);
          borderPolyList.Add(borderPoly);
        }

        // The local frontPoly built above is replaced here by the vertical beam-height rectangle,
        // and only this one is stored in the field.
        frontPoly = new Poly3();
        frontPoly.Points.Add(new Vector3(startpos, 0.0, z1));
        frontPoly.Points.Add(new Vector3(endpos, 0.0, z1));
        frontPoly.Points.Add(new Vector3(endpos, 0.0, z2));
        frontPoly.Points.Add(new Vector3(startpos, 0.0, z2));

        frontPoly.Transform(Transformation.Matrix);
        this.frontPoly = frontPoly;

        double sizeX = 0.2;
        double sizeY = 0.4;

        // Symbols need an area longer than 0.5 in Y and a Fieldbroad above 0.5; sizeX and sizeY
        // set how long the angled ends are.
        if (Util.Abs(y2 - y1) > 0.5 && divider.Fieldbroad > 0.5)
        {
          symbolPolyList = CreateSymbolPolys(sizeX, sizeY, startpos, endpos, y1, y2, z1, surfacePolyList);
        }

        // Symbols are built in local coordinates and moved to global coordinates here, like the
        // borders.
        symbolPolyList.Transform(Transformation.Matrix);

      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Clips the centerline at x = (x1 + x2) / 2, running along Y from y1 across y2 − y1, against
    /// each surface polygon, honouring holes of roof surfaces. Each clipped piece becomes a symbol.
    /// With an empty surfacePolys list nothing is clipped and the result is empty.
    /// </summary>
    public static Poly3List CreateSymbolPolys(double sizeX, double sizeY, double x1, double x2, double y1, double y2, double z1, Poly3List surfacePolys)
    {
      Poly3List result = new Poly3List();

      RayXYZ axis001 = new RayXYZ(0.5*(x1+x2), y1, 0, 0, y2 - y1, 0);
      RayXYZArray clipAxisArr = new RayXYZArray();
      clipAxisArr.Add(axis001);

      RayXYZArray clippedAxisList = new RayXYZArray();

      foreach (Poly3 poly in surfacePolys)
      {
        RayXYZArray clippedAxisList_ = null;
        CyRoofSurface roofPoly = poly as CyRoofSurface;
        if (roofPoly != null)
        {
          clippedAxisList_ = AxisClipping.ClippAxisList(clipAxisArr, roofPoly, roofPoly.Holes);
        }
        else
        {
          clippedAxisList_ = AxisClipping.ClippAxisList(clipAxisArr, poly, null);
        }

        if (clippedAxisList_ != null)
        {
          clippedAxisList.AddRange(clippedAxisList_);
        }
      }

      foreach (RayXYZ line in clippedAxisList.Rays)
      {
        double Ya = line.Org.y;
        double Yb = line.End.y;

        Poly3 borderPoly = new Poly3();
        // For a piece at x = 1 from Ya = 0 to Yb = 3, with sizeX 0.2 and sizeY 0.4, the points are
        // (1.2, 0.4), (1, 0.2), (1, 2.8) and (0.8, 2.6): a line with opposite angled ends.
        borderPoly.Points.Add(new Vector3(line.Org.x + sizeX, Ya + sizeY, z1));
        borderPoly.Points.Add(new Vector3(line.Org.x, Ya + sizeX, z1));
        borderPoly.Points.Add(new Vector3(line.Org.x, Yb - sizeX, z1));
        borderPoly.Points.Add(new Vector3(line.Org.x - sizeX, Yb - sizeY, z1));

        result.Add(borderPoly);
      }
      return result;
    }

    /// <summary>
    /// Returns the first BeamDivideProperties in objectProps, or null when there is none; most
    /// methods here depend on it.
    /// </summary>
    public BeamDivideProperties DivideProperties
    {
      get
      {
        foreach (var prop in objectProps)
        {
          if (prop is BeamDivideProperties)
          {
            return prop as BeamDivideProperties;
          }
        }
        return null;
      }
    }

    public override bool HideInGroup
    {
      get
      {
        return true;
      }
    }
  }
}
