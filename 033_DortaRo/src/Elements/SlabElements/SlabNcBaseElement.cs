using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;

using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Dragging;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;

using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Common;
using DortaRo.Common;

using DortaRo.Common.Tools;

namespace DortaRo.Elements.SlabElements
{
  /// <summary>
  /// Base element for all other elements with a polygon that is
  /// extruded in z direction (= normal view for slabs).
  /// </summary>
  [Serializable]
  public abstract class SlabNcBaseElement : NcElement, IAECTreeElement, IResizableObject
  {
    /// <summary>
    /// Base element for a polygon extruded along its sweep vector. The first solid under Bough is
    /// expected to be a SolidSlab, and GetSlabPoly3D, Resize and GetDragPoints rely on that.
    /// </summary>
    public TorvolioTool3dUniversal universalTool3D;
   // Cause we cant open two or more toolMenu at the same time (foundation rigit and exon. Foundation) it is important to seperate the targeted viewTypes
   // in the Tool Properties.
   public int viewTypeFlags = 0;

    public abstract override object Clone();

    public abstract override object CloneUndo();

    /// <summary>
    /// Normal constructor.
    /// </summary>
    /// <param name="doc"></param>
    /// <param name="properties"></param>
    /// <param name="cloneVisuMat"></param>
#region Constructors of class SlabNcBaseElement
    public SlabNcBaseElement(Brivelin.CyCore.Document doc, AECProperties properties, bool cloneVisuMat)
      : base(doc)
    {
      // With null properties nothing is added and no visualization materials are set up.
      viewTypeFlags = 0; 
      if (properties != null)
      {
        objectProps.Add(properties);
        if (cloneVisuMat)
        {
          properties.Materials.CloneOrInstantiateVisuMaterials();
        }

        if (visualizationMaterials != null)
        {
          // When the list of visualization materials is empty, stale material indices are reset
          // before UpdateVisuMaterials assigns them again.
          if (visualizationMaterials.Count < 1)
          {
            foreach (AECMaterial realMat in properties.Materials)
            {
              realMat.ResetVisuMaterialIndex();
            }
          }
        }
        properties.Materials.UpdateVisuMaterials(visualizationMaterials);
      }
    }
#endregion

    /// <summary>
    /// Clone constructor
    /// </summary>
    /// <param name="src"></param>
    public SlabNcBaseElement(SlabNcBaseElement src)
      : base(src)
    {
    }

    /// <summary>
    /// Constructor for Serialization
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    public SlabNcBaseElement(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    }

    /// <summary>
    /// Serialization
    /// </summary>
    /// <param name="info"></param>
    /// <param name="context"></param>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {

      // The object version is set before base serialization so that the base writes version 3.
      ObjectVersion = 3;

      base.GetObjectData(info, context);
    }

    /// <summary>
    /// The root node for all child elements.
    /// Each element stores its nc shape (polyline) in
    /// the node.
    /// </summary>
    public override NcNode Bough
    {
      get
      {
        return NcBaseProperties.Bough;
      }
      set
      {
        NcBaseProperties.Bough = value;
      }
    }


    /// <summary>
    /// Construction options for Modification dialog. 
    /// Inactive options will not be shown / changed.
    /// </summary>
    /// <param name="modification"></param>
    /// <returns></returns>
    public bool CanDoModification(ResizeModifications modification)
    {
      // Every modification, including unknown ones, is allowed.
      switch (modification)
      {
        case ResizeModifications.Shortening:
        case ResizeModifications.ByHeight:
        default:
          return true;
      }
    }

    /// <summary>
    /// Returns the slab's bottom outline at local z = 0, moved into world space, or null when the
    /// first solid is not a SolidSlab.
    /// </summary>
    public Geo3D.Poly3 GetSlabPoly3D()
    {
      if (Bough.Solids.Count > 0)
      {
        SolidSlab theSlab = Bough.Solids[0] as SolidSlab;
        if (theSlab != null)
        {
          Geo3D.Poly3 poly = theSlab.CreatePolyXY(0);
          Matrix34 matrix = theSlab.ComputeGlobalMatrix();
          poly.Transform(new Matrix4(matrix));
          return poly;
        }
      }
      return null;
    }

    public IGeo3D ResizeData
    {
      get
      {
        return GetSlabPoly3D();
      }
    }

    public Plane ResizePlane
    {
      get
      {
        // Resizing always works in the global XY plane through the origin.
        return new Plane(Vector3.unitZ, Vector3.zeroVector);
      }
    }

    public override void InitDelegates(TreeMutationReason reason)
    {
      base.InitDelegates(reason);
    }

    /// <summary>
    /// This methode provides this BaseObject.
    /// The observer will call this object
    /// as an update argument.
    /// </summary>
    /// <param name="reason"></param>
    /// <returns></returns>
    public override object GetUpdateData(TreeMutationReason reason)
    {
      // Insertion sends no update data; all other reasons pass this element.
      if (reason == TreeMutationReason.ElementInserted)
      {
        return null;
      }
      else
      {
        return this;
      }
    }

    private SlabNcBaseProperties FindSlabProps(System.Collections.IList L)
    {
      if (L != null)
      {
        foreach (object obj in L)
          if (obj is SlabNcBaseProperties)
            return obj as SlabNcBaseProperties;
      }
      return null;
    }

    /// <summary>
    /// Actualize geo after data entry.
    /// </summary>
    protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      base.OnAppliedData(eventArgs);

      AECProperties aecpi = GetAECProperties;
      if (aecpi != null)
      {
        aecpi.Materials.UpdateVisuMaterials(visualizationMaterials);
      }

      if (eventArgs != null)
      {
        if (eventArgs.EventArgs != null)
        {
          // DeletedLayer returns early and BeforeToolUndo only recolours the existing
          // visualization. Every other reason, and an event without dialog arguments, goes on to
          // rebuild the geometry.
          switch (eventArgs.EventArgs.Reason)
          {
            case Brivelin.CyGUI.Base.DialogChangeReason.DeletedLayer:
              {
                return;
              }
            case Brivelin.CyGUI.Base.DialogChangeReason.BeforeToolRedo:
              {
                break;
              }
            case Brivelin.CyGUI.Base.DialogChangeReason.BeforeToolUndo:
              {
                ApplyWpfChanges();
                return;
              }
            default:
              {
                break;
              }
          }
        }
      }

      // The visualization object is created again because ConstructSolidGeometry disposes the old
      // one.
      ConstructSolidGeometry();
      visualizationObject = CreateVisualizationObject();
    }

    /// <summary>
    /// At reconstruction of references we have to update visu too.
    /// Is called after undo and redo.
    /// </summary>
    public override void OnReconstructReferences()
    {
      try
      {
        base.OnReconstructReferences();

        AECProperties aecpi = GetAECProperties;
        if (aecpi != null)
        {
          aecpi.Materials.UpdateVisuMaterials(visualizationMaterials);
        }
        if (Bough != null)
        {
          //
          // Insert into tree 
          //
          NcTree tree = new NcTree();
          // Bough is put back into a fresh NcTree so that GetParentTree finds a tree when the
          // geometry is built later.
          Bough = (NcNode)tree.Root.InsertBough(Bough);
        }

        // No construct (only needed for reconstruction after delete)
        // Becaus a construct creates new geos and the rigid body
        // that has the joints to the element gets invalid.
      }
      catch (Exception e)
      {
        Logging.Log(this, e.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// is called after undo and redo.
    /// </summary>
    public override void OnReconstructSolidGeometry()
    {
      base.OnReconstructSolidGeometry();
      ConstructSolidGeometry();
    }


    public override bool IsMutableBy(Modifications modification)
    {
      // Allows moving, rotating, expanding in any direction and changes of height or Z axis. Any
      // other modification is refused.
      if (FlagSet.AnyFlagsSet((int)modification, (int)Modifications.Moved))
      {
        return true;
      }
      if (FlagSet.AnyFlagsSet((int)modification, (int)Modifications.Rotated))
      {
        return true;
      }
      if (FlagSet.AnyFlagsSet((int)modification, (int)(Modifications.Expanded |
                                                      Modifications.ExpandedXNegative |
                                                      Modifications.ExpandedXpositive |
                                                      Modifications.ExpandedYNegative |
                                                      Modifications.ExpandedYPositive)))
      {
        return true;
      }
      if (FlagSet.AnyFlagsSet((int)modification, (int)(Modifications.UpdatedHeight |
                                                      Modifications.UpdatedZAxisX |
                                                      Modifications.UpdatedZAxisY)))
      {
        return true;
      }
      return false;
    }


    public override Vector3 GetMutationOrigin(Modifications modification)
    {
      try
      {
        // Falls back to the zero vector, with a log entry, if Bough or its matrix is missing.
        return Bough.Matrix.Origin;
      }
      catch (Exception e)
      {
        Logging.Log(this, e.StackTrace, LoggingType.Error);
        return new Vector3();
      }
    }

    /// <summary>
    /// Side step/length option.
    /// </summary>
    /// <param name="toggleOffsets"></param>
    /// <param name="modification"></param>
    /// <returns></returns>
    public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
    {
      return false;
    }

    /// <summary>
    /// This methode resizes a this by a given geo. Maybe this is a Poly rectangle or
    /// something else. The treatment depends on the special needs of the class. An example:
    /// We go into a simple case of resizing: extracting points of the new poly of a Poly3.
    /// These points can be used in a simple designated manner: points[0].x, points[0].y,
    /// points[0].z, points[1].x, points[1].y... Or it must be something special like:
    /// changeableLineProps.SetVectorProperties(..,breadth,height, height2...). In this
    /// case of shielding the fact of using a poly for resize means: breadth = resize->points[0].y... 
    /// 
    /// </summary>
    /// <param name="resizeData"></param>
    public override void Resize(BaseObjectEventDataResized resizeData, bool createUndoEntry)
    {
      // The base resize runs first, so it applies even when newGeo is not a Poly3 and the slab is
      // left unchanged.
      base.Resize(resizeData, createUndoEntry);
      try
      {
        if (Bough.Solids.Count > 0)
        {
          Geo3D.Poly3 newPoly = resizeData.newGeo as Geo3D.Poly3;
          if (newPoly == null)
          {
            return;
          }
          // Duplicate and collinear points are removed before the outline becomes the new bottom
          // polygon.
          newPoly.RemoveDuplicates();
          newPoly.RemoveUnnecessaryPoints();

          SolidSlab slab = Bough.Solids[0] as SolidSlab;
          if (slab != null)
          {
            // A slab is created with a start polygon that is nothing more
            // than the polygon of the parent rigid body which has a matrix.
            // To resize the slab we have to apply the inverted matrix to undo 
            // this first transformation.
            Matrix34 mInv = Matrix34.Invert(slab.ComputeGlobalMatrix());
            newPoly.Transform(new Matrix4(mInv));
            Geo2D.Poly2 poly = new Poly2(newPoly);
            // Only the XY coordinates reach the slab through the Poly2 conversion; any z of the
            // local polygon is dropped.
            slab.SetBottomPolyKoords(poly);
          }

          ConstructSolidGeometry();
        }
      }
      catch (Exception ex)
      {
        Logging.Log(null, ex.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Builds one drag point per outline vertex for DragPoint and JoinPoint requests, or one entry
    /// per closed edge for Line requests. Other types, and elements without a SolidSlab, return an
    /// empty list.
    /// </summary>
    public override Brivelin.CyCore.Dragging.DragPointList GetDragPoints(Brivelin.CyCore.Dragging.DragPoint.eType type)
    {
      Brivelin.CyCore.Dragging.DragPointList dragPoints = new Brivelin.CyCore.Dragging.DragPointList();
      if (Bough.Solids.Count > 0)
      {
        SolidSlab slab = Bough.Solids[0] as SolidSlab;
        if (slab != null)
        {
          Geo3D.Poly3 poly = slab.CreatePolyXY(0);
          Matrix34 matrix = slab.ComputeGlobalMatrix();
          poly.Transform(new Matrix4(matrix));

          // The slab matrix is passed with the points so that dragging can work in the slab's own
          // plane.
          dragPoints.ReferenceplaneMatrix = matrix;
          dragPoints.ReferenceplaneMatrixInvers = Matrix34.Invert(matrix);

          switch (type)
          {
            case Brivelin.CyCore.Dragging.DragPoint.eType.DragPoint:
            case Brivelin.CyCore.Dragging.DragPoint.eType.JoinPoint:
              {
                foreach (Vector3 p in poly.Points)
                {
                  // JoinPoint requests are also returned as DragPoint type.
                  dragPoints.Add(new Brivelin.CyCore.Dragging.DragPoint() { Type = Brivelin.CyCore.Dragging.DragPoint.eType.DragPoint, LinkPoint1 = p, LinkPoint2 = null, IsModified = false });
                }
                dragPoints.IsClosedPoly = true;
                break;
              }
            case Brivelin.CyCore.Dragging.DragPoint.eType.Line:
              {
                int np = poly.Points.Count;
                if (np >= 2)
                {
                  for (int n = 0; n < np; ++n)
                  {
                    int i0 = n;
                    int i1 = (n + 1) % np;
                    dragPoints.Add(new Brivelin.CyCore.Dragging.DragPoint() { Type = type, LinkPoint1 = poly.Points[i0], LinkPoint2 = poly.Points[i1] });
                  }
                  dragPoints.IsClosedPoly = true;
                }
                else
                {
                  // An outline with fewer than two points gets an empty list, so IsClosedPoly is
                  // not set.
                  return new Brivelin.CyCore.Dragging.DragPointList();
                }
                break;
              }
          }
        }
      }
      return dragPoints;
    }

    /// <summary>
    /// Insert 2D representation
    /// </summary>
    /// <param name="viewMan"></param>
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      try
      {
        if (solids == null)
        {
          return;
        }
        else if (solids.Count < 1)
        {
          return;
        }
        if (viewMan is ViewManTopView)
        {
          // Manual components are drawn in royal blue at 0.25 width in top view.
          bool isManuall = NcBaseProperties.IsManuel(Brivelin.AECPlus.Elements.Common.ComponentManuelFlags.Manual);
          Brivelin.CyGUI.Drawing.LineProperties props = null;
          if (isManuall)
          {
            props = new Brivelin.CyGUI.Drawing.LineProperties(0.25f, System.Drawing.Color.RoyalBlue);
          }
          else
          {
            props = new Brivelin.CyGUI.Drawing.LineProperties();
          }


          foreach (Brivelin.CySolid.Solid solid in solids)
          {
            foreach (Brivelin.CyMath.Geo3D.Poly3Ex poly in solid.FacesPolys())
            {
              if (poly.Contours.Count >= 1)
              {
                viewMan.InsertPoly3Ex(this, poly, props, new Brivelin.CyGUI.Drawing.FillProperties(), Brivelin.CyCore.V2D.V2DObjectBehaviorFlags.Selectable | Brivelin.CyCore.V2D.V2DObjectBehaviorFlags.Visible | Brivelin.CyCore.V2D.V2DObjectBehaviorFlags.HsbHideableByCameraAngle);
              }
            }
          }
        }
        else if (viewMan is ViewManSection)
        {
          bool isManuall = Brivelin.PrilaZo.FlagSet.AnyFlagsSet(NcBaseProperties.ManuelStatus, (int)ComponentManuelFlags.Manual);

          Brivelin.AECPlus.AECEventArgs args = new Brivelin.AECPlus.AECEventArgs(viewMan, Brivelin.AECPlus.eAECEventArgsDescription.Slab);
          // A handler may supply the section line style through args.returnedData; otherwise
          // default line properties are used.
          Brivelin.AECPlus.AECEvents.FireOnLineStyleChangeBaseObject(this, args);
          if (args.returnedData is Brivelin.CyGUI.Drawing.LineProperties)
          {
            Brivelin.CyGUI.Drawing.LineProperties props = args.returnedData as Brivelin.CyGUI.Drawing.LineProperties;
            InsertSolid2DRep(viewMan, props, Brivelin.CyGUI.Drawing.FillProperties.Default);
          }
          else
          {
            Brivelin.CyGUI.Drawing.LineProperties props = null;
            props = new Brivelin.CyGUI.Drawing.LineProperties();
            InsertSolid2DRep(viewMan, props, Brivelin.CyGUI.Drawing.FillProperties.Default);
          }
        }
        else
        {
          // All ohter Views use Base Object 2D Rep
          base.Insert2DRep(viewMan);
        }
      }
      catch (Exception e)
      {
        Logging.Log(this, e.StackTrace, LoggingType.Error);
      }
    }


    /// <summary>
    /// Insert 3D representation
    /// </summary>
    /// <param name="viewMan"></param>
    public override void Insert3DRep(ViewMan3D viewMan)
    {
      try
      {
        base.Insert3DRep(viewMan);
      }
      catch (Exception e)
      {
        Logging.Log(this, e.StackTrace, LoggingType.Error);
      }
    }

    public void CreateSlabNcBaseElementViewObject()
    {
      try
      {
        //
        // Cut all visu from Document
        //
        Document.ViewManRemove(this, true);

        //
        // Recreate Geos
        //
        ConstructSolidGeometry();


        //
        // Insert visu as 3D Model again
        //
        Document.ViewManInsert(this, true);
      }
      catch (Exception e)
      {
        Logging.Log(this, e.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Rebuilds the solids from scratch. The old visualization is disposed and the solids are
    /// cleared first, so a failure after that point leaves the element without geometry.
    /// </summary>
    public override void ConstructSolidGeometry()
    {
      #region ConstructSolidGeometry
      try
      {
        if (visualizationObject != null)
        {
          DisposeVisualizationObject(false);
        }
        ClearSolidGeometry();

        AECProperties elProperties = GetAECProperties;
        if (elProperties == null)
        {
          return; // Abort
        }

        int idMaterial = -1;
        if (elProperties.Materials.Count > 0)
        {
          idMaterial = elProperties.Materials[0].VisuMaterialIndex;
        }

        // If Bough has no parent tree, a temporary NcTree is created so that CreateSolids has a
        // root to work from.
        NcTree root = Bough.GetParentTree() as NcTree;
        if (root == null)
        {
          root = new NcTree();
          Bough = (NcNode)root.Root.InsertBough(Bough);
        }
        NcNode node = Bough;
        node.MaterialID = idMaterial;


        // 
        // Calculate a ncSweepVec against its own matrix (z vec of global matrix).
        // 
        Matrix34 mat = node.ComputeGlobalMatrix();
        Matrix34 matInv = Matrix34.Invert(mat);
        Vector3 ncSweepVec = NcBaseProperties.GetSweepVector(mat, 1);
        // The sweep vector is moved into the node's local frame, because the parametrised solid
        // reads the dbSweepVec values in local coordinates.
        ncSweepVec = matInv.MultNormalNotNormalize(ncSweepVec);


        //
        // Set properties back (parameterised solid takes them)
        //
        node.SetParaDouble("dbSweepVecX", ncSweepVec.x);
        node.SetParaDouble("dbSweepVecY", ncSweepVec.y);
        node.SetParaDouble("dbSweepVecZ", ncSweepVec.z);

        //
        // Create the solid in global space
        //
        SolidObjCollection worldSolids = root.CreateSolids(null);
        if (worldSolids != null)
        {
          foreach (SolidObj solidObj in worldSolids)
          {
            Solid solid = solidObj.mCySolid;
            // Stores the inverse of each solid's matrix as its texture matrix so that textures
            // follow the solid's local frame.
            solid.TextureMatrixInverted = Matrix34.Invert(solidObj.mMatrix);

            int handle = solids.Add(solid);
          }

          #region Set Construct Data
          NcElementUtils.SetConstructableData(this);
          #endregion

          // Create plausible data geo for use in origen determination
          Brivelin.AECPlus.AECEvents.FireOnCreateBoxElement(this, new Brivelin.AECPlus.AECEventArgs(worldSolids));
        }
      }
      catch (Exception e)
      {
        Logging.Log(this, e.StackTrace, LoggingType.Error);
      }
      #endregion
    }

    public virtual  SlabNcBaseProperties SlabProperties
    {
      get
      {
        object obj = objectProps.GetTypedObject(typeof(SlabNcBaseProperties));
        return obj as SlabNcBaseProperties;
      }
    }

    /// <summary>
    /// World properties.
    /// </summary>
    public SlabNcBaseProperties NcBaseProperties
    {
      get
      {
        // Checks Properties[0] first, then searches the whole list. The first lookup assumes the
        // list has at least one entry.
        SlabNcBaseProperties baseProperties = base.Properties[0] as SlabNcBaseProperties;
        if (baseProperties != null)
        {
          return baseProperties;
        }
        foreach (Brivelin.CyCore.BaseProperties prop in base.Properties)
        {
          baseProperties = prop as SlabNcBaseProperties;
          if (baseProperties != null)
          {
            return baseProperties;
          }
        }
        return null;
      }
    }

    private void ApplyWpfChanges()
    {
      // Only update of visu object after WPF Dialog
      if (visualizationObject == null)
      {
        return;
      }

      // Update colors by material positions
      ApplyWpfChanges(visualizationObject);
    }

    /// <summary>
    /// Walks the scene graph and copies material and texture transform onto every node whose
    /// material index lies inside the visualization material list. Nodes with other indices keep
    /// their colours.
    /// </summary>
    private void ApplyWpfChanges(ISceneNode node)
    {
      try
      {
        if (node == null)
        {
          return;
        }

        // Update colors from visu material list
        if (node.SolidMaterialIndex >= 0)
        {
          if (node.SolidMaterialIndex < visualizationMaterials.Count)
          {
            node.Material.CopyFrom(visualizationMaterials[node.SolidMaterialIndex], false);
            node.TextureTransform.CopyValuesFrom(this.NcBaseProperties.TextureTransform);
          }
        }

        // Call all children
        for (int i = 0; i < node.ChildCount; ++i)
        {
          ApplyWpfChanges(node.GetChild(i));
        }
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }
  }
}
