/*
 * Abstract base for document elements whose geometry comes from an NC node, reached through Bough
 * in the element's first AECNcNodeElementProperties. Move, rotate and transform calls update the
 * element's base state and then multiply Bough's matrix by the change. ConstructSolidGeometry
 * turns that node into the solids list, either through an NcTree or from externally supplied
 * result objects, and the 2D, 3D and texture views are drawn from those solids. Edits, removals,
 * moves and rebuilds can set the "manual" flags on this element or on a parent BaseBeamArea.
 * Manual flags are stored in the first ComponentBaseProperties found in Properties.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CySolid;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using FenviVan.MiviLio.NcStruct.Solids;
using FenviVan.MelvaTix.Tools;
using FenviVan.MelvaTix.Elements.Common;

namespace FenviVan.MelvaTix.Elements.Beams
{
  /// <summary>
  /// Base-clase for all (CNC-) structural components
  /// </summary>
  [Serializable]
  public abstract class AECNcNodeElement : AECElement, IAECTreeElement, ISerializable, ICustomTaskProvider, IToggleOffsetProvider
  {
    /// <summary>
    /// Stores the properties in objectProps, then connects their materials to this element's
    /// visualization materials list. When cloneVisuMat is true, the materials get their own
    /// visualization materials first. A null properties argument skips all material setup.
    /// </summary>
    public AECNcNodeElement(Document doc, AECProperties properties, bool cloneVisuMat)
      : base(doc)
    {
      if (properties != null)
      {
        objectProps.Add(properties);
        if (cloneVisuMat)
        {
          properties.Materials.CloneOrInstantiateVisuMaterials();
        }
        // When the element's visualization list exists but is empty, each material's visualization
        // index is reset before UpdateVisuMaterials fills the list. A null list skips the reset
        // but is still passed to UpdateVisuMaterials.
        if (visualizationMaterials != null && visualizationMaterials.Count < 1)
        {
          foreach (AECMaterial material in properties.Materials)
          {
            material.ResetVisuMaterialIndex();
          }
        }
        properties.Materials.UpdateVisuMaterials(visualizationMaterials);
      }
    }

    public AECNcNodeElement(AECNcNodeElement src)
      : base(src)
    {
    }

    public AECNcNodeElement(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    }

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      base.GetObjectData(info, context);
    }

    /// <summary>
    /// Offers the "change beam area" menu entry only when some ancestor is a BaseBeamArea, then
    /// raises an event carrying the task list so listeners can add more entries. Returns true
    /// whenever the list is not null.
    /// </summary>
    public bool AddCustomTasks(CustomTaskList customTasks)
    {
      if (customTasks == null)
      {
        throw new BaseArgumentNullException("customTasks");
      }
      if (FindParent(typeof(BaseBeamArea)) is BaseBeamArea)
      {
        customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuSelectChangeBeamArea"), new EventHandler(OnSelectChangeBeamArea), Shortcut.None));
      }
      AECEvents.FireOnSelectChangeBaseObject(this, new AECEventArgs(customTasks, eAECEventArgsDescription.eAddCustomTask));
      return true;
    }

    /// <summary>
    /// Looks up the same BaseBeamArea ancestor again at click time, because the tree may have
    /// changed since the menu was built. If there is no such ancestor, nothing happens.
    /// </summary>
    private void OnSelectChangeBeamArea(object sender, EventArgs e)
    {
      BaseBeamArea beamArea = FindParent(typeof(BaseBeamArea)) as BaseBeamArea;
      if (beamArea != null)
      {
        beamArea.ShowDialog();
      }
    }

    public override void InitDelegates(TreeMutationReason reason)
    {
      base.InitDelegates(reason);
    }

    /// <summary>
    /// Model-level tree mutations return no update data. Every other reason returns this element.
    /// </summary>
    public override object GetUpdateData(TreeMutationReason reason)
    {
      if (reason == TreeMutationReason.Model)
      {
        return null;
      }
      return this;
    }

    /// <summary>
    /// Ignores sender and data and always rebuilds the solids from Bough.
    /// </summary>
    public virtual void RebuildTree(AECElement sender, object data)
    {
      ConstructSolidGeometry();
    }

    /// <summary>
    /// Returns the first entry of type AECNcNodeElementProperties, skipping entries of any other
    /// type. Returns null for a null list or when there is no match.
    /// </summary>
    private AECNcNodeElementProperties GetFirstAECNcNodeElementProperty(IList list)
    {
      if (list == null)
      {
        return null;
      }
      foreach (object o in list)
      {
        if (o is AECNcNodeElementProperties)
        {
          return o as AECNcNodeElementProperties;
        }
      }
      return null;
    }
    /// <summary>
    /// For each client of b, Find returns a single "AutoCNC" attribute, so at most one such
    /// attribute is removed per client in one call.
    /// </summary>
    internal static void RemovedAllAutoCncAttributes(NcNode b)
    {
      foreach (NcBaseNode node in b.Clients)
      {
        NcAttribute attribute = node.Attributes.Find("AutoCNC");
        if (attribute != null)
        {
          node.Attributes.Remove(attribute);
        }
      }
    }
    /// <summary>
    /// Skipped entirely while a 3D preview is active. Otherwise it compares the incoming properties
    /// with this element's own properties. If their Bough client counts differ, for example 3
    /// incoming against 4 existing, both sides get the geometrical and removed_CNC manual flags
    /// before the data is applied.
    /// </summary>
    protected override void OnApplyingData(ApplyingDataCancelEventArgs cancelEventArgs)
    {
      base.OnApplyingData(cancelEventArgs);
      if (NcBeamProperties.Preview3D != null)
      {
        return;
      }
      AECNcNodeElementProperties sourceProperty = GetFirstAECNcNodeElementProperty(cancelEventArgs.DataObjects);
      AECNcNodeElementProperties targetProperty = GetFirstAECNcNodeElementProperty(objectProps);
      if (sourceProperty == null || targetProperty == null)
      {
        return;
      }
      if (sourceProperty.Bough.Clients.Count != targetProperty.Bough.Clients.Count)
      {
        sourceProperty.SetManuelFlag(ComponentManuelFlags.geometrical);
        sourceProperty.SetManuelFlag(ComponentManuelFlags.removed_CNC);
        targetProperty.SetManuelFlag(ComponentManuelFlags.geometrical);
        targetProperty.SetManuelFlag(ComponentManuelFlags.removed_CNC);
      }
    }

    /// <summary>
    /// First brings the visualization materials in line with the applied properties. A null event
    /// or null inner args rebuilds both the solids and the visualization object. OnVisualize only
    /// recolours the existing scene nodes. UserChanges rebuilds everything. Any other reason stops
    /// after the material update.
    /// </summary>
    protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      base.OnAppliedData(eventArgs);

      AECProperties aeCproperties = GetAECProperties;
      if (aeCproperties != null)
      {
        aeCproperties.Materials.UpdateVisuMaterials(visualizationMaterials);
      }


      if (eventArgs == null || eventArgs.EventArgs == null)
      {
        ConstructSolidGeometry();
        visualizationObject = CreateVisualizationObject();
        return;
      }
      switch (eventArgs.EventArgs.Reason)
      {
        case DialogChangeReason.OnVisualize:
          OnChangeTextureRepresentation();
          break;
        case DialogChangeReason.UserChanges:
          ConstructSolidGeometry();
          visualizationObject = CreateVisualizationObject();
          break;
      }
    }
    /// <summary>
    /// Composes the current node matrix with the relative transform (Bough.Matrix * relTrans) and
    /// applies it to the node. The create-box event, which carries relTrans, fires only when Bough
    /// has a matrix; a null matrix makes the whole call a no-op.
    /// </summary>
    public virtual void TransformCoordinates(Matrix4 relTrans)
    {
      if (Bough.Matrix != null)
      {
        Matrix34 matrix = Bough.Matrix * relTrans.GetMatrix34();
        Bough.TransformCoordinates(true, matrix);
        AECEvents.FireOnCreateBoxElement(this, new AECEventArgs(relTrans));
      }
    }

    /// <summary>
    /// The base class moves its own state first. The translation is then turned into a Matrix4 and
    /// applied to Bough through TransformCoordinates.
    /// </summary>
    public override void Move(Vector3 translation, bool createUndoEntry)
    {
      base.Move(translation, createUndoEntry);
      TransformCoordinates(Matrix4.Translation(translation.x, translation.y, translation.z));
    }

    /// <summary>
    /// Same pattern as Move: the rotation about center and axis by angle becomes a relative Matrix4
    /// that is applied to Bough.
    /// </summary>
    public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
    {
      base.Rotate(center, axis, angle, createUndoEntry);
      Matrix4 relTrans = Matrix4.Rotation(center, axis, angle);
      TransformCoordinates(relTrans);
    }

    public override void Mirror(Vector3 center, Vector3 axis, bool createUndoEntry)
    {
    }

    public override void Mirror(Plane plane, bool createUndoEntry)
    {
    }

    /// <summary>
    /// Transforms the component - generic start reference point is default in 0,0,0
    /// </summary>
    /// <param name="matrix">change of location</param>
    /// <param name="createUndoEntry">trigger flag</param>
    public override void Transform(Matrix4 matrix, bool createUndoEntry)
    {
      // Unlike TransformCoordinates, this neither checks Bough.Matrix for null nor fires the
      // create-box event.
      base.Transform(matrix, createUndoEntry);
      Matrix34 newMatrix = Bough.Matrix * matrix.GetMatrix34();
      Bough.TransformCoordinates(true, newMatrix);
    }

    /// <summary>
    /// This method may be called when the document assigned to the currect element
    /// is loaded from file or generally when the references are being reconstructed
    /// because of paste or Redo-specific reasons.
    /// </summary>
    public override void OnReconstructReferences()
    {
      try
      {
        // Any exception in these steps is logged with its stack trace and is not rethrown, so
        // later steps are skipped without the caller being told.
        base.OnReconstructReferences();
        AECProperties aeCproperties = GetAECProperties;
        if (aeCproperties != null)
        {
          aeCproperties.Materials.UpdateVisuMaterials(visualizationMaterials);
        }
        // Places Bough under the root of a fresh NcTree and keeps the node returned by
        // InsertBough, so Bough belongs to a tree after loading, pasting or redo.
        if (Bough != null)
        {
          NcTree tree = new NcTree();
          Bough = tree.Root.InsertBough(Bough);
        }
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// This method may be called when the document assigned to the currect element
    /// is loaded from file or generally when the references are being reconstructed
    /// because of paste or Redo-specific reasons.
    /// </summary>
    public override void OnReconstructSolidGeometry()
    {
      // The base reconstruction runs before the solids are rebuilt from Bough.
      base.OnReconstructSolidGeometry();
      ConstructSolidGeometry();
    }

    /// <summary>
    /// Indicates if this element may also be changed by a given modification.
    /// </summary>
    /// <param name="modification"></param>
    /// <returns></returns>
    public override bool IsMutableBy(Modifications modification)
    {
      // Returns true if the modification contains any of Move, Rotate, Mirror, MirrowX, Delete,
      // Scale or Stretch. The checks follow each other with no side effects, so their order does
      // not change the result.
      if (FlagSet.AnyFlagsSet(modification, Modifications.Move))
      {
        return true;
      }

      if (FlagSet.AnyFlagsSet(modification, Modifications.Rotate))
      {
        return true;
      }

      if (FlagSet.AnyFlagsSet(modification, Modifications.Mirror | Modifications.MirrowX | Modifications.Delete))
      {
        return true;
      }

      if (FlagSet.AnyFlagsSet(modification, Modifications.Scale | Modifications.Mirror | Modifications.Stretch))
      {
        return true;
      }

      return false;
    }

    /// <summary>
    /// Retrieves the origin of toggle mutations.
    /// </summary>
    /// <param name="modification"></param>
    /// <returns></returns>
    public override Vector3 GetMutationOrigin(Modifications modification)
    {
      // Prefers the origin of the box frame from GetBoxParameter and falls back to Bough's own
      // matrix origin. If anything throws, for example because Bough is null, the error is logged
      // and a new default Vector3 is returned.
      try
      {
        Matrix34 matrix;
        Vector3 boxSize;
        if (GetBoxParameter(out matrix, out boxSize))
        {
          return matrix.Origin;
        }
        return Bough.Matrix.Origin;
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return new Vector3();
      }
    }
    /// <summary>
    /// Adds the origin of all parts to the given collection. The parameter toggleOffsets will not be cleared before adding. 
    /// Call ComputeToggleOffsets on a selection to work with this function.
    /// </summary>
    /// <param name="toggleOffsets"></param>
    /// <param name="modification"></param>
    /// <returns></returns>
    public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
    {
      // When box parameters can be found, the list's previous contents are cleared and replaced by
      // one default Vector3. When they cannot, the list is left untouched and false is returned.
      Matrix34 matrix;
      Vector3 boxSize;
      if (GetBoxParameter(out matrix, out boxSize))
      {
        toggleOffsets.Clear();
        toggleOffsets.Add(new Vector3());
        return true;
      }
      return false;
    }

    #region --- Helpers ---

    #region --- Props ---

    public bool IsTimber
    {
      get
      {
        try
        {
          // Typ from 10000 through 10199 inclusive counts as true. An exception while reading
          // Bough gives false.
          return Bough.Typ >= 10000 && Bough.Typ <= 10199;
        }
        catch
        {
          return false;
        }
      }
    }
    public bool IsPanel
    {
      // True for Typ from 10401 through 10499 inclusive. This getter has no try/catch, so a
      // failure to read Bough propagates to the caller.
      get { return Bough.Typ >= 10401 && Bough.Typ <= 10499; }
    }
    /// <summary>
    /// Returns a measurement line on the top side of this element
    /// </summary>
    /// <returns></returns>
    public virtual RayXYZ GetMeasurementLineOnTop()
    {
      try
      {
        // Builds an automatically chosen reference page on Bough and takes the ray at half the
        // page's Y size and half its Z size. For a page of sizeY 0.2 and sizeZ 0.3, that is
        // GetRay(0.1, 0.15). Errors are logged and give null.
        NcPage page = new NcPage(Bough, eRefPageTyp.Auto, true);
        return page.GetRay(0.5 * page.sizeY, 0.5 * page.sizeZ);
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.Message, LoggingType.Error);
        return null;
      }
    }
    /// <summary>
    /// Returns a measurement line on the bottom side of this element
    /// </summary>
    /// <returns></returns>
    public virtual RayXYZ GetMeasurementLineOnBot()
    {
      try
      {
        NcPage page = new NcPage(Bough, eRefPageTyp.Auto, true);
        // Same page as the top line, but with Z negated: for sizeY 0.2 and sizeZ 0.3 it calls
        // GetRay(0.1, -0.15).
        return page.GetRay(0.5 * page.sizeY, -0.5 * page.sizeZ);
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.Message, LoggingType.Error);
        return null;
      }
    }
    /// <summary>
    /// Handles the trimming along both planes of the element.
    /// </summary>
    /// <param name="pl1"></param>
    /// <param name="pl2"></param>
    /// <param name="refPt"></param>
    /// <param name="distance"></param>
    /// <param name="addCut"></param>
    public bool TrimmCut(PlanePN pl1, PlanePN pl2, Vector3 refPt, double distance, bool addCut)
    {
      // Passes both planes, the reference point, distance and addCut straight to
      // CncSaws.CNC_PlaceSaw on Bough. The return value only reports whether that call threw.
      try
      {
        CncSaws.CNC_PlaceSaw(Bough, refPt, pl1, pl2, distance, addCut);
        return true;
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return false;
      }
    }
    /// <summary>
    /// Geschnitten - parameter Line3
    /// </summary>
    /// <param name="line"></param>
    /// <param name="piercingPoint"></param>
    /// <returns></returns>
    public bool IsPiercing(Line3 line, ref Vector3 piercingPoint)
    {
      try
      {
        // The ray starts at p1 and points toward p2. A hit only counts when its distance along the
        // normalized direction lies strictly between 1e-05 and the segment length minus 1e-05.
        Ray r = new Ray(line.p1, line.p2 - line.p1);
        double sectionLength = line.Length;

        ISceneNode visuObject = GetVisualizationObject();

        if (visuObject != null)
        {
          ISceneNode objectHit = null;
          Vector3 u = new Vector3();
          Vector3 v = new Vector3();
          Vector2 t = new Vector2();
          int faceIndex = -1;

          // The intersection's hit point is taken from u. Its distance along the ray is the
          // projection of (u - origin) onto the unit direction. For a line of length 2, a hit at
          // 1.0 is returned, while hits at 0 or 2 are rejected as endpoint touches.
          Vector3 dir = Vector3.Normalize(r.direction);
          if (visuObject.GetRayIntersection(r, ref objectHit, u, v, t, out faceIndex))
          {
            // A direction with a squared length of 1e-08 or less is treated as degenerate and
            // gives no hit.
            if (Vector3.DotProduct(dir, dir) > 1e-08)
            {
              double dis = Vector3.DotProduct(dir, u - r.origin);

              if (dis > 1e-05 && dis < sectionLength - 1e-05)
              {
                piercingPoint.CopyValuesFrom(u);
                return true;
              }
            }
          }
        }
        return false;
      }
      catch
      {
        return false;
      }

    }
    #endregion

    #region --- Representations ---
    /// <summary>
    /// 2d/3d view - pre-viewing
    /// </summary>
    /// <param name="viewMan"></param>
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      try
      {
        // Without built solids there is nothing to draw, and the base 2D representation is not
        // inserted either.
        if (solids == null)
        {
          return;
        }
        if (solids.Count < 1)
        {
          return;
        }

        // In top view, every face polygon with at least one contour is inserted as visible,
        // selectable and snappable. Elements flagged geometrical-manual are drawn with 0.25-wide
        // RoyalBlue lines instead of default lines.
        if (viewMan is ViewManTopView)
        {
          bool manuell = NcBeamProperties.IsManuel(ComponentManuelFlags.geometrical);
          LineProperties lineProp = null;
          if (manuell)
          {
            lineProp = new LineProperties(0.25F, Color.RoyalBlue);
          }
          else
          {
            lineProp = new LineProperties();
          }

          foreach (Solid s in solids)
          {
            foreach (Poly3Ex polyEx in s.FacesPolys())
            {
              if (polyEx.Contours.Count >= 1)
              {
                viewMan.InsertPoly3Ex(this, polyEx, lineProp, new HatchFillProperties(), V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable);
              }
            }
          }
        }
        else if (viewMan is ViewManSection)
        {
          // In section view, an event listener may supply the line style. When it does and the
          // element is geometrically manual, a clone of that style is widened by 0.2, so the
          // listener's own object is not changed. With no style from the listener, the same
          // RoyalBlue-or-default choice as in top view applies.
          bool manuell = FlagSet.AnyFlagsSet(NcBeamProperties.ManuelStatus, (int)ComponentManuelFlags.geometrical);
          AECEventArgs ev = new AECEventArgs(viewMan, eAECEventArgsDescription.eInsertedRep2D);
          AECEvents.FireOnLineStyleChangeBaseObject(this, ev);
          if (ev.returnedData is LineProperties)
          {
            LineProperties lineProperties = ev.returnedData as LineProperties;
            if (manuell)
            {
              LineProperties lineProperties2 = (LineProperties)lineProperties.Clone();
              lineProperties2.Width = lineProperties.Width + 0.2F;
              lineProperties = lineProperties2;
            }
            InsertSolid2DRep(viewMan, lineProperties, Torvolio.CyCore.Hatchures.HatchFillProperties.Default);
          }
          else
          {
            LineProperties lineProp = null;
            if (manuell)
            {
              lineProp = new LineProperties(0.25F, Color.RoyalBlue);
            }
            else
            {
              lineProp = new LineProperties();
            }
            InsertSolid2DRep(viewMan, lineProp, Torvolio.CyCore.Hatchures.HatchFillProperties.Default);
          }
        }
        else
        {
          base.Insert2DRep(viewMan);
        }
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Any failure in the base 3D insertion is logged and does not reach the caller.
    /// </summary>
    public override void Insert3DRep(ViewMan3D viewMan)
    {
      try
      {
        base.Insert3DRep(viewMan);
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }

    public override ISceneNode GetVisualizationObject()
    {
      // Bore holes (client type 600) get black 3D lines added once per visualization object, and
      // errors are ignored.
      base.GetVisualizationObject();
      // boreHoleVisuObject records which visualization object already received the bore lines.
      // Comparing references means a newly created visualization object gets its lines again,
      // while repeated calls on the same object add nothing.
      if (visualizationObject == null || ReferenceEquals(visualizationObject, boreHoleVisuObject))
      {
        return visualizationObject;
      }
      boreHoleVisuObject = visualizationObject;
      try
      {
        foreach (NcNode client in Bough.Clients)
        {
          if (client.Typ == 600)
          {
            NcBaseObjCollection objColl = new NcBaseObjCollection();
            // Collects every SolidLine below a Typ 600 client, searching recursively, and copies
            // each line's endpoints into a black ColoredLine3 attached to the visualization
            // object.
            client.FindObjects(ref objColl, typeof(SolidLine), true);
            foreach (object o in objColl)
            {
              Line3 boreHole = ((SolidLine)o).GetLine();
              if (boreHole != null)
              {
                ColoredLine3 visuLine = new ColoredLine3();
                visuLine.Color = new Torvolio.CyVisu.Color4(Color.Black);
                visuLine.Line.p1.CopyValuesFrom(boreHole.p1);
                visuLine.Line.p2.CopyValuesFrom(boreHole.p2);
                visuLine.ParentNode = this.visualizationObject;
                this.visualizationObject.Lines3D.Add(visuLine);
              }
            }
          }
        }
      }
      catch
      {

      }
      return visualizationObject;
    }
    public void CreateAECNcNodeElementViewObject()
    {
      try
      {
        // The element is removed from the views before its geometry is rebuilt and is inserted
        // again afterwards, so the views pick up the new solids. Errors are logged.
        Document.ViewManRemove(this, true);
        ConstructSolidGeometry();
        Document.ViewManInsert(this, true);
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }
    public override object GetRebuildElement(object sender, TreeMutationReason reason)
    {
      // A model-level rebuild marks a parent BaseBeamArea as geometrically manual. Only the direct
      // parent is checked, not earlier ancestors.
      if (reason == TreeMutationReason.Model)
      {
        BaseBeamArea beamArea = Parent as BaseBeamArea;
        if (beamArea != null)
        {
          beamArea.SetManuel(ComponentManuelFlags.geometrical);
        }
      }
      return base.GetRebuildElement(sender, reason);
    }

    /// <summary>
    /// Workaround in order to deign timbers just like components
    /// </summary>
    public void CallUpdateModifiedObjectChanged()
    {
      // Sends a Modified event with this element as sender. In UpdateModified this disposes the
      // visualization object, rebuilds the solids and refreshes the views.
      UpdateModified(new BaseObjectEventArgs(this, BaseObjectEventDescription.Modified, null));
    }

    #endregion
    /// <summary>
    /// Wird aufgerufen, wenn Objekte in die Zwischenablage kopiert wurden.
    /// Standardmäßig bekommt das kopierte Objekt das Manuell-Flag 'Copied'.
    /// </summary>
    /// <param name="eventArgs"></param>
    public override void OnPastedObject(CopyObjectsEventArgs eventArgs)
    {
      // Every pasted copy gets the copied manual flag after the base handling.
      base.OnPastedObject(eventArgs);
      SetManuel(ComponentManuelFlags.copied);
    }

    #region --- Updating ---
    public override void UpdateModified(BaseObjectEventArgs eventArgs)
    {
      try
      {
        // Only events whose sender is an AECNcNodeElement get special handling.
        // base.UpdateModified runs at the end in every case, even after a logged exception.
        if (eventArgs.Sender is AECNcNodeElement)
        {
          switch (eventArgs.Description)
          {
            case BaseObjectEventDescription.Modified:
              {
                // Modified: the old scene object is disposed and the solids are rebuilt before the
                // element is taken out of the views and put back in. A non-reactive change also
                // sets the geometrical bit directly on the parent area's
                // DivideProperties.ManuelStatus.
                if (visualizationObject != null)
                {
                  DisposeVisualizationObject(false);
                }
                ConstructSolidGeometry();
                Document.ViewManRemove(this, true);
                Document.ViewManInsert(this, true);
                if (!eventArgs.Reactive)
                {
                  // bei Änderungsmanager muss dies trotzdem true sein
                  BaseBeamArea beamArea = Parent as BaseBeamArea;
                  if (beamArea != null)
                  {
                    beamArea.DivideProperties.ManuelStatus |= (int)ComponentManuelFlags.geometrical;
                  }
                }
                break;
              }
            case BaseObjectEventDescription.Removed:
              {
                // Aus Sicht des des Bezugsobjektes
                AECElement parent = Parent as AECElement;
                // Removed: non-reactive removals mark the parent area as manual and raise an
                // insert event naming this element. The element is then detached from a parent
                // that is a tree element. Reactive removals do nothing here.
                if (!eventArgs.Reactive)
                {
                  // Die Dachstruktur als manuell markieren
                  BaseBeamArea beamArea = Parent as BaseBeamArea;
                  if (beamArea != null)
                  {
                    beamArea.SetManuel(ComponentManuelFlags.geometrical);
                  }
                  AECEventArgs e = new AECEventArgs(this, eAECEventArgsDescription.eRoofExCreateRoofStructureTimbers);
                  AECEvents.FireOnInsertBaseObject("AECNcNodeElement.UpdateModified.ObjectDocRemoved", e);
                  if (parent != null && parent.IsTreeElement)
                  {
                    parent.RemoveChildElement(this, false);
                  }
                }
                break;
              }
            case BaseObjectEventDescription.Moved:
            case BaseObjectEventDescription.Rotated:
            case BaseObjectEventDescription.Mirrored:
              {
                // Moved, rotated and mirrored elements mark their parent BaseBeamArea as
                // geometrically manual, unless the change is reactive.
                if (!eventArgs.Reactive)
                {
                  // Die Dachstruktur als manuell markieren
                  BaseBeamArea beamArea = Parent as BaseBeamArea;
                  if (beamArea != null)
                  {
                    beamArea.SetManuel(ComponentManuelFlags.geometrical);
                  }
                }
                break;
              }
            default: break;
          }
        }
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
      base.UpdateModified(eventArgs);
    }

    #endregion

    public override void ConstructSolidGeometry()
    {
      try
      {
        // Clears the old scene object and solids first, so an early return leaves the element with
        // no geometry rather than stale geometry. Without AECProperties nothing is rebuilt.
        if (visualizationObject != null)
        {
          DisposeVisualizationObject(false);
        }
        ClearSolidGeometry();
        AECProperties aeCproperties = GetAECProperties;
        if (aeCproperties == null)
        {
          return;
        }
        int matIndex = -1;
        // The first material's visualization index becomes Bough's MaterialID. If there are no
        // materials, -1 is used.
        if (aeCproperties.Materials.Count > 0)
        {
          matIndex = aeCproperties.Materials[0].VisuMaterialIndex;
        }
        // When external result objects are set, their solids replace the NC tree evaluation
        // entirely. Each entry must be a SolidObj or the cast throws and the error is logged. The
        // viewTypeFlags extras below are not added in this case.
        if (mExternResultObjs != null)
        {
          foreach (object o in mExternResultObjs)
          {
            Solid basicSolid = ((SolidObj)o).mCySolid;
            solids.Add(basicSolid);
          }
          return;
        }

        // Bough is evaluated inside its own parent tree. A detached Bough is first inserted into a
        // new NcTree, and the inserted node replaces Bough.
        NcTree tree = Bough.GetParentTree() as NcTree;
        if (tree == null)
        {
          tree = new NcTree();
          Bough = tree.Root.InsertBough(Bough);
        }

        NcBaseObj n = Bough;
        n.MaterialID = matIndex;
        // Writes the current cross-section width and height into the WY and HZ parameters before
        // the tree creates its solids, so the solids use the element's present dimensions.
        n.Parameter.Set(new NcPara("WY", this.CrossSectionWidth));
        n.Parameter.Set(new NcPara("HZ", this.CrossSectionHeight));
        SolidObjCollection solidObjCollection = tree.CreateSolids(null);
        // Bit 1 of viewTypeFlags suppresses the normal solids. Each solid that is kept gets the
        // inverse of its SolidObj matrix as its inverted texture matrix, and a create-box event
        // carries the whole collection.
        if (!FlagSet.AnyFlagsSet(viewTypeFlags, 1) && solidObjCollection != null)
        {
          foreach (SolidObj curSolidObj in solidObjCollection)
          {
            Solid s = curSolidObj.mCySolid;
            s.TextureMatrixInverted = Matrix34.Invert(curSolidObj.mMatrix);
            solids.Add(s);
          }
          AECEvents.FireOnCreateBoxElement(this, new AECEventArgs(solidObjCollection));
        }

        // Bit 4 adds a thin cylinder built from the box frame. Its radius is 0.01, or a third of
        // the smaller cross-section side when that is less. For width 0.12 and height 0.2, that
        // gives min(0.01, 0.04) = 0.01. The length is box.x + 0.02, and shifting it by -0.01 along
        // Z splits the extra 0.02 between both ends before the rotation and the box matrix place
        // it.
        if (FlagSet.AnyFlagsSet(viewTypeFlags, 4))
        {
          Matrix34 mat;
          Vector3 box;
          GetBoxParameter(out mat, out box);

          double radius = Util.Min(this.CrossSectionWidth, this.CrossSectionHeight);
          double bigness = Util.Min(0.01, radius / 3);
          Solid s = new Solid();
          s.Cylinder(bigness, box.x + 2 * 0.01);
          s.Translate(0, 0, -0.01);
          s.Rotate(0, -Math.PI / 2, 0);
          s.Transform(new Matrix4(mat));
          solids.Add(s);
        }
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }
    /// <summary>
    /// Reads the flag from the first ComponentBaseProperties in Properties. Returns false if there
    /// is none or if an exception occurs.
    /// </summary>
    public bool IsManuel(ComponentManuelFlags flag)
    {
      try
      {
        ComponentBaseProperties props = null;
        foreach (BaseProperties prop in Properties)
        {
          props = prop as ComponentBaseProperties;
          if (props != null)
          {
            break;
          }
        }
        return props != null && FlagSet.AnyFlagsSet(props.ManuelStatus, (int)flag);
      }
      catch
      {
        return false;
      }
    }
    /// <summary>
    /// Sets the flag on the first ComponentBaseProperties and raises an insert event whose
    /// returnedData holds the flag. Nothing happens if there is no such entry, and exceptions are
    /// ignored.
    /// </summary>
    public virtual void SetManuel(ComponentManuelFlags flag)
    {
      try
      {
        ComponentBaseProperties props = null;
        foreach (BaseProperties prop in Properties)
        {
          props = prop as ComponentBaseProperties;
          if (props != null)
          {
            break;
          }
        }
        if (props != null)
        {
          props.SetManuelFlag(flag);
          AECEventArgs ev = new AECEventArgs(this, eAECEventArgsDescription.eRoofExCreateRoofStructureTimbers);
          ev.returnedData = flag;
          AECEvents.FireOnInsertBaseObject("AECNcNodeElement.SetManuel", ev);
        }
      }
      catch
      {

      }
    }
    /// <summary>
    /// Clears a single flag on the first ComponentBaseProperties. No event is raised, unlike
    /// SetManuel.
    /// </summary>
    public virtual void RemoveManuelFlag(ComponentManuelFlags flag)
    {
      try
      {
        ComponentBaseProperties props = null;
        foreach (BaseProperties prop in Properties)
        {
          props = prop as ComponentBaseProperties;
          if (props != null)
          {
            break;
          }
        }
        if (props != null)
        {
          props.RemoveManuelFlag(flag);
        }
      }
      catch
      {

      }
    }
    /// <summary>
    /// Delegates to the first ComponentBaseProperties to clear its geometrical flags. No event is
    /// raised and exceptions are ignored.
    /// </summary>
    public virtual void RemoveAllGeometricalFlags()
    {
      try
      {
        ComponentBaseProperties props = null;
        foreach (BaseProperties prop in Properties)
        {
          props = prop as ComponentBaseProperties;
          if (props != null)
          {
            break;
          }
        }
        if (props != null)
        {
          props.RemoveAllGeometricalFlags();
        }
      }
      catch
      {

      }
    }
    //Speziell Mehrfachauswahl mit Box schlägt fehl (einer der ausgewählten sind abgeschnittene Kanthölzer)
    private bool TryGetBoxSolidInfo(ref Matrix34 matrix, ref Vector3 boxSize)
    {
      // Only applies when Bough's first solid is a SolidBrick. The frame and size are then read
      // from a reference page at the beginning of the node, with sizes in X, Y, Z order. An empty
      // Solids list throws, and the exception is logged and returns false.
      try
      {
        if ((Bough.Solids[0] is SolidBrick) == false)
        {
          return false;
        }
        NcPage page = new NcPage(Bough, eRefPageTyp.Begin, true);
        matrix = page.matrix;
        boxSize = new Vector3(page.sizeX, page.sizeY, page.sizeZ);
        return true;
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return false;
      }
    }
    /// <summary>
    /// Both outputs start as null. The brick page is tried first. Otherwise a clone of Bough's
    /// matrix is used with size (LX parameter, cross-section width, cross-section height), and the
    /// result reports whether that clone is non-null.
    /// </summary>
    public bool GetBoxParameter(out Matrix34 matrix, out Vector3 boxSize)
    {
      matrix = null;
      boxSize = null;
      try
      {
        if (this.TryGetBoxSolidInfo(ref matrix, ref boxSize) == true)
        {
          return true;
        }

        matrix = Bough.Matrix.Clone() as Matrix34;
        boxSize = new Vector3(Bough.GetParaDouble("LX"), this.CrossSectionWidth, this.CrossSectionHeight);
        return matrix != null;
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return false;
      }
    }
    /// <summary>
    /// Sets onBegin to true when refPoint is closer to the box origin than to the end point
    /// returned by MultPointX(boxSize.x). For example, an origin at 0 with length 4 and refPoint at
    /// 1 gives distances 1 and 3, so onBegin is true. onBegin is left unchanged when false is
    /// returned.
    /// </summary>
    public bool GetBoxParameter(out Matrix34 matrix, out Vector3 boxSize, Vector3 refPoint, ref bool onBegin)
    {
      if (!GetBoxParameter(out matrix, out boxSize))
      {
        return false;
      }
      if (refPoint == null)
      {
        return false;
      }
      double dis_begin = refPoint.GetDistanceTo(matrix.Origin);
      double dis_end = refPoint.GetDistanceTo(matrix.MultPointX(boxSize.x));
      onBegin = (dis_begin < dis_end);
      return true;
    }
    public Vector3 GetBBoxSize()
    {
      try
      {
        NcNode node = Bough;
        // Only Typ 10000 through 11000 inclusive is measured. The first argument to
        // BeamGetLocalBox is true when the node has no SolidObject. The size is max minus min, and
        // every other case, including exceptions, gives null.
        if (node.Typ >= 10000 && node.Typ <= 11000)
        {
          Vector3 minBox = null;
          Vector3 maxBox = null;
          Matrix34 localMatrix = null;
          if (node.BeamGetLocalBox(node.SolidObject == null, ref minBox, ref maxBox, ref localMatrix))
          {
            return maxBox - minBox;
          }
        }
        return null;
      }
      catch
      {
        return null;
      }
    }
    public List<NcNode> GetCncOperationList()
    {
      try
      {
        List<NcNode> cncObjs = new List<NcNode>();
        foreach (NcNode client in Bough.Clients)
        {
          // Only clients with Typ from 0 through 9999 are collected, keeping their original order.
          // An exception returns null instead of a partial list.
          if (client.Typ >= 0 && client.Typ <= 9999)
          {
            cncObjs.Add(client);
          }
        }
        return cncObjs;
      }
      catch
      {
        return null;
      }
    }
    public string GetPostitionNumber(eBeamPositionType type)
    {
      try
      {
        string pos = null;
        // Each supported position type maps to a fixed attribute key on Bough. Unsupported types,
        // a missing attribute or an exception give null.
        switch (type)
        {
          case eBeamPositionType.eTimberHandCutDescriptionList:
            pos = "TLIST_POS";
            break;
          case eBeamPositionType.eTimberJoineryMachineList:
            pos = "CNC_POS";
            break;
          default:
            return null;
        }
        NcAttribute attr = Bough.Attributes.Find(pos);
        if (attr == null)
        {
          return null;
        }
        return attr.mVal;
      }
      catch
      {
        return null;
      }
    }
    public static bool MoveAxis(NcNode node, int refPoint)
    {
      try
      {
        // Uses the node's first solid if it is a SolidBrick or, failing that, a
        // SolidPolyAlongSpline. Existing movements are cleared, so only one translation remains
        // afterwards.
        NcBaseSolid sl = node.Solids[0] as SolidBrick;
        if (sl == null)
        {
          sl = node.Solids[0] as SolidPolyAlongSpline;
        }
        if (sl != null)
        {
          sl.Movements.Clear();
          // Each reference point adds a translation as parameter expressions: half the length
          // along X, plus or minus half of Wy, and plus or minus half of HZ. For eCenter this is
          // ("0.5*&LX", "0", "0"). An unlisted value leaves the movements empty, yet movements and
          // parameters are still recomputed and true is returned.
          switch (refPoint)
          {
            case (int)Axis.ReferencePoint.eTopMid:
              sl.Movements.AddTranslation("0.5*&LX", "0", "-0.5*&HZ");
              break;
            case (int)Axis.ReferencePoint.eBottomLeft:
              sl.Movements.AddTranslation("0.5*&LX", "0.5*&Wy", "-0.5*&HZ");
              break;
            case (int)Axis.ReferencePoint.eBottomRight:
              sl.Movements.AddTranslation("0.5*&LX", "-0.5*&Wy", "-0.5*&HZ");
              break;
            case (int)Axis.ReferencePoint.eTopCenterMid:
              sl.Movements.AddTranslation("0.5*&LX", "0", "0.5*&HZ");
              break;
            case (int)Axis.ReferencePoint.eTopLeft:
              sl.Movements.AddTranslation("0.5*&LX", "0.5*&Wy", "0.5*&HZ");
              break;
            case (int)Axis.ReferencePoint.eTopRight:
              sl.Movements.AddTranslation("0.5*&LX", "-0.5*&Wy", "0.5*&HZ");
              break;
            case (int)Axis.ReferencePoint.eMidLeft:
              sl.Movements.AddTranslation("0.5*&LX", "0.5*&Wy", "0");
              break;
            case (int)Axis.ReferencePoint.eMidRight:
              sl.Movements.AddTranslation("0.5*&LX", "-0.5*&Wy", "0");
              break;
            case (int)Axis.ReferencePoint.eCenter:
              sl.Movements.AddTranslation("0.5*&LX", "0", "0");
              break;
          }
          node.ComputeMovementsAndParameter();
          return true;
        }
        return false;
      }
      catch (Exception ex)
      {
        Logging.Log(null, ex.StackTrace, LoggingType.Error);
        return false;
      }
    }
    public bool MoveAxis(int refPoint)
    {
      // Only after the axis has moved does the element rebuild its solids and mark itself
      // geometrically manual.
      if (MoveAxis(Bough, refPoint))
      {
        ConstructSolidGeometry();
        SetManuel(ComponentManuelFlags.geometrical);
        return true;
      }
      return false;
    }
    public Matrix34 GetMatrixFromAxis(Vector3 axP1, Vector3 axP2)
    {
      // Builds the frame through Matrix34.FromTwoPoints from the two axis points and does not use
      // any element state.
      Matrix34 axTm = Matrix34.FromTwoPoints(axP1, axP2);
      return axTm;
    }
    public void CopyMaterialFrom(AECMaterial material)
    {
      if (material == null)
      {
        return;
      }
      try
      {
        if (material != null)
        {
          // Copies the given values into the existing beam material instead of replacing it. The
          // material's index is then reset, and the visualization list is emptied and refilled
          // from that one material.
          AECMaterial mat = NcBeamProperties.Material as AECMaterial;
          mat.CopyValuesFrom(material);
          mat.ResetVisuMaterialIndex();
          visualizationMaterials.Clear();
          mat.UpdateVisuMaterials(visualizationMaterials);
        }
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }
    #endregion

    #region --- Properties ---
    public virtual Line3 EdgeCoords
    {
      get
      {
        return null;
      }
      set { }
    }
    public virtual bool IsManualPossible
    {
      get
      {
        // A hard manual setting always wins. Without it, the result follows the geometrical manual
        // flag. The setter only changes the hard setting.
        if (!bHardManual)
        {

          if (IsManuel(ComponentManuelFlags.geometrical))
          {
            return true;
          }
          return false;
        }
        else
          return bHardManual;
      }
      set
      {
        bHardManual = value;
      }
    }
    public abstract override object Clone();
    public abstract override object CloneUndo();
    public abstract eBeamDrawingType BeamDrawingType
    {
      get;
    }
    public abstract double CrossSectionHeight
    {
      get;
    }
    public abstract double CrossSectionWidth
    {
      get;
    }
    public abstract Transform3D TextureTransform
    {
      get;
    }
    public AECProperties GetAECProperties
    {
      get
      {
        // Returns the first AECProperties found, or null. Callers in this class skip material work
        // when it is null.
        foreach (BaseProperties prop in Properties)
        {
          AECProperties properties = prop as AECProperties;
          if (properties != null)
          {
            return properties;
          }
        }
        return null;
      }
    }
    public AECNcNodeElementProperties NcBeamProperties
    {
      get
      {
        // Checks the first entry first, then searches the rest. If no entry matches, a new
        // BaseNcBeamProperties is created and added to Properties, so reading this property can
        // change the properties list.
        AECNcNodeElementProperties cncBeamProps = Properties.Count > 0 ? Properties[0] as AECNcNodeElementProperties : null;
        if (cncBeamProps != null)
        {
          return cncBeamProps;
        }
        foreach (BaseProperties prop in Properties)
        {
          cncBeamProps = prop as AECNcNodeElementProperties;
          if (cncBeamProps != null)
          {
            return cncBeamProps;
          }
        }
        Logging.Log(this, "Grrr", LoggingType.Debug);

        cncBeamProps = new BaseNcBeamProperties(this.GetType(), eNcBeamTypes.FreeTimber, true);
        this.Properties.Add(cncBeamProps);
        return cncBeamProps;
      }
    }
    public NcNode Bough
    {
      get
      {
        // Both accessors go through NcBeamProperties, so reading or writing Bough can add a
        // fallback properties object.
        return NcBeamProperties.Bough;
      }
      set
      {
        NcBeamProperties.Bough = value;
      }
    }
    public override string ItemDescription
    {
      get
      {
        // Width and height are multiplied by 100 and formatted without decimals. Width 0.12 and
        // height 0.2 produce the Name followed by " 12/20".
        return NcBeamProperties.Name + " " + string.Format("{0:0}", NcBeamProperties.Width * 100) + "/" + string.Format("{0:0}", NcBeamProperties.Height * 100);
      }
    }
    public Torvolio.CaltaRa.Materials.IAECMaterial Material
    {
      get
      {
        AECProperties aeCproperties = GetAECProperties;
        if (aeCproperties == null)
        {
          return null;
        }
        // Returns the first material of the first AECProperties, cast to IAECMaterial, or null
        // when there are no AECProperties.
        return aeCproperties.Materials[0] as IAECMaterial;
      }
    }
    #endregion
    private void OnChangeTextureRepresentation()
    {
      // Only updates an existing visualization object and never builds a new one.
      if (this.visualizationObject == null)
      {
        return;
      }
      CheckSetTextureRecursive(this.visualizationObject);
    }
    private void CheckSetTextureRecursive(ISceneNode node)
    {
      try
      {
        if (node == null)
        {
          return;
        }
        // Nodes whose material index lies inside visualizationMaterials get that material and the
        // beam's texture transform. Out-of-range nodes, such as index -1, keep their look, but
        // their children are still visited depth-first.
        if (node.SolidMaterialIndex >= 0 && node.SolidMaterialIndex < this.visualizationMaterials.Count)
        {
          node.Material.CopyFrom(this.visualizationMaterials[node.SolidMaterialIndex], false);
          node.TextureTransform.CopyValuesFrom(NcBeamProperties.TextureTransform);
        }

        for (int i = 0; i < node.ChildCount; i++)
        {
          this.CheckSetTextureRecursive(node.GetChild(i));
        }
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }
    /// <summary>
    /// Bits 1 and 4 are read by ConstructSolidGeometry: bit 1 suppresses the tree solids, and bit 4
    /// adds the axis cylinder.
    /// </summary>
    public ToolMulti3D multiTool3D = null;
    public int viewTypeFlags = 0;
    /// <summary>
    /// When non-null, ConstructSolidGeometry takes its solids from these objects instead of
    /// evaluating Bough.
    /// </summary>
    protected SolidObjCollection mExternResultObjs = null;
    /// <summary>
    /// Backing value for IsManualPossible's setter. When it is true, IsManualPossible returns true
    /// regardless of flags.
    /// </summary>
    internal bool bHardManual = false;
    /// <summary>
    /// Not serialized, so after deserialization it is null, and the next GetVisualizationObject
    /// adds the bore-hole lines again.
    /// </summary>
    [NonSerialized]
    private ISceneNode boreHoleVisuObject = null;
  }
}
