using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.Terrain
{
  /// <summary>
  /// Single insert of bed material for abdiscence of stones.
  /// </summary>
  [Serializable]
  public class TerrainElementBed : BaseTerrainElement, ITerrainAreaAndVolumeProvider
  {
    private Poly3 poly;

    /// <summary>
    /// Creates a new TerrainElementBed.
    /// </summary>
    /// <param name="doc">Parent document.</param>
    /// <param name="propsList">Properties for correct display (e.g. dialog preview).</param>
    public TerrainElementBed(Document doc, BasePropertiesCollList propsList)
      : base(doc)
    {
      // Copy source properties
      foreach (BaseProperties p in propsList)
        base.Properties.Add((BaseProperties)p.Clone());
      // Clone the visu material to have different instances.
      TerrainElementBedProperties localProps = Props;
      // Visualization materials are cloned so this element does not share instances with the
      // copied properties.
      localProps.Materials.CloneOrInstantiateVisuMaterials();
      localProps.Materials.InstantiateVisuMaterials(true);
      localProps.Materials.UpdateVisuMaterials(visualizationMaterials);
      // Set the border props to be BaseFillProps that uses the current material!
      InitBorderProps();
      // Sets poly before SetName and before any 2D insertion use it.
      ConstructSolidGeometry();
      SetName();
    }

    /// <summary>
    /// Internally creates a terrain element bed to be visualized in a 3d view.
    /// </summary>
    /// <param name="b">Properties to use for creation.</param>
    internal TerrainElementBed(TerrainElementBedProperties b)
      : base((Document)null)
    {
      // With a null document, SetName is not called, since it queries Document.
      objectProps.Add(b); // For correct display (e.g. dialog preview).
      b.Materials.InstantiateVisuMaterials(true);     // Instantiate visu materials.
      b.Material.UpdateVisuMaterials(visualizationMaterials); // Update our visu material from aec material.
      ConstructSolidGeometry();
    }

    /// <summary>
    /// Copy constructor.
    /// </summary>
    /// <param name="source">Source object to clone.</param>
    public TerrainElementBed(TerrainElementBed source)
      : base(source)
    {
      poly = new Poly3(source.poly);
      // The properties get the same instance as the copied poly, not the source's polygon.
      Props.Poly = poly;
      // Here: Update our visu material from Props.Material 
      // So the visu material is back instantiated like it wants to
      // (without this somethimes the visu material wasn't updated but
      // wanted this by containing a texture in the _original_ material -
      // so after updating it shows the current source material).
      Props.Material.UpdateVisuMaterials(visualizationMaterials);
    }

    /// <summary>
    /// Support deserialization.
    /// </summary>
    protected TerrainElementBed(SerializationInfo info, StreamingContext context)
      : base(info, context)
    { }

    /// <summary>
    /// Overridden to support automatically calculated names.
    /// </summary>
    protected sealed override void SetName()
    {
      string strName = ResourceHelper.GetString("strTerrainElementBed");
      // Existing beds are collected so CreateName can pick a name not yet taken.
      List<TerrainElementBed> elemList = Document.FindBaseObjectsByType<TerrainElementBed>(false, null, true);
      List<BaseTerrainElement> generalList = new List<BaseTerrainElement>();
      // CreateName() needs a List<BaseTerrainElement>, which is of
      // different type than List<TerrainElementBed>...
      generalList.AddRange(elemList);
      CreateName(generalList, strName);
    }

    /// <summary>
    /// Inserts our 2d representation. Overridden to create a copy because we
    /// want to close the polygon (for 2D), but WITHOUT closing our <see cref="poly"/>!
    /// </summary>
    /// <param name="viewMan">The <see cref="ViewMan2D"/> to use for insertion.</param>
    public override void Insert2DRep(ViewMan2D viewMan)
    {
      // Exit if invisible.
      if (IsInvisibleByMutator())
        // Don't visualize objects falling out of the scene.
        return;
      // Draw closed shape
      if (viewMan is ViewManTopView)
      {
        // Closing a copy leaves the stored poly open for reshaping and geometry.
        Poly3 closed_poly = new Poly3(poly);
        closed_poly.Closed = true;
        viewMan.InsertPoly3(this, closed_poly, Props.LineProps, Props.FillProps,
          V2DObjectBehaviorFlags.Default);
      }
      else // Like aec objects!
        base.Insert2DRep(viewMan);
    }

    /// <summary>
    /// Creates a copy of this instance.
    /// </summary>
    public override object Clone()
    {
      // Use copy constructor
      return new TerrainElementBed(this) {objectGuid = Guid.NewGuid()};
    }

    /// <summary>
    /// Creates a copy of this instance to be used for creating undo entries.
    /// </summary>
    public override object CloneUndo()
    {
      // Use copy constructor
      return new TerrainElementBed(this);
    }

    /// <summary>
    /// Overridden to update effects and materials.
    /// </summary>
    protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      // This must be executed before any calls to Props!
      base.OnAppliedData(eventArgs);

      // Reconstruct solid geometry & texture coordinates.
      Props.Material.UpdateVisuMaterials(visualizationMaterials);
      // Without change details the geometry is always rebuilt.
      if (eventArgs == null || eventArgs.EventArgs == null)
      {
        ConstructSolidGeometry();
        return;
      }
      switch (eventArgs.EventArgs.Reason)
      {
        // Material-only changes refresh the visualization without rebuilding geometry.
        case DialogChangeReason.ApplyMaterialDeltas:
          {
            UpdateVisualizationObject();
            break;
          }
        case DialogChangeReason.ApplyProperties:
          ConstructSolidGeometry();
          visualizationObject = CreateVisualizationObject();
          break;
      }
    }

    /// <summary>
    /// Gets this instance's name which counts for every language this object supports through translation.
    /// </summary>
    /// <param name="nameCase">Determines the wanted case style. Default = CamelCase.</param>
    public override string GetTypeName(TypeNameCase nameCase)
    {
      if (nameCase == TypeNameCase.CamelCase)
        return ResourceHelper.GetString("strTerrainElementBed");
      else
        return base.GetTypeName(nameCase);
    }

    // Inherit documentation.
    /// <summary>
    /// Prepares adding dialog pages and adding the object's values to the dialog. *Adds*
    /// some standard pages by calling the respective methods. So other pages added to the
    /// arguments object are added after the standard pages.
    /// </summary>
    public override IList PreparePageDialog(CyDialogPageArgs args)
    {
      if (args == null)
        return null;
      args.PageDialog.Text = ResourceHelper.GetString("strTerrainDlgTitle");
      IList pages = AddDialogPages(args);
      // We need geo change events to update effects...
      args.PageDialog.DataEventHandling = PageEventHandlingType.GeoChanges | PageEventHandlingType.PropsChanges;
      return pages;
    }

    /// <summary>
    /// Rotates this object.
    /// </summary>
    public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
    {
      base.Rotate(center, axis, angle, createUndoEntry);
    }

    /// <summary>
    /// Gets this object's visualization object. Overridden to update the visualization if needed.
    /// </summary>
    public override ISceneNode GetVisualizationObject()
    {
      bool init = visualizationObject == null;
      ISceneNode node = base.GetVisualizationObject();
      if (init)
        UpdateVisualizationObject();
      return node;
    }

    /// <summary>
    /// Constructs the ground plan geometric representation as well as the solid
    /// (3d) geometric representation <see cref="AECElement.TheSolidGeometry"/>.
    /// An existing visualization object is disposed first.
    /// </summary>
    public sealed override void ConstructSolidGeometry()
    {
      // Clears first so a later null Props leaves no stale geometry. poly then keeps its previous
      // value.
      base.ClearSolidGeometry();
      if (visualizationObject != null)
        DisposeVisualizationObject(false); // Allow not found as we a construct new visualization object below.
      TerrainElementBedProperties p = Props;
      if (p == null)
        return;
      Poly3 p3 = p.Poly;
      // Clockwise input is reversed on a clone, so the properties keep their original winding and
      // the stored poly is never clockwise.
      if (p3.Winding == CyMath.Util.WindingRule.Clockwise)
      {
        p3 = (Poly3)p3.Clone();
        p3.Revert();
      }
      poly = p3;
    }

    // Inherit documentation.
    public override void OnReconstructSolidGeometry()
    {
      base.OnReconstructSolidGeometry();
      ConstructSolidGeometry();
    }
    public override void OnReconstructReferences()
    {
      base.OnReconstructReferences();
      // We support visuMaterial.BaseTexture==null.
      if (visualizationMaterials != null && visualizationMaterials.Count > 0 &&
      visualizationMaterials[0].BaseTexture == null)
        visualizationMaterials[0].BaseTexture = Props.Material.VisuMaterial.BaseTexture;
    }

    /// <summary>
    /// Gets the specific properties of this object.
    /// </summary>
    [AssignableProperty(typeof(ResourceHelper), "strCommonProps",
      AssignablePropertyType.Name)]
    public TerrainElementBedProperties Props
    {
      get { return objectProps.GetTypedObject(typeof(TerrainElementBedProperties)) as TerrainElementBedProperties; }
    }

    /// <summary>
    /// Gets the element's polygon to be used instead of <see cref="AECElement.ObjectPolygon"/>.
    /// </summary>
    public override Poly3 ElementPolygon
    {
      get
      {
        // Make sure solid geometry polygon isn't null.
        if (poly == null)
          ConstructSolidGeometry();
        return poly;
      }
    }

    /// <summary>
    /// Gets the element's texture transformation. 
    /// </summary>
    public override Transform3D TextureTransform
    {
      get { return Props.TextureTransform; }
    }

    // Inherit documentation.
    public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
    {
      // Call our base
      base.Reshape(reshapeData, createUndoEntry);

      // Rebuild our data if poly has changed
      if (reshapeData != null && reshapeData.newGeo != null)
      {
        TerrainElementBedProperties prop = Props;
        Poly3 new_poly = reshapeData.newGeo as Poly3;
        if (new_poly != null && prop != null)
        {
          // Stores a copy so later changes to the reshape data do not alter the properties.
          prop.Poly = new Poly3(new_poly);
          ConstructSolidGeometry();
          BEnvironment env = AECManager.GetEnvironment(objectDocument);
          // With no environment the terrain is not rebuilt.
          if (env != null)
            env.Terrain.TerrainObject.Rebuild(false);
        }
      }
    }

    /// <summary>
    /// Determines if this instance can be reshaped by the given modification.
    /// </summary>
    /// <param name="modification">Reshape modification to consider.</param>
    /// <returns>Indication if this instance can be reshaped by the given modification.</returns>
    public override bool IsModifiableBy(ReshapeModifications modification)
    {
      return true;
    }

    /// <summary>
    /// Gets the real 3d <see cref="IGeo3D"/> of this object. Maybe as
    /// <see cref="Poly3"/> or <see cref="Solid"/>.
    /// </summary>
    public override IGeo3D GeometricData
    {
      get
      {
        TerrainElementBedProperties prop = Props;
        if (prop != null)
          return new Poly3(prop.Poly);
        else
          return null;
      }
    }

    /// <summary>
    /// Gets the layer's height above current reference height (z > 0).
    /// </summary>
    public double Height
    {
      get { return Props.Height; }
    }
    /// <summary>
    /// Gets the layer's height below current reference height (z &lt;= 0).
    /// </summary>
    public double HeightBelowGround
    {
      get { return Props.HeightBelowGround; }
    }

    /// <summary>
    /// Gets/sets the object's top area.
    /// </summary>
    public double Area { get; set; }
    /// <summary>
    /// Gets/sets the object's volume above ground.
    /// </summary>
    public double VolumeAboveGround { get; set; }
    /// <summary>
    /// Gets/sets the object's volume below ground.
    /// </summary>
    public double VolumeBelowGround { get; set; }
    /// <summary>
    /// Gets/sets the object's excavation solid.
    /// </summary>
    public Solid ExcavationSolid { get; set; }
  }
}
