/*
 * Models a flat-roof solar area: a contour polygon with a module grid, which lays out module-row
 * child elements and draws the area in 2D views and as a 3D scene node. Edits (move, rotate,
 * transform, reshape, applied dialog data) change the contour and the grid position together, then
 * go through UpdateContainedObjects. That call either updates the element tree or calls Rebuild,
 * which recomputes the grid and syncs the row children in InsertRows. The 3D node is dropped on
 * each rebuild and built lazily by GetVisualizationObject from the grid's fields, nodes, profile
 * axes and contour. Display numbering uses per-area offsets that are summed over all solar areas
 * on the same foil.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.PlugIns.SolarPlants.Resources;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed;
using System.Runtime.Serialization;

namespace Torvolio.PlugIns.SolarPlants.Flat
{
  [Serializable]
  public class BaseSolarArea : AECElement, IReshapeable, ICustomTaskProvider, IAECTreeElement, ISolidCursorProvider
  {
    /// <summary>
    /// Running total of grid systems in the solar areas that come before this one on its foil, set
    /// by UpdateDisplayIndexOffsets and added to label numbers.
    /// </summary>
    private int displaySystemIndexOffset_;
    /// <summary>
    /// Same running total as the system offset, but counting system sets instead of systems.
    /// </summary>
    private int displaySystemSetIndexOffset_;
    /// <summary>
    /// 2D outlines of modules, trays and profile axes, cleared and refilled whenever
    /// InsertModuleBodies builds a new scene node; moved into world coordinates at the end of that
    /// build.
    /// </summary>
    private readonly V2DObjectList displayList_ = new V2DObjectList();
    /// <summary>
    /// Raised after UpdateTree and after InsertModuleBodies finishes a non-working-plane build.
    /// </summary>
    public EventHandler AreaRebuilded;

    public BaseSolarArea(Document doc, IList propsList)
      : base(doc)
    {
      // Only properties whose BaseObjectType is exactly this class are taken; entries for
      // subclasses or other types in the list are skipped, and each match is cloned so the
      // template list is not shared.
      Type type = typeof (BaseSolarArea);
      foreach (object props in (IEnumerable) propsList)
      {
        if (props is BaseProperties && ((BaseProperties) props).BaseObjectType == type)
          this.objectProps.Add((BaseProperties) ((CyDialogData) props).Clone());
      }
      // Asks the host for the complex 2D representation, which goes through Insert2DRep rather
      // than a simple outline.
      this.ObjectFlags |= BaseObjectFlags.ComplexRepresentation2D;
    }

    public BaseSolarArea(BaseSolarArea source)
      : base((AECElement) source)
    {
    }

    public BaseSolarArea(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      // Objects that come back with saved flags keep them unchanged; only a stream with no flags
      // at all gets the default complex-2D flag.
      if (this.ObjectFlags != 0)
        return;
      this.ObjectFlags |= BaseObjectFlags.ComplexRepresentation2D;
    }

    protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      base.OnAppliedData(eventArgs);
      // A null or empty event means the data was applied outright. A tree element skips the
      // rebuild here, while a standalone area rebuilds its grid and rows.
      if (eventArgs == null || eventArgs.EventArgs == null)
      {
        if (this.IsTreeElement)
          return;
        this.Rebuild(true);
      }
      else
      {
        switch (eventArgs.EventArgs.Reason)
        {
          // Valid rebuilds the solid geometry and replaces the scene node. Update refreshes the
          // node in place. Any other reason does nothing beyond the base handling.
          case DialogChangeReason.Valid:
            this.ConstructSolidGeometry();
            this.visualizationObject = this.CreateVisualizationObject();
            break;
          case DialogChangeReason.Update:
            this.UpdateVisualizationObject();
            break;
        }
      }
    }

    private void InsertHatch(ViewMan2D viewMan, SolarAreaProperties props)
    {
      // Translucent blue fill: the alpha is set to 25 of 255 unless it already is 25. It is drawn
      // one priority below the element so the outlines and labels stay on top.
      HatchFillProperties fillProps = new HatchFillProperties(FillStyle.Solid, Color.Blue);
      if (fillProps.FillColor.A != (byte) 25)
      {
        Color color = Color.FromArgb(25, fillProps.FillColor);
        fillProps.FillColor = color;
      }
      viewMan.InsertPoly3Ex((BaseObject) this, props.Contour, props.AreaLineProps, (FillProperties) fillProps, V2DObjectBehaviorFlags.Active | V2DObjectBehaviorFlags.Snappable | V2DObjectBehaviorFlags.NotClippable, this.drawingPriority - 1);
    }

    public override void Insert2DRep(ViewMan2D viewMan)
    {
      SolarAreaProperties props = this.Props;
      if (props == null)
        return;
      // Called for its side effect: building the scene node also fills displayList_ and the
      // grid-based data that the 2D drawing below relies on.
      this.GetVisualizationObject();
      // Grids that return special values get an area-only 2D view with no module labels. Other
      // grids get the hatch plus per-field labels in top view.
      if (props.Grid.GetSpecialValues() != null)
      {
        if (viewMan is ViewManTopView)
        {
          this.InsertHatch(viewMan, props);
        }
        else
        {
          ViewManSection viewManSection = viewMan as ViewManSection;
          if (viewManSection != null)
          {
            // In section views the outline is drawn twice around the hatch, once clipped and once
            // unclipped, so it stays visible where the section clips it.
            viewMan.InsertPoly3Ex((BaseObject) this, props.Contour, props.AreaLineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.Active | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snappable);
            this.InsertHatch(viewMan, props);
            viewManSection.InsertPoly3ExNoClip((BaseObject) this, props.Contour, props.AreaLineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.Active | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snappable);
          }
        }
      }
      else if (viewMan is ViewManTopView)
      {
        this.InsertHatch(viewMan, props);
        this.InsertModuleGrid(viewMan);
      }
      else
      {
        // View managers that are neither top view nor section draw nothing for this element.
        if (!(viewMan is ViewManSection))
          return;
        // This sets the width on the shared properties object itself, so later draws also use
        // width 1.
        props.AreaLineProps.Width = 1f;
        viewMan.InsertPoly3Ex((BaseObject) this, props.Contour, props.AreaLineProps, HatchFillProperties.Empty, V2DObjectBehaviorFlags.Active | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snappable);
      }
    }

    public override void Insert3DRep(ViewMan3D viewMan)
    {
      try
      {
        ISceneNode visualizationObject = this.GetVisualizationObject();
        if (visualizationObject == null)
          return;
        visualizationObject.Selected = this.objectSelected;
        visualizationObject.Highlighted = this.objectHighlighted;
        viewMan.InsertVisualizationObject((BaseObject) this, visualizationObject);
      }
      catch (Exception ex)
      {
        Logging.Log((object) this, ex);
      }
    }

    public override Poly2 GetPoly2D(ViewMan2D viewMan)
    {
      SolarAreaProperties props = this.Props;
      // Only the outer contour (index 0) is returned. In top view, or with no view manager, it is
      // flattened along Z; section views first convert it to view coordinates.
      if (props != null && props.Contour.ContourCount > 0)
      {
        if (viewMan == null || viewMan is ViewManTopView)
          return new Poly2((IGeo3D) props.Contour[0], AxisType.Z);
        if (viewMan is ViewManSection)
          return new Poly2((IGeo3D) viewMan.WCtoViewManC(props.Contour[0]), AxisType.Z);
      }
      return base.GetPoly2D(viewMan);
    }

    public override void Move(Vector3 translation, bool createUndoEntry)
    {
      base.Move(translation, createUndoEntry);
      SolarAreaProperties props = this.Props;
      if (props == null)
        return;
      // Contour and grid origin are moved together so the module layout keeps its place relative
      // to the area outline.
      props.Contour.Translate(translation);
      props.Grid.Pos.Translate(translation);
      this.UpdateContainedObjects();
    }

    public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
    {
      SolarAreaProperties props = this.Props;
      if (props == null)
        return;
      // Same paired update as Move, using the same center, axis and angle for both contour and
      // grid origin.
      props.Contour.Rotate(center, axis, angle);
      props.Grid.Pos.Rotate(center, axis, angle);
      this.UpdateContainedObjects();
    }

    public override void Transform(Matrix4 matrix, bool createUndoEntry)
    {
      base.Transform(matrix, createUndoEntry);
      SolarAreaProperties props = this.Props;
      if (props == null)
        return;
      // The matrix is applied to both contour and grid origin so they stay aligned after scaling
      // or mirroring.
      props.Contour.Transform(matrix);
      props.Grid.Pos.Transform(matrix);
      this.UpdateContainedObjects();
    }

    public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
    {
      base.Reshape(reshapeData, createUndoEntry);
      SolarAreaProperties props = this.Props;
      if (props == null)
        return;
      Poly3 oldGeo = reshapeData.oldGeo as Poly3;
      Poly3 newGeo = reshapeData.newGeo as Poly3;
      // Both geometries must be Poly3 and an outer contour must exist. Only the outer contour is
      // replaced; hole contours keep their old points.
      if (oldGeo == null || newGeo == null || props.Contour.ContourCount < 1)
        return;
      props.Contour[0].CopyValuesFrom((IGeo3D) newGeo);
      this.UpdateContainedObjects();
    }

    private void UpdateContainedObjects()
    {
      // An area with a special-values grid that sits in an element tree is updated through the
      // tree: from the root with a Move mutation, or through its own bough if it is not the root.
      // Every other case falls back to a full Rebuild.
      if ((this.IsTreeElement || this.IsPartOfTree) && this.Props.Grid.GetSpecialValues() != null)
      {
        if (ReferenceEquals(this, this.GetRoot()))
        {
          object updateData = this.GetUpdateData(TreeMutationReason.Move);
          this.UpdateTree(Document.UndoMode.Previous, updateData, false, true, false);
        }
        else
          this.UpdateBough((AECElement) this, Document.UndoMode.Previous);
      }
      else
        this.Rebuild(true);
    }

    public override bool IsMutableBy(Modifications modification)
    {
      // Because && binds tighter than ||, stretch is always refused. Distribute X/Y is refused
      // only when there is no outer contour or its plane normal is not +Z; every other
      // modification is allowed.
      if ((modification & (Modifications.Stretch | Modifications.StretchPropagate)) != Modifications.None || (modification & (Modifications.DistributeX | Modifications.DistributeY)) != Modifications.None && (this.Props.Contour?.ContourCount == 0 || this.Props.Contour[0] == null || !this.Props.Contour[0].GetPolygonPlane().Normal.NearEqual(Vector3.unitZ)))
        return false;
      else
        return true;
    }

    public override ToolConstraint GetMutationConstraint(Tool tool, Modifications modification)
    {
      SolarAreaProperties props = this.Props;
      // Move, rotate, scale and mirror are kept in the plane of the area contour, so the tool
      // cannot lift the area off its own plane.
      if (props != null && ((modification & (Modifications.Move | Modifications.Rotate | Modifications.Scale | Modifications.Mirror)) != Modifications.None))
        return new ToolConstraintPlane(props.Contour.GetPolygonPlane());
      else
        return base.GetMutationConstraint(tool, modification);
    }

    public override object Clone()
    {
      // The copy gets a fresh Guid so it does not share an identity with the source.
      return new BaseSolarArea(this) { objectGuid = Guid.NewGuid() };
    }

    public virtual void RebuildTree(AECElement sender, object data)
    {
      try
      {
        // Rebuilds from the contour and grid; failures are written to the log at debug level with
        // only their stack trace.
        this.Rebuild(true);
      }
      catch (Exception ex)
      {
        Logging.Log((object) this, ex.StackTrace, LoggingType.Debug);
      }
    }

    public override object CloneUndo()
    {
      // The undo copy includes children. Its grid gets a module layout cache built for the copy,
      // then a rebuild, so the cache refers to the clone and not to this instance.
      BaseSolarArea result = this.CloneWithChildren((TypeList) null, true, (Type) null, true) as BaseSolarArea;
      if (result != null)
      {
        result.Props.Grid.CreateModuleLayoutCache(result);
        result.Props.Grid.Rebuild();
      }
      return result;
    }

    public override string GetTypeName(TypeNameCase nameCase)
    {
      switch (nameCase)
      {
        case TypeNameCase.Plural:
          return Strings.strSolarAreaPlural;
        case TypeNameCase.Genitive:
          return Strings.strSolarAreaGenitive;
        default:
          return Strings.strSolarAreaSingular;
      }
    }

    public override ISceneNode GetVisualizationObject()
    {
      if (this.visualizationObject == null)
      {
        // The node is built only once per lifetime. Rebuild and OnAppliedData drop or replace it,
        // and the next call builds a fresh one.
        this.visualizationObject = (ISceneNode) SceneManager.CreateGroupNode();
        this.visualizationObject.GUID = this.objectGuid;
        // Module bodies go in before the profile bodies; InsertModuleBodies returns early when the
        // node already has children, so this order matters.
        this.InsertModuleBodies();
        this.AddProfileBodies();
        this.visualizationObject.Selectable = true;
        // LockDispose is set once the node is complete.
        this.visualizationObject.LockDispose = true;
      }
      return this.visualizationObject;
    }

    public override void OnReconstructReferences()
    {
      // Order: plant type first, then a layout cache, then base reconstruction, then display
      // offsets; the cache is built again at the end, after the offsets are in place.
      this.Props.Grid.PlantTypeChanged(this.Props);
      this.Props.Grid.CreateModuleLayoutCache(this);
      base.OnReconstructReferences();
      this.UpdateDisplayIndexOffsets(false);
      this.Props.Grid.CreateModuleLayoutCache(this);
    }

    public override void OnReconstructSolidGeometry()
    {
      base.OnReconstructSolidGeometry();
      this.Rebuild(true);
    }

    public override void OnDeserializationFinished()
    {
      base.OnDeserializationFinished();
      // Only objects that carry parts-list properties are passed to PartsListCreator after
      // loading.
      if (!(this.Properties.GetTypedObject(typeof (SolarPlantPartsListProperties)) is SolarPlantPartsListProperties properties))
        return;
      PartsListCreator.FixAfterImportOrCopy((BaseObject) this, properties);
    }

    public bool IsModifiableBy(ReshapeModifications modification)
    {
      // Every reshape kind is accepted; which views may reshape is limited by AllowedViews
      // instead.
      return true;
    }

    public bool AlwaysReshape3D
    {
      get
      {
        return true;
      }
    }

    public IGeo3D GeometricData
    {
      get
      {
        SolarAreaProperties props = this.Props;
        if (props == null)
          return (IGeo3D) null;
        // Returns a copy of the outer contour, so changes to the result do not reach the stored
        // contour. Throws if the contour list is empty.
        return (IGeo3D) new Poly3(props.Contour[0]);
      }
    }

    public Plane ReshapePlane
    {
      get
      {
        SolarAreaProperties props = this.Props;
        if (props == null)
          return (Plane) null;
        // The copy is forced to clockwise winding before its plane is taken, so the plane normal
        // does not depend on how the stored contour is wound.
        return new Poly3(props.Contour[0])
        {
          Winding = WindingRule.Clockwise
        }.GetPolygonPlane();
      }
    }

    public bool IsReshapeableNumeric
    {
      get
      {
        return false;
      }
    }

    public AllowedReshapeViews AllowedViews
    {
      get
      {
        return AllowedReshapeViews.None;
      }
      set
      {
      }
    }

    public bool ResizeAtOnce
    {
      get
      {
        return false;
      }
    }

    public override bool AddToggleOffsets(Vector3List toggleOffsets, Modifications modification)
    {
      SolarAreaProperties props = this.Props;
      if (props == null)
        return false;
      // Adds one vector per outer-contour point, pointing from that point to the contour center.
      // For a 2×2 square at the origin, the corner (2,2,0) gives (-1,-1,0).
      Vector3 center = props.Contour.Contours[0].GetCenter();
      foreach (Vector3 point in props.Contour.Contours[0].Points)
        toggleOffsets.Add(center - point);
      return true;
    }

    public bool AddCustomTasks(CustomTaskList customTasks)
    {
      if (customTasks == null)
        throw new BaseArgumentNullException(nameof (customTasks));
      // Offers a single task that opens the AdjustLevel dialog.
      customTasks.Add(new CustomTask(Strings.mnuAdjustLevel, new EventHandler(this.AdjustLevel), Shortcut.None));
      return true;
    }

    [AssignableProperty(typeof (Torvolio.CaltaRa.ResourceHelper), "strCommonProps", AssignablePropertyType.All)]
    public SolarAreaProperties Props
    {
      get
      {
        // Null when no SolarAreaProperties is present; most members check for that and return
        // early.
        return this.objectProps.GetTypedObject(typeof (SolarAreaProperties)) as SolarAreaProperties;
      }
    }

    internal int DisplaySystemIndexOffset
    {
      get
      {
        return this.displaySystemIndexOffset_;
      }
      set
      {
        this.displaySystemIndexOffset_ = value;
      }
    }

    internal int DisplaySystemSetIndexOffset
    {
      get
      {
        return this.displaySystemSetIndexOffset_;
      }
      set
      {
        this.displaySystemSetIndexOffset_ = value;
      }
    }

    public void InitRows()
    {
      BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
      // Row children are collected first and changed afterwards, so the child list is not read and
      // changed in the same loop.
      foreach (IAECElement child in (Torvolio.CaltaRa.Collections.AECElementList) this.Children)
      {
        if (child is SolarModulRowElement moulRowElement)
          baseObjectCollList.Add((IBaseObject) moulRowElement);
      }
      foreach (IBaseObject iBaseObject in baseObjectCollList)
      {
        SolarModulRowProperties rowProps = ((SolarModulRowElement) iBaseObject).RowProps;
        if (rowProps != null)
        {
          // Each row loses its own spacing and the common-distance flag; InsertRows sets spacing
          // again from the grid layout.
          rowProps.DistanceToNext = 0.0;
          rowProps.UseCommonRowDistance = false;
        }
      }
    }

    public void Rebuild(bool contourChanged)
    {
      try
      {
        // The old scene node is disposed first, so the next GetVisualizationObject call builds one
        // that matches the new grid.
        this.DisposeVisualizationObject(true);
        SolarAreaProperties props = this.Props;
        if (props == null)
          return;
        // The grid is rebuilt only when the contour changed, but it is computed on every call when
        // computable. InsertRows then matches the row children to the computed fields.
        if (contourChanged && props.Grid.IsComputable)
          props.Grid.Rebuild();
        if (props.Grid.IsComputable)
          props.Grid.Compute();
        this.InsertRows();
      }
      catch
      {
      }
    }

    private SolarModulRowElement CreateRowElement(
      Type rowElementType,
      SolarModulRowProperties rowProps,
      int i,
      double[] grid)
    {
      // The row works on a copy of the template properties. Its spacing is taken from the grid
      // layout at row i. For example, i = 2 with layout [1.5, 0, 2.1] gives DistanceToNext 2.1 and
      // RowIndex 2.
      SolarModulRowProperties properties = new SolarModulRowProperties(rowProps);
      properties.DistanceToNext = grid[i];
      properties.RowIndex = i;
      SolarModulRowElement moulRowElement;
      // Only the two named generic types get their own class; any other requested type falls back
      // to the base row element.
      if (rowElementType == typeof (GenericFlatElement))
        moulRowElement = (SolarModulRowElement) new GenericFlatElement(this.Document, properties);
      else if (rowElementType == typeof (GenericFlatOpposedElement))
        moulRowElement = (SolarModulRowElement) new GenericFlatOpposedElement(this.Document, properties);
      else
        moulRowElement = new SolarModulRowElement(this.Document, properties);
      return moulRowElement;
    }

    internal void AddPlantPropsToRows(ISolarAreaPlantProperties props)
    {
      // All existing plant properties are collected and then removed, so the area holds at most
      // one after this call.
      BasePropertiesCollList propertiesCollList = new BasePropertiesCollList();
      foreach (BaseProperties property in this.Properties)
      {
        if (property is ISolarAreaPlantProperties)
          propertiesCollList.Add(property);
      }
      foreach (BaseProperties baseProperties in propertiesCollList)
        this.Properties.Remove(baseProperties);
      // Props that are not AECProperties leave the area with no plant properties at all.
      if (!(props is AECProperties aecProperties))
        return;
      // The clone is put first so that IPlantProperties, which takes the first match, finds it.
      if (this.Properties.Count > 0)
        this.Properties.Insert(0, ((CyDialogData) aecProperties).Clone() as AECProperties);
      else
        this.Properties.Add(((CyDialogData) aecProperties).Clone() as AECProperties);
    }

    internal ISolarAreaPlantProperties IPlantProperties
    {
      get
      {
        // First plant properties in list order, or null; AddPlantPropsToRows keeps the current one
        // at index 0.
        return this.Properties.OfType<ISolarAreaPlantProperties>().Select<ISolarAreaPlantProperties, ISolarAreaPlantProperties>((Func<ISolarAreaPlantProperties, ISolarAreaPlantProperties>) (x => x)).FirstOrDefault<ISolarAreaPlantProperties>();
      }
    }

    internal SolarModulRowProperties RowProperties
    {
      get
      {
        return this.Properties.OfType<SolarModulRowProperties>().Select<SolarModulRowProperties, SolarModulRowProperties>((Func<SolarModulRowProperties, SolarModulRowProperties>) (x => x)).FirstOrDefault<SolarModulRowProperties>();
      }
    }

    internal Type RowElementType
    {
      get
      {
        // Without plant properties, the plain row element type is used.
        ISolarAreaPlantProperties iplantProperties = this.IPlantProperties;
        if (iplantProperties != null)
          return iplantProperties.RowElementType;
        return typeof (SolarModulRowElement);
      }
    }

    private void InsertRows()
    {
      SolarAreaProperties props = this.Props;
      if (props == null)
        return;
      // Lets the plant properties prepare before the rows are rebuilt.
      this.IPlantProperties?.InitRebuild();
      BaseObjectCollList baseObjectCollList1 = new BaseObjectCollList();
      foreach (IAECElement child in (Torvolio.CaltaRa.Collections.AECElementList) this.Children)
      {
        if (child is SolarModulRowElement moulRowElement)
          baseObjectCollList1.Add((IBaseObject) moulRowElement);
      }
      // Starts as a copy of all existing rows; rows reused below are taken out, and whatever
      // remains at the end is removed.
      BaseObjectCollList baseObjectCollList2 = new BaseObjectCollList(baseObjectCollList1);
      // Only a GridFlex grid keeps row children; any other grid removes every existing row
      // element.
      if (!(props.Grid is GridFlex grid))
      {
        foreach (IAECElement element in baseObjectCollList2)
          this.RemoveChildElement(element, false);
      }
      else
      {
        double[] gridLayout = props.Grid.GetSpecialValues();
        // With no special values the method returns before any change, so existing rows stay as
        // they are.
        if (gridLayout == null || gridLayout.Length < 1)
          return;
        // New rows are built from the application's default row properties for the row type, or
        // from new defaults when none are registered.
        SolarModulRowProperties rowProps = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof (SolarModulRowElement), 0).GetTypedObject(typeof (SolarModulRowProperties)) as SolarModulRowProperties ?? new SolarModulRowProperties();
        Type rowElementType = this.RowElementType;
        int fieldCountX = props.Grid.FieldCountX;
        int fieldCountY = props.Grid.FieldCountY;
        int occupiedRowIndex = 0;
        for (int index1 = 0; index1 < fieldCountY; ++index1)
        {
          bool rowOccupied = false;
          // A grid row counts as occupied as soon as one field in it places a module.
          for (int index2 = 0; index2 < fieldCountX; ++index2)
          {
            if (grid.Fields[index2, index1].PlaceModule)
            {
              rowOccupied = true;
              break;
            }
          }
          if (rowOccupied)
          {
            // Existing row children are reused in order, so occupiedRowIndex counts only occupied rows while
            // index1 counts all grid rows; a new row element is made once the old ones run out or
            // the plant type changed.
            if (occupiedRowIndex >= baseObjectCollList1.Count)
            {
              SolarModulRowElement rowElement = this.CreateRowElement(rowElementType, rowProps, index1, gridLayout);
              this.AddChildElement((IAECElement) rowElement, false);
              rowElement.Rebuild(true);
            }
            else if (baseObjectCollList1[occupiedRowIndex].GetType() != rowElementType)
            {
              SolarModulRowElement rowElement = this.CreateRowElement(rowElementType, rowProps, index1, gridLayout);
              this.AddChildElement((IAECElement) rowElement, false);
              rowElement.Rebuild(true);
            }
            else
            {
              baseObjectCollList2.Remove(baseObjectCollList1[occupiedRowIndex]);
              if (baseObjectCollList1[occupiedRowIndex] is SolarModulRowElement baseObject)
              {
                // A reused row takes the spacing and index of its current grid row. For example,
                // the third occupied child can land on grid row 5 when rows 1 and 3 are empty.
                baseObject.RowProps.DistanceToNext = gridLayout[index1];
                baseObject.RowProps.RowIndex = index1;
                baseObject.Rebuild(true);
              }
            }
            // occupiedRowIndex moves on only for occupied rows, so it indexes the existing row children, not
            // the grid rows.
            ++occupiedRowIndex;
          }
        }
        // Removes rows that were not reused: extra children beyond the occupied rows, or children
        // of the old type.
        foreach (IBaseObject iBaseObject in baseObjectCollList2)
        {
          AECElement child = (AECElement) iBaseObject;
          this.RemoveChildElement((IAECElement) child, false);
        }
        SolarModulRowProperties rowProperties = this.RowProperties;
        if (rowProperties == null)
          return;
        foreach (IAECElement child in (Torvolio.CaltaRa.Collections.AECElementList) this.Children)
        {
          // When the first row properties on the area ask for a common distance, that distance
          // replaces the per-row grid spacing on every row child.
          if (child is SolarModulRowElement moulRowElement2 && rowProperties.UseCommonRowDistance)
            moulRowElement2.RowProps.DistanceToNext = rowProperties.DistanceToNext;
        }
      }
    }

    public int GetDisplaySystemIndex(int systemIndex)
    {
      // Numbers are one-based after the offset. With offset 5, system 0 is shown as 6.
      return this.displaySystemIndexOffset_ + systemIndex + 1;
    }

    public int GetDisplaySystemSetIndex(int systemSetIndex)
    {
      return this.displaySystemSetIndexOffset_ + systemSetIndex + 1;
    }

    /// <summary>
    /// Sets the offsets on every solar area on this area's foil, not just this one. Each area gets
    /// the totals of the areas listed before it. With areas holding 2 and 3 systems, the offsets
    /// are 0, 2 and 5.
    /// </summary>
    public void UpdateDisplayIndexOffsets(bool updateDependingObjects)
    {
      if (this.objectFoil == null)
        return;
      int systemOffset = 0;
      int systemSetOffset = 0;
      foreach (IBaseObject baseObject in ((BGroup) this.objectFoil).BaseObjectList)
      {
        if (baseObject is BaseSolarArea baseSolarArea && baseSolarArea.Props != null)
        {
          baseSolarArea.DisplaySystemIndexOffset = systemOffset;
          baseSolarArea.DisplaySystemSetIndexOffset = systemSetOffset;
          systemOffset += baseSolarArea.Props.Grid.Systems.Count;
          systemSetOffset += baseSolarArea.Props.Grid.SystemSets.Count;
        }
      }
    }

    private void AdjustLevel(object sender, EventArgs e)
    {
      // Asks for a signed distance, starting at 0. Cancel or a value near zero leaves the area
      // unchanged.
      EditValueDialog editValueDialog = new EditValueDialog(0.0);
      editValueDialog.Description = Strings.strAdjustLevelDescription;
      editValueDialog.Title = Strings.mnuAdjustLevel;
      editValueDialog.ValueType = NumericValueType.Double;
      if (editValueDialog.ShowDialog((IWin32Window) Torvolio.CyCore.Application.MDIWindow) != DialogResult.OK)
        return;
      SolarAreaProperties props = this.Props;
      if (props == null || Util.NearZero(editValueDialog.CurrentValue))
        return;
      // InitializeUpdate and FinalizeUpdate bracket the Move; the finally block makes sure the
      // update is closed even if Move throws.
      bool reactive = this.InitializeUpdate();
      try
      {
        // Moves the area along its plane normal. With normal (0,0,1) and value 0.5, the
        // translation is (0,0,0.5).
        Vector3 translation = props.Contour.GetPolygonPlane().Normal * editValueDialog.CurrentValue;
        this.Move(translation, true);
      }
      finally
      {
        this.FinalizeUpdate(reactive);
      }
    }

    public override void UpdateTree(Document.UndoMode undoMode, object updateData, bool reactive, bool replace, bool sendEvents)
    {
      base.UpdateTree(undoMode, updateData, reactive, replace, sendEvents);
      // Listeners are told after the tree update has finished.
      if (this.AreaRebuilded == null)
        return;
      this.AreaRebuilded((object) this, new EventArgs());
    }

    private void InsertModuleGrid(ViewMan2D viewMan)
    {
      SolarAreaProperties props = this.Props;
      if (props == null)
        return;
      Form view = viewMan.View as Form;
      // Text boxes are measured with the view form's Graphics, so labels are drawn only when the
      // view is a visible Form.
      if (view == null || !view.Visible)
        return;
      Graphics graphics = view.CreateGraphics();
      try
      {
        // Label counter shared by all fields. Each assignable field advances it before each of its
        // two labels, so the first two assignable fields show 1 and 2, then 3 and 4.
        int index1 = 0;
        int fieldCountX = props.Grid.FieldCountX;
        int fieldCountY = props.Grid.FieldCountY;
        if (fieldCountX > 0 && fieldCountY > 0)
        {
          for (int index2 = 0; index2 < fieldCountX; ++index2)
          {
            for (int index3 = 0; index3 < fieldCountY; ++index3)
            {
              if (props.Grid.Fields[index2, index3].PlaceModule)
              {
                if (props.Grid.Fields[index2, index3].IsAssignable)
                  ++index1;
                // The first label goes at one side of the field; SwapEastWest flips which side is
                // sent as east, and the second label below passes the opposite flag.
                string displayText1 = props.Grid.Fields[index2, index3].GetDisplayText(index1, !props.Grid.SwapEastWest, this.displaySystemSetIndexOffset_, this.displaySystemIndexOffset_);
                double toTextWidth1 = 0.0;
                double toTextHeight1 = 0.0;
                // A label is drawn only when RetrieveTextBox can size it. Its position comes from
                // grid-local coordinates and is moved into world coordinates.
                if (SolarPlants.RetrieveTextBox(graphics, props.Font, props.TextData, displayText1, ref toTextWidth1, ref toTextHeight1))
                {
                  Vector3 pos = new Vector3(props.Grid.GetGridFieldTextPos(index2, index3, true));
                  pos.Transform(props.Grid.LocalToWorldTransformation);
                  viewMan.InsertText((BaseObject) this, pos, displayText1, props.Font, toTextWidth1, toTextHeight1, props.TextData, V2DObjectBehaviorFlags.Active | V2DObjectBehaviorFlags.Selectable, this.drawingPriority);
                }
                if (props.Grid.Fields[index2, index3].IsAssignable)
                  ++index1;
                string displayText2 = props.Grid.Fields[index2, index3].GetDisplayText(index1, props.Grid.SwapEastWest, this.displaySystemSetIndexOffset_, this.displaySystemIndexOffset_);
                double toTextWidth2 = 0.0;
                double toTextHeight2 = 0.0;
                if (SolarPlants.RetrieveTextBox(graphics, props.Font, props.TextData, displayText2, ref toTextWidth2, ref toTextHeight2))
                {
                  Vector3 pos = new Vector3(props.Grid.GetGridFieldTextPos(index2, index3, false));
                  pos.Transform(props.Grid.LocalToWorldTransformation);
                  viewMan.InsertText((BaseObject) this, pos, displayText2, props.Font, toTextWidth2, toTextHeight2, props.TextData, V2DObjectBehaviorFlags.Active | V2DObjectBehaviorFlags.Selectable, this.drawingPriority);
                }
              }
            }
          }
        }
      }
      finally
      {
        // The Graphics object is disposed in finally, even when text insertion throws.
        graphics.Dispose();
      }
    }

    internal Solid CreateTray(Poly3 p, int priority)
    {
      try
      {
        Solid solid = new Solid();
        Poly3List poly3List = new Poly3List();
        // The same polygon is added twice, once reversed, giving a solid with two faces of
        // opposite winding and no thickness. Any failure returns null.
        AECRoofElement.AddFacePoly(poly3List, p);
        Poly3 pgn = new Poly3(p);
        pgn.Points.Reverse();
        AECRoofElement.AddFacePoly(poly3List, pgn);
        solid.Construct(poly3List, priority);
        solid.TextureMatrixInverted = (Matrix34) null;
        return solid;
      }
      catch
      {
        return (Solid) null;
      }
    }

    internal Solid CreateTray(Poly3 p, int priority, Matrix4 m)
    {
      try
      {
        // Works on a copy, so the caller's polygon is not transformed.
        Poly3 poly3 = new Poly3(p);
        poly3.Transform(m);
        return this.CreateTray(poly3, priority);
      }
      catch
      {
        return (Solid) null;
      }
    }

    internal virtual void InsertModuleBodies()
    {
      SolarAreaProperties props = this.Props;
      // Returns at once when the node already has children, so a node is filled only once.
      if (props == null || this.visualizationObject == null || this.visualizationObject.ChildCount > 0)
        return;
      int fieldCountX = props.Grid.FieldCountX;
      int fieldCountY = props.Grid.FieldCountY;
      // Special-values grids and empty grids get only a flat working plane; modules, trays and
      // profiles are drawn only for a fixed grid.
      if (props.Grid.GetSpecialValues() != null || fieldCountX == 0 || fieldCountY == 0)
      {
        this.visualizationObject.AddChild(this.CreateWorkingPlane(props));
      }
      else
      {
        SolarPlants.EnsurePPOObjects();
        this.displayList_.Clear();
        // When DefaultDirY is off, modules and trays are turned 90° about Z before being placed;
        // otherwise no extra rotation is applied.
        Matrix4 m = !props.DefaultDirY ? Matrix4.RotationZ(Math.PI / 2.0) : (Matrix4) null;
        for (int x = 0; x < fieldCountX; ++x)
        {
          for (int y = 0; y < fieldCountY; ++y)
          {
            if (!props.Grid.Fields[x, y].IgnoreField && props.Grid.Fields[x, y].PlaceModule)
            {
              Vector2 gridFieldPoint = props.Grid.GetGridFieldPoint(x, y);
              // Module types whose name ends in "BL" use the BL module template; all others use
              // the standard module.
              ISceneNode sceneNode = props.ModuleType.EndsWith("BL") ? (ISceneNode) SolarPlants.solarModuleBL.Clone() : (ISceneNode) SolarPlants.solarModule.Clone();
              V2DObjectList listOutline = (V2DObjectList) SolarPlants.solarModuleV2.Clone();
              if (m != (Matrix4) null)
              {
                sceneNode.LocalTransform.Transform(m);
                listOutline.Transform(m);
              }
              // Lifting by half the bounding-box height puts the module's base at the grid plane
              // instead of its center.
              sceneNode.LocalTransform.Move(gridFieldPoint.x, gridFieldPoint.y, 0.5 * sceneNode.WorldBounds.BoxHeight);
              listOutline.Translate(new Vector2(gridFieldPoint.x, gridFieldPoint.y));
              foreach (V2DObject v2DobjectMaster in listOutline)
                v2DobjectMaster.LineProps = !props.Grid.Fields[x, y].IsAssignable ? props.SystemLineProps : props.ModuleLineProps;
              this.visualizationObject.AddChild(sceneNode);
              this.displayList_.AddRange(listOutline);
            }
          }
        }
        // Nodes sit on field corners, so the loops run to the field count inclusive: a 3×2 grid
        // has 4×3 nodes.
        for (int x = 0; x <= fieldCountX; ++x)
        {
          for (int y = 0; y <= fieldCountY; ++y)
          {
            if (props.Grid.Nodes[x, y].PlaceAnyTray)
            {
              Vector2 gridNodePoint = props.Grid.GetGridNodePoint(x, y);
              ISceneNode sceneNode = (ISceneNode) SolarPlants.solarTray.Clone();
              V2DObjectList listOutline = (V2DObjectList) SolarPlants.solarTrayV2.Clone();
              double adx = 0.0;
              double add = 0.0;
              // Offsets are half the tray's bounding box. An end-at-end flag overrides
              // end-at-start, and move-right overrides move-left, because the later assignment
              // wins. With BoxDepth 0.2 and only start set, the tray moves 0.1 along y.
              if (props.Grid.Nodes[x, y].PlaceEndTrayAtStart)
                add = 0.5 * sceneNode.WorldBounds.BoxDepth;
              if (props.Grid.Nodes[x, y].PlaceEndTrayAtEnd)
                add = -0.5 * sceneNode.WorldBounds.BoxDepth;
              if (props.Grid.Nodes[x, y].MoveTrayLeft)
                adx = -0.5 * sceneNode.WorldBounds.BoxWidth;
              if (props.Grid.Nodes[x, y].MoveTrayRight)
                adx = 0.5 * sceneNode.WorldBounds.BoxWidth;
              if (!(Util.NearZero(adx) & Util.NearZero(add)))
              {
                sceneNode.LocalTransform.Move(adx, add, 0.0);
                listOutline.Translate(new Vector2(adx, add));
              }
              // The shift is applied before the rotation, so it follows the tray's own axes.
              if (m != (Matrix4) null)
              {
                sceneNode.LocalTransform.Transform(m);
                listOutline.Transform(m);
              }
              sceneNode.LocalTransform.Move(gridNodePoint.x, gridNodePoint.y, 0.5 * sceneNode.WorldBounds.BoxHeight);
              listOutline.Translate(new Vector2(gridNodePoint.x, gridNodePoint.y));
              this.visualizationObject.AddChild(sceneNode);
              this.displayList_.AddRange(listOutline);
            }
          }
        }
        if (props.Grid.ProfileAxes != null)
        {
          foreach (Line3 profileAxis in props.Grid.ProfileAxes)
            this.displayList_.Add((V2DObject) new V2DLine(new Line2(profileAxis), LineProperties.Default, V2DObjectBehaviorFlags.Active | V2DObjectBehaviorFlags.Selectable));
        }
        for (int index = 0; index < props.Contour.Contours.Count; ++index)
        {
          Matrix4 matrix4 = new Matrix4(props.Grid.LocalToWorldTransformation);
          // The whole node gets the grid's local-to-world transform at the end, so contour solids,
          // already in world space, are first moved by its inverse to land back in place.
          Matrix4 inverse = matrix4.Inverse();
          if (!props.Contour.ContourIsHole(index))
          {
            Solid solid = new Solid();
            // A contour whose points differ in height becomes a two-faced tray raised 0.001. A
            // level contour becomes a 0.001-thick box with holes placed 0.001 above its plane.
            if (HasHeightDifference(props.Contour[index].Points))
            {
              solid = this.CreateTray(props.Contour[index], 0, inverse);
              solid.Translate(0.0, 0.0, 0.001);
            }
            else
            {
              Plane planeFromPolygon = props.Contour.GetPolygonPlane();
              Poly2List p2l = new Poly2List(props.Contour.Contours);
              solid.PolyBoxWithHoles(p2l, planeFromPolygon.D + 0.001, 0.001);
              solid.Transform(inverse);
            }
            if (solid != null)
            {
              ISceneNode sceneNode = solid.VisualizationObject((IMaterialList) this.VisualizationMaterials);
              if (sceneNode.Material != null)
              {
                // Color.Blue is turned into 0–1 components for the scene material, with no texture
                // and zero transparency.
                double red = (double) Color.Blue.R / (double) byte.MaxValue;
                double green = (double) Color.Blue.G / (double) byte.MaxValue;
                double blue = (double) Color.Blue.B / (double) byte.MaxValue;
                sceneNode.Material.BaseColor = new Color4(red, green, blue);
                sceneNode.Material.BaseTexture = (ITexture) null;
                sceneNode.Material.Transparency = 0.0;
              }
              this.visualizationObject.AddChild(sceneNode);
            }
          }
        }
        this.visualizationObject.TransformControl.SetTransform(props.Grid.LocalToWorldTransformation);
        this.displayList_.Transform(props.Grid.LocalToWorldTransformation);
        if (this.AreaRebuilded == null)
          return;
        this.AreaRebuilded((object) this, new EventArgs());
      }
    }

    private ISceneNode CreateWorkingPlane(SolarAreaProperties props)
    {
      // A clockwise outer contour is reversed in place, so this changes the stored contour and not
      // just the plane.
      if (props.Contour[0].Winding == WindingRule.Clockwise)
        props.Contour[0].Revert();
      Solid solid = new Solid();
      // The solid is chosen as in InsertModuleBodies, but it is not moved by the inverse grid
      // transform, because this branch never sets a transform on the node.
      if (HasHeightDifference(props.Contour[0].Points))
      {
        solid = this.CreateTray(props.Contour[0], 0);
        solid.Translate(0.0, 0.0, 0.001);
      }
      else
      {
        Plane planeFromPolygon = props.Contour.GetPolygonPlane();
        Poly2List p2l = new Poly2List(props.Contour.Contours);
        solid.PolyBoxWithHoles(p2l, planeFromPolygon.D + 0.001, 0.001);
      }
      ISceneNode sceneNode = solid.VisualizationObject((IMaterialList) this.VisualizationMaterials);
      if (sceneNode.Material != null)
      {
        double red = (double) Color.Blue.R / (double) byte.MaxValue;
        double green = (double) Color.Blue.G / (double) byte.MaxValue;
        double blue = (double) Color.Blue.B / (double) byte.MaxValue;
        sceneNode.Material.BaseColor = new Color4(red, green, blue);
        sceneNode.Material.BaseTexture = (ITexture) null;
        sceneNode.Material.Transparency = 0.0;
      }
      return sceneNode;
    }

    private static bool HasHeightDifference(Vector3List points)
    {
      // Compares each point with the first one and allows 1E-06 of difference. Empty or
      // single-point lists count as level.
      for (int index = 1; index < points.Count; ++index)
      {
        if (Math.Abs(points[index].z - points[0].z) > 1E-06)
          return true;
      }
      return false;
    }

    internal virtual void AddProfileBodies()
    {
      SolarAreaProperties props = this.Props;
      if (props == null || this.visualizationObject == null || (props.Grid.ProfileAxes == null || props.Grid.ProfileAxes.Count == 0))
        return;
      SolarPlants.EnsureFlatSystemProfile();
      // Adds the parts-list material when the material list is empty, so the profile scene nodes
      // have a material to use.
      if (this.visualizationMaterials.Count == 0)
        this.visualizationMaterials.Add(SolarPlants.materialPPOPartsList);
      SolidCollList solidCollList = new SolidCollList();
      // One swept profile per grid profile axis; axes that produce no solid are skipped.
      foreach (Line3 profileAxis in props.Grid.ProfileAxes)
      {
        Solid profile = this.CreateProfile(profileAxis);
        if (profile != null)
          solidCollList.Add(profile);
      }
      foreach (Solid solid in solidCollList)
      {
        Color gray = Color.Gray;
        ISceneNode sceneNode = solid.VisualizationObject((IMaterialList) this.visualizationMaterials);
        if (sceneNode.Material != null)
        {
          double red = (double) gray.R / (double) byte.MaxValue;
          double green = (double) gray.G / (double) byte.MaxValue;
          double blue = (double) gray.B / (double) byte.MaxValue;
          sceneNode.Material.BaseColor = new Color4(red, green, blue);
          sceneNode.Material.BaseTexture = (ITexture) null;
          sceneNode.Material.Transparency = 0.0;
        }
        this.visualizationObject.AddChild(sceneNode);
      }
    }

    private Solid CreateProfile(Line3 axis)
    {
      // Zero-length axes, or a missing U profile, give no solid.
      if (axis == null || Util.NearZero(axis.Length) || SolarPlants.profileU == (Profile2) null)
        return (Solid) null;
      // An axis whose endpoints share x (within 1E-05) runs along Y; other axes get an extra 90°
      // turn about Z.
      bool xequal = axis.p1.x.NearEqual(axis.p2.x, 1E-05);
      Poly3 chord = SolarPlants.profileU.GetPoly3(true, WindingRule.Clockwise);
      if (chord == null || !chord.IsValid)
        return (Solid) null;
      // Stands the profile section upright by turning it -90° about X, so it can be swept
      // horizontally.
      chord.Rotate(Vector3.zeroVector, Vector3.unitX, -Math.PI / 2.0);
      if (!xequal)
        chord.Rotate(Vector3.zeroVector, Vector3.unitZ, Math.PI / 2.0);
      // Both axis endpoints are set to half the profile height, which puts the profile's base at z
      // = 0; this writes into the axis that was passed in.
      double x = 0.5 * chord.GetBBox().Height;
      axis.p1.z = x;
      axis.p2.z = x;
      chord.Translate(axis.p1);
      Solid solid = new Solid();
      // Sweeps the section from p1 over the full axis vector, so the length equals the axis
      // length.
      solid.Sweep(chord, axis.p2 - axis.p1, 0, 0, 0);
      return solid;
    }

    internal double GetNorthEastAngle()
    {
      double northArrowRotation = 0.0;
      // Uses the first north arrow on the foil shell that carries north-arrow properties; with
      // none, the rotation is 0.
      foreach (IBaseObject baseObject in ((BGroup) this.Document.FoilShell).BaseObjectList)
      {
        if (baseObject is BNorthArrow)
        {
          if (baseObject.Properties.GetTypedObject(typeof (NorthArrowProperties)) is NorthArrowProperties typedObject)
          {
            northArrowRotation = typedObject.Rotation;
            break;
          }
        }
      }
      // Angle of the element's transformed -X direction plus the arrow rotation, in radians. An
      // identity transform gives atan2(0, -1) = π.
      Vector3 normal = this.Transformation.Matrix.GetMatrix34().MultNormal(new Vector3(-1.0, 0.0, 0.0));
      return Math.Atan2(normal.y, normal.x) + northArrowRotation;
    }

    internal string GetOrientation()
    {
      // Exact multiples of 45° get a direction suffix. For example, π rounds to 180 and returns
      // "180" followed by strDegreesNorth. Every other value uses the generic format.
      int degrees = Util.RoundToInt(Util.RadiansToDegrees(this.GetNorthEastAngle()));
      if (degrees == 0)
        return degrees.ToString() + Strings.strDegreesSouth;
      if (degrees == 45)
        return degrees.ToString() + Strings.strDegreesSouthEast;
      if (degrees == 90)
        return degrees.ToString() + Strings.strDegreesEast;
      if (degrees == 135)
        return degrees.ToString() + Strings.strDegreesNorthEast;
      if (degrees == 180)
        return degrees.ToString() + Strings.strDegreesNorth;
      if (degrees == 225)
        return degrees.ToString() + Strings.strDegreesNorthWest;
      if (degrees == 270)
        return degrees.ToString() + Strings.strDegreesWest;
      if (degrees == 315)
        return degrees.ToString() + Strings.strDegreesSouthWest;
      return string.Format(Strings.strDegrees, (object) degrees);
    }

    public Solid CreateSolid()
    {
      SolarAreaProperties props = this.Props;
      if (props == null)
        return (Solid) null;
      // Raised 0.002, while the working plane and contour trays are raised 0.001.
      Solid tray = this.CreateTray(props.Contour[0], 0);
      tray.Translate(0.0, 0.0, 0.002);
      return tray;
    }

    public override ObjectToolTipInfo GetToolTipInfo()
    {
      ObjectToolTipInfo objectToolTipInfo = new ObjectToolTipInfo();
      StringBuilder stringBuilder = new StringBuilder(this.GetToolTipInfoObjectText());
      stringBuilder.Append(",<br/>");
      stringBuilder.Append(this.objectFoil != null ? this.objectFoil.NameExtended : "Error - base object without foil reference!");
      SolarAreaProperties props = this.Props;
      // The plant details are added only when modules exist and the plant properties are flat-roof
      // properties.
      if (props != null && props.Grid.ModuleCntCommon > 0)
      {
        FlatRoofBaseProperties iplantProperties = this.IPlantProperties as FlatRoofBaseProperties;
        if (iplantProperties != null)
        {
          stringBuilder.Append("<br/><br/>");
          stringBuilder.Append(Strings.strToolTipMountingSystem + props.Grid.PlantTypeName + "<br/>");
          stringBuilder.Append(Strings.strToolTipModuleType + iplantProperties.ModuleName + "<br/>");
          stringBuilder.Append(Strings.strToolTipArea + Math.Round(props.Contour[0].Area, 2).ToString() + "m²<br/>");
          stringBuilder.Append(Strings.strToolTipModulesCount + props.Grid.ModuleCntCommon.ToString() + "<br/>");
          stringBuilder.Append(Strings.strToolTipModuleDimension + Math.Round(((BaseRoofPanelProperties) iplantProperties).Height, 3).ToString() + "m * " + Math.Round(((BaseRoofPanelProperties) iplantProperties).Width, 3).ToString() + "m * " + Math.Round(((BaseRoofPanelProperties) iplantProperties).Depth, 3).ToString() + "m<br/>");
          stringBuilder.Append(Strings.strTooltipModuleNominalPower + iplantProperties.PeakPower.ToString() + " Wp<br/>");
          // Total power in kWp is modules × peak power / 1000, rounded to two places. For example,
          // 20 modules × 400 Wp give 8 kWp.
          stringBuilder.Append(Strings.strToolTipNominalPowerOverall + Math.Round((double) props.Grid.ModuleCntCommon * (double) iplantProperties.PeakPower / 1000.0, 2).ToString() + " kWp<br/>");
        }
      }
      IViewMap activeViewMap = Torvolio.CyCore.Application.ActiveViewMap;
      // In a 3D view whose active foil is not this element's foil, a hint to activate that foil is
      // appended.
      if (activeViewMap is ViewMap3D && !ReferenceEquals((object) activeViewMap.ActiveFoil, (object) this.objectFoil))
      {
        stringBuilder.Append(",<br/>");
        stringBuilder.Append(Torvolio.CyCore.ResourceHelper.GetString("strHintActivateFoilIn3D"));
      }
      objectToolTipInfo.ToolTipText = stringBuilder.ToString();
      return objectToolTipInfo;
    }
  }
}
