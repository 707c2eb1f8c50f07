using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.Serialization;

using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Controls;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyMath.Collections;
using Brivelin.CySolid;
using Brivelin.CySolid.Csg;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;
using Brivelin.PrilaZo.Configuration;
using Brivelin.CyVisu.Public;

using Brivelin.CaltaRa.Materials;

namespace Brivelin.CaltaRa.Elements.SolidConstruction
{
// SolidProperties
// ===============

/// <summary>
/// CsgTree properties. The classes <see cref="Brivelin.CaltaRa.Elements.SolidConstruction.SolidProperties"/>
/// and <see cref="Brivelin.CaltaRa.Elements.SolidConstruction.SolidSubtractionProperties"/>
/// are the starting points of hierarchical derived classes of CsgTree based objects. <br/>
/// The class <see cref="Brivelin.CaltaRa.Elements.SolidConstruction.SolidProperties"/> contains a basic implementation
/// of a CSG (Constructive Solid Geometry) construction tree, <see cref="Brivelin.CaltaRa.Elements.SolidConstruction.SolidSubtractionProperties"/>
/// contains a slightly advanced implementation on the base class.
/// </summary>
[Serializable()]
public abstract class SolidProperties : AECProperties, ICyDialogPageProvider, ICyDialogPreviewProvider
{
#region class data

protected CsgTreeNode selectedNode;

protected CsgTree solidTree;

protected Preview.BrivelinPreview preview3D;

#endregion class data

#region virtual methods

public abstract object PreviewObject { get; }

public abstract void CreatePreviewObject();

public abstract void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs);

#endregion virtual methods

#region constructors

/// <summary>
/// Default constructor.
/// </summary>
protected SolidProperties(Type type_, PrimitiveType primitiveType)
    : base(type_, (int)primitiveType)
{
    solidTree = new CsgTree(primitiveType);
}

/// <summary>
/// Copy constructor.
/// </summary>
protected SolidProperties(SolidProperties source)
    : base(source)
{
    if (source == null)
    {
        throw new BaseArgumentNullException("source");
    }
    // The tree is deep-copied so that editing the copy never changes the source tree.
    this.solidTree = new CsgTree(source.solidTree);
}

/// <summary>
/// Constructor needed for <seealso href="https://msdn.microsoft.com/en-us/library/58z58dzc(v=vs.110).aspx">
/// Serialization and Deserialization</seealso>.
/// </summary>
/// <param name="info">The <see href="https://msdn.microsoft.com/en-us/library/58z58dzc(v=vs.110).aspx#Anchor_6">
/// <see cref="System.Runtime.Serialization.SerializationInfo"/></see> in which to search for data.</param>
/// <param name="context">The <see href="https://msdn.microsoft.com/en-us/library/3z8dh126(v=vs.110).aspx">
/// <see cref="System.Runtime.Serialization.StreamingContext"/></see> of the file, from which this instance is deserialized.</param>
protected SolidProperties(SerializationInfo info, StreamingContext context)
    : base(info, context)
{
    solidTree = (CsgTree)info.GetValue("solidTree", typeof(CsgTree));
}

#endregion constructors

#region public methods

/// <summary>
/// Copies the values of this instance into another.
/// </summary>
/// <remarks>
/// Note: Nested dialog master data or dialog data are not copied, e. g dynamic labels.
/// </remarks>
/// <param name="destination">The destination of <see cref="Brivelin.CyGUI.Base.CyDialogData"/>.</param>
public override void CopyValuesTo(CyDialogData destination)
{
    if (destination == null)
    {
        throw new BaseArgumentNullException("destination");
    }
    if (destination == this)
    {
        // Stop copying process, destination is the current instance
        // ---------------------------------------------------------
        return;
    }
    // Check if destination has the same type as this instance
    // -------------------------------------------------------
    SolidProperties target = destination as SolidProperties;
    if (target == null)
    {
        throw new BaseArgumentException("Parameter has not type 'SolidProperties'.", "destination");
    }
    base.CopyValuesTo(destination);

    // If the trees are compatible, the values are copied into the target's existing tree. Anything
    // that holds a reference to that tree then sees the change. Otherwise the target gets a new
    // deep copy.
    if (solidTree.IsCopyableTo(target.solidTree))
    {
        solidTree.CopyValuesTo(target.solidTree);
    }
    else
    {
        target.solidTree = new CsgTree(solidTree);
    }
}

/// <summary>
/// Adds dialog pages or panels to a given dialog sheet.
/// </summary>
/// <param name="args">The dialog page arguments.</param>
/// <returns><c>True</c> as successfully.</returns>
public bool AddDialogPages(CyDialogPageArgs args)
{
    AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
    // Adding is raised before added, with the same arguments, so handlers of the second event see
    // what the first added.
    FireAddingDialogPages(eventArgs);
    FireAddedDialogPages(eventArgs);
    // This always returns true. Failures in handlers are not reported through the return value.
    return true;
}

public Preview.BrivelinPreview Preview3D
{
    get { return this.preview3D; }
    set { this.preview3D = value; }
}

public override void GetObjectData(SerializationInfo info, StreamingContext context)
{
    base.GetObjectData(info, context);

    info.AddValue("solidTree", this.solidTree);
}

public CsgTreeNode SelectedNode
{
    get { return this.selectedNode; }
    set { this.selectedNode = value; }
}

public CsgTree SolidTree
{
    get { return this.solidTree; }
}

#endregion public methods
}


// SolidSubtractionProperties
// ==========================

/// <summary>
/// Properties of a solid subtraction, derived from <see cref="Brivelin.CaltaRa.Elements.SolidConstruction.SolidProperties"/>.
/// </summary>
[Serializable()]
public class SolidSubtractionProperties : SolidProperties, ICyDialogDefaultsProvider
{
#region class data

private LineProperties lineProps;
private bool elementSubtraction;
private BaseObjectCollList elementFoils;
private TypeList excludedElementTypes;
private bool objectSubtraction;
private BaseObjectCollList objectFoils;
private TypeList excludedObjectTypes;

/// <summary>
/// GUIDs of the foils, used to serialize the foil references.
/// </summary>
private GuidCollList elementFoilsGuids;
private ObjectScopeType elementScope;
private GuidCollList objectFoilsGuids;
private ObjectScopeType objectScope;

private BaseSolidSubtraction previewObject;

#endregion class data

#region constructors

/// <summary>
/// Default-Konstruktor.
/// </summary>
public SolidSubtractionProperties(PrimitiveType primitiveType)
    : base(typeof(BaseSolidSubtraction), primitiveType)
{
    // By default the view page is preferred, and both element and object subtraction start enabled
    // with Self scope.
    this.preferedPageDialog = PageDialogType.View;

    this.lineProps = new LineProperties();

    this.elementSubtraction = true;
    this.elementScope = ObjectScopeType.Self;
    this.elementFoils = new BaseObjectCollList();
    // With IsUnique set, each foil can appear at most once in the list.
    this.elementFoils.IsUnique = true;
    // Property BaseObjectCollList.Tag can only set, if its count is zero!
    // -------------------------------------------------------------------
    this.elementFoils.Tag = this.elementScope;
    this.excludedElementTypes = new TypeList();
    this.excludedElementTypes.IsUnique = true;
    this.objectSubtraction = true;
    this.objectScope = ObjectScopeType.Self;
    this.objectFoils = new BaseObjectCollList();
    this.objectFoils.IsUnique = true;
    // Property BaseObjectCollList.Tag can only set, if its count is zero!
    // -------------------------------------------------------------------
    this.objectFoils.Tag = this.objectScope;
    this.excludedObjectTypes = new TypeList();
    this.excludedObjectTypes.IsUnique = true;
}

/// <summary>
/// Copy-Konstruktor.
/// </summary>
/// <param name="sourceConstruction"><see cref="SolidConstructionProperties"/>-Referenz.</param>
public SolidSubtractionProperties(SolidConstructionProperties sourceConstruction)
    : base(sourceConstruction)
{
    if (sourceConstruction == null)
    {
        throw new BaseArgumentNullException("sourceConstruction");
    }
    // The base copy takes its type from the construction properties. The type is set again so this
    // instance behaves as a subtraction.
    this.type = typeof(BaseSolidSubtraction);

    // The line style is taken over from the construction. All subtraction settings start at the
    // same defaults as in the default constructor.
    this.lineProps = new LineProperties(sourceConstruction.LineProps);

    this.elementSubtraction = true;
    this.elementScope = ObjectScopeType.Self;
    this.elementFoils = new BaseObjectCollList();
    this.elementFoils.IsUnique = true;
    // Property BaseObjectCollList.Tag can only set, if its count is zero!
    // -------------------------------------------------------------------
    this.elementFoils.Tag = this.elementScope;
    this.excludedElementTypes = new TypeList();
    this.excludedElementTypes.IsUnique = true;
    this.objectSubtraction = true;
    this.objectScope = ObjectScopeType.Self;
    this.objectFoils = new BaseObjectCollList();
    this.objectFoils.IsUnique = true;
    // Property BaseObjectCollList.Tag can only set, if its count is zero!
    // -------------------------------------------------------------------
    this.objectFoils.Tag = this.objectScope;
    this.excludedObjectTypes = new TypeList();
    this.excludedObjectTypes.IsUnique = true;
}

/// <summary>
/// Copy constructor.
/// </summary>
public SolidSubtractionProperties(SolidSubtractionProperties source)
    : base(source)
{
    if (source == null)
    {
        throw new BaseArgumentNullException("source");
    }
    this.lineProps = new LineProperties(source.lineProps);
    this.elementSubtraction = source.elementSubtraction;
    this.elementScope = source.elementScope;
    // Clone copies the entries. The tag is taken over separately from the source list.
    this.elementFoils = (BaseObjectCollList)source.elementFoils.Clone();
    // Property BaseObjectCollList.Tag can only set, if its count is zero!
    // -------------------------------------------------------------------
    this.elementFoils.Tag = source.elementFoils.Tag;
    this.excludedElementTypes = (TypeList)source.excludedElementTypes.Clone();
    this.objectSubtraction = source.objectSubtraction;
    this.objectScope = source.objectScope;
    this.objectFoils = (BaseObjectCollList)source.objectFoils.Clone();
    // Property BaseObjectCollList.Tag can only set, if its count is zero!
    // -------------------------------------------------------------------
    this.objectFoils.Tag = source.objectFoils.Tag;
    this.excludedObjectTypes = (TypeList)source.excludedObjectTypes.Clone();
}

/// <summary>
/// Constructor needed for <seealso href="https://msdn.microsoft.com/en-us/library/58z58dzc(v=vs.110).aspx">
/// Serialization and Deserialization</seealso>.
/// </summary>
/// <param name="info">The <see href="https://msdn.microsoft.com/en-us/library/58z58dzc(v=vs.110).aspx#Anchor_6">
/// <see cref="System.Runtime.Serialization.SerializationInfo"/></see> in which to search for data.</param>
/// <param name="context">The <see href="https://msdn.microsoft.com/en-us/library/3z8dh126(v=vs.110).aspx">
/// <see cref="System.Runtime.Serialization.StreamingContext"/></see> of the file, from which this instance is deserialized.</param>
protected SolidSubtractionProperties(SerializationInfo info, StreamingContext context)
    : base(info, context)
{
    this.lineProps = (LineProperties)info.GetValue("lineProps", typeof(LineProperties));
    this.elementSubtraction = info.GetBoolean("elementSubtraction");
    // Scopes are stored as int and cast back without a range check.
    this.elementScope = (ObjectScopeType)info.GetInt32("elementScope");
    this.elementFoils = new BaseObjectCollList();
    this.elementFoils.IsUnique = true;
    // Property BaseObjectCollList.Tag can only set, if its count is zero!
    // -------------------------------------------------------------------
    this.elementFoils.Tag = this.elementScope;
    // The foil lists stay empty after deserialization. Only the GUIDs are kept here. The foil
    // objects are looked up later by ReconstructFoilReferences, once a document is available.
    this.elementFoilsGuids = (GuidCollList)info.GetValue("elementFoilsGuids", typeof(GuidCollList));
    this.excludedElementTypes = (TypeList)info.GetValue("excludedElementTypes", typeof(TypeList));
    // IsUnique is set again after deserialization so that later additions reject duplicates.
    this.excludedElementTypes.IsUnique = true;
    this.objectSubtraction = info.GetBoolean("objectSubtraction");
    this.objectScope = (ObjectScopeType)info.GetInt32("objectScope");
    this.objectFoils = new BaseObjectCollList();
    this.objectFoils.IsUnique = true;
    // Property BaseObjectCollList.Tag can only set, if its count is zero!
    // -------------------------------------------------------------------
    this.objectFoils.Tag = this.objectScope;
    this.objectFoilsGuids = (GuidCollList)info.GetValue("objectFoilsGuids", typeof(GuidCollList));
    this.excludedObjectTypes = (TypeList)info.GetValue("excludedObjectTypes", typeof(TypeList));
    this.excludedObjectTypes.IsUnique = true;
}

#endregion constructors

#region public methods

/// <summary>
/// Copies the values of this instance into another.
/// </summary>
/// <remarks>
/// Note: Nested dialog master data or dialog data are not copied, e. g dynamic labels.
/// </remarks>
/// <param name="destination">The destination of <see cref="Brivelin.CyGUI.Base.CyDialogData"/>.</param>
public override void CopyValuesTo(CyDialogData destination)
{
    if (destination == null)
    {
        throw new BaseArgumentNullException("destination");
    }
    if (destination == this)
    {
        // Stop copying process, destination is the current instance
        // ---------------------------------------------------------
        return;
    }
    // Check if destination has the same type as this instance
    // -------------------------------------------------------
    SolidSubtractionProperties target = destination as SolidSubtractionProperties;
    if (target == null)
    {
        throw new BaseArgumentException("Parameter has not type 'SolidSubtractionProperties'.", "destination");
    }
    base.CopyValuesTo(target);

    // The target keeps its own LineProperties instance, and only the values are copied into it.
    target.lineProps.CopyValuesFrom(this.lineProps);
    target.elementSubtraction = this.elementSubtraction;
    target.elementScope = this.elementScope;
    // The lists are cleared and refilled rather than replaced, so references to the target's lists
    // stay valid. The foils themselves are shared, not cloned.
    target.elementFoils.Clear();
    target.elementFoils.AddRange(this.elementFoils);
    // Property BaseObjectCollList.Tag can only set, if its count is zero!
    // -------------------------------------------------------------------
    target.elementFoils.Tag = target.elementScope;
    target.excludedElementTypes.Clear();
    target.excludedElementTypes.AddRange(this.excludedElementTypes);
    target.objectSubtraction = this.objectSubtraction;
    target.objectScope = this.objectScope;
    target.objectFoils.Clear();
    target.objectFoils.AddRange(this.objectFoils);
    // Property BaseObjectCollList.Tag can only set, if its count is zero!
    // -------------------------------------------------------------------
    target.objectFoils.Tag = target.objectScope;
    target.excludedObjectTypes.Clear();
    target.excludedObjectTypes.AddRange(this.excludedObjectTypes);
}

/// <summary>
/// Gets the category name of the configuration category correlated with the current element type.
/// </summary>
/// <param name="categoryType"><see cref="Brivelin.CyUtil.Configuration.CyConfigCategoryType"/>-Value,
/// which determines the category to be returned.</param>
/// <returns>Name of the configuration category correlated with the current element type.</returns>
public override string GetCategoryName(CyConfigCategoryType categoryType)
{
    // The value 100 is used only as a marker meaning that no primitive type was found. It is
    // checked again below.
    PrimitiveType primType = (PrimitiveType)100;

    CsgNodeSolid selNode = this.selectedNode as CsgNodeSolid;
    CsgNodeSolid rootNode = this.solidTree.Root as CsgNodeSolid;
    // A root that is a single leaf wins over the selected node. For a one-primitive tree the
    // selection is ignored.
    if ((rootNode != null) && rootNode.IsLeaf)
    {
        primType = rootNode.PrimitiveType;
    }
    else if (selNode != null)
    {
        primType = selNode.PrimitiveType;
    }
    // With no primitive type to look up, an empty category name is returned instead of querying
    // the configuration.
    if (primType == (PrimitiveType)100)
    {
        return string.Empty;
    }
    return GlobalConfig.GetCategoryName(categoryType, this.type, (int)primType, this);
}

/// <summary>
/// Reads the data from the default values configuration.
/// </summary>
/// <param name="eventArgs"><see cref="Brivelin.CyGUI.Base.CyDialogDefaultsEventArgs"/>-Referenz.</param>
/// <returns><c>True</c>, if method was successfully executed.</returns>
public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
{
    CyConfigCategory category = eventArgs.ConfigCategory;
    if (category != null)
    {
        // Get CsgTree specific element properties from configuration
        // ---------------------------------------------------------
        CsgNodeSolid rootNode = this.solidTree.Root as CsgNodeSolid;
        if ((rootNode != null) && rootNode.IsLeaf)
        {
            rootNode.ReadDefaults(category);
        }
        // Read further element properties from defaults
        // ---------------------------------------------
        this.lineProps.ReadDefaults(eventArgs);
        this.elementSubtraction = category.GetValue<bool>("ElementSubtraction", true);
        // A missing key yields 0, which is cast to ObjectScopeType without a range check.
        this.elementScope = (ObjectScopeType)category.GetValue<int>("ElementScope", 0);
        this.elementFoils.Tag = this.elementScope;
        this.objectSubtraction = category.GetValue<bool>("ObjectSubtraction", true);
        this.objectScope = (ObjectScopeType)category.GetValue<int>("ObjectScope", 0);
        this.objectFoils.Tag = this.objectScope;
    }
    // The materials are filled in a fixed order: the stored user material for this type and
    // subtype first, then the built-in default if none exists. Existing materials are never
    // replaced here.
    if (this.materials.Count == 0)
    {
        // Add default user material of the current object type
        // ------------------------------------------------------
        AECMaterial userMaterial = AECManager.UserMaterials[this.UniqueTypeDescription, this.subType, 0];
        if (userMaterial != null)
        {
            this.materials.Add(userMaterial);
        }
    }
    if (this.materials.Count == 0)
    {
        // No user material exists so set up default translucent red material
        // --------------------------------------------------------------------------------
        this.CreateDefaultMaterials();
    }
    // False means no category was found. Even then the material fallback above has already run.
    return category != null;
}

/// <summary>
/// Writes the element defaults to the default values configuration.
/// </summary>
/// <param name="eventArgs"><see cref="Brivelin.CyGUI.Base.CyDialogDefaultsEventArgs"/>-Referenz.</param>
/// <returns><c>True</c>, if method was successfully executed.</returns>
public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
{
    CyConfigCategory category = eventArgs.ConfigCategory;
    if (category == null)
    {
        return false;
    }
    // Write CsgTree specific element properties to the configuration
    // ------------------------------------------------------------
    CsgNodeSolid selNode = this.selectedNode as CsgNodeSolid;
    CsgNodeSolid rootNode = this.solidTree.Root as CsgNodeSolid;
    // The choice of node follows the same priority as GetCategoryName. This keeps defaults written
    // into the category that is read for the same tree.
    if ((rootNode != null) && rootNode.IsLeaf)
    {
        rootNode.WriteDefaults(category);
    }
    else if (selNode != null)
    {
        selNode.WriteDefaults(category);
    }
    // Write further element properties to the configuration
    // ----------------------------------------------------
    this.lineProps.WriteDefaults(eventArgs);
    category.SetValue("ElementSubtraction", this.elementSubtraction);
    category.SetValue("ElementScope", (int)this.elementScope);
    category.SetValue("ObjectSubtraction", this.objectSubtraction);
    category.SetValue("ObjectScope", (int)this.objectScope);
    // Only the first material is stored as user material. ReadDefaults also restores just one
    // material.
    if (this.materials.Count > 0)
    {
        // Store first dialog material of current object type as user material
        // -------------------------------------------------------------------------------------------------------
        AECManager.UserMaterials.Add(new AECMaterialContainerElement(this.UniqueTypeDescription, this.subType, 0, this.materials[0] as AECMaterial));
        AECManager.UserMaterials.Write();
    }
    // The result reflects only whether the configuration could be persisted. The user material
    // write above does not affect it.
    return category.Configuration.PersistChanges();
}

public override object PreviewObject
{
    get { return this.previewObject; }
}

/// <summary>
/// Creates the inner preview <see cref="Brivelin.CyCore.BaseObject"/>.
/// </summary>
public override void CreatePreviewObject()
{
    if (this.previewObject == null)
    {
        // The preview object is built once and its geometry constructed. Later calls only push the
        // current dialog data into it with ApplyDataToObject.
        this.previewObject = new BaseSolidSubtraction(null, this.DialogDataObjects, true);
        this.previewObject.ConstructSolidGeometry();
    }
    else
    {
        this.previewObject.ApplyDataToObject(this, null);
    }
    if (this.preview3D != null)
    {
        // The scene is cleared first so that only the current preview object is shown, not earlier
        // versions of it.
        this.preview3D.Scene.ClearScene();
        this.preview3D.Scene.AddObject(this.previewObject.GetVisualizationObject());
        // ShowAll is used on creation. The update path only refreshes the view, which keeps the
        // user's camera.
        this.preview3D.ShowAll();
    }
}

/// <summary>
/// Updates the inner preview <see cref="Brivelin.CyCore.BaseObject"/>.
/// </summary>
public override void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
{
    if (this.previewObject == null)
    {
        this.previewObject = new BaseSolidSubtraction(null, this.DialogDataObjects, true);
        this.previewObject.ConstructSolidGeometry();
    }
    else
    {
        // The change arguments are passed on so the preview can apply just the changed values.
        this.previewObject.ApplyDataToObject(this, eventArgs);
    }
    if (this.preview3D != null)
    {
        this.preview3D.Scene.ClearScene();
        this.preview3D.Scene.AddObject(this.previewObject.GetVisualizationObject());
        this.preview3D.Refresh();
    }
}

public override object Clone()
{
    return new SolidSubtractionProperties(this);
}

/// <summary>
/// Populates a provided SerializationInfo with the data needed to serialize the current instance.
/// Implementation of <see href="https://msdn.microsoft.com/en-us/library/58z58dzc.aspx">ISerializable</see>.
/// </summary>
/// <param name="info">The <see href="https://msdn.microsoft.com/en-us/library/58z58dzc(v=vs.110).aspx#Anchor_6">
/// <see cref="System.Runtime.Serialization.SerializationInfo"/></see> to populate with data.</param>
/// <param name="context">The <see href="https://msdn.microsoft.com/en-us/library/3z8dh126(v=vs.110).aspx">
/// <see cref="System.Runtime.Serialization.StreamingContext"/></see> for this serialization.</param>
public override void GetObjectData(SerializationInfo info, StreamingContext context)
{
    base.GetObjectData(info, context);

    info.AddValue("lineProps", this.lineProps);
    // Serialize foils by Guid because of references
    // --------------------------------------------
    this.WriteFoilGuids();
    info.AddValue("elementSubtraction", this.elementSubtraction);
    info.AddValue("elementScope", (int)this.elementScope);
    info.AddValue("elementFoilsGuids", this.elementFoilsGuids);
    info.AddValue("excludedElementTypes", this.excludedElementTypes);
    info.AddValue("objectSubtraction", this.objectSubtraction);
    info.AddValue("objectScope", (int)this.objectScope);
    info.AddValue("objectFoilsGuids", this.objectFoilsGuids);
    info.AddValue("excludedObjectTypes", this.excludedObjectTypes);
}

/// <summary>
/// Create the default material colors for visualization.
/// </summary>
/// <remarks>
/// Inherited from <see cref="AECProperties"/>.
/// </remarks>
public override void CreateDefaultMaterials()
{
    // The visualization materials are disposed before the list is cleared. Clearing alone would
    // drop the references without releasing them.
    if (this.materials.Count > 0)
    {
        // Dispose and clear visu materials because default value leds new ones
        // -------------------------------------------------------------------
        this.materials.DisposeVisuMaterials();
        this.materials.Clear();
    }
    // The material is created with an empty name.
    AECMaterial mat = AECManager.MaterialDatabase.CreateMaterial(string.Empty, false, true);
    mat.CreateDefaultVisuMaterial();
    // RGB 0.8/0.2/0.2 gives a mainly red base color. Transparency is set to 0.4 so the subtracting
    // solid stays see-through in views.
    mat.VisuMaterial.BaseColor.Set(0.8, 0.2, 0.2);
    mat.VisuMaterial.Transparency = 0.4;
    this.materials.Add(mat);
}

/// <summary>
/// Called, if references have to be reconstructed, e. g. after loading a document.
/// </summary>
public override void OnReconstructReferences()
{
    // The base references are rebuilt before the foils are resolved.
    base.OnReconstructReferences();

    // For connected sub-structures
    // ----------------------------
    BaseObject owner = this.Parent as BaseObject;
    // References are rebuilt only when the parent is a BaseObject, because the document comes from
    // it.
    if (owner != null)
    {
        ReconstructFoilReferences(owner.Document);
    }
}

#endregion public methods

#region public properties

/// <summary>
/// Gets the line properties of axis stuff.
/// </summary>
[AssignableProperty(typeof(ResourceHelper), "strContourLineProps")]
public LineProperties LineProps
{
    get { return this.lineProps; }
}

/// <summary>
/// Gets or sets the flag of an existing element subtraction.
/// </summary>
public bool ElementSubtraction
{
    get { return this.elementSubtraction; }
    set { this.elementSubtraction = value; }
}

/// <summary>
/// Gets or sets the scope of the element foils.
/// </summary>
public ObjectScopeType ElementScope
{
    get { return this.elementScope; }
    set
    {
        // The tag is kept equal to the scope so that code reading only the list's tag sees the
        // same scope.
        this.elementScope = value;
        // Property BaseObjectCollList.Tag can only set, if its count is zero!
        // -------------------------------------------------------------------
        this.elementFoils.Tag = this.elementScope;
    }
}

/// <summary>
/// Gets or sets the collection of the element foils.
/// </summary>
public BaseObjectCollList ElementFoils
{
    get { return this.elementFoils; }
    set
    {
        // The list is always cleared first, so setting null empties the foils.
        if (ReferenceEquals(value, this.elementFoils))
            value = (BaseObjectCollList)this.elementFoils.Clone();
        this.elementFoils.Clear();
        if (value != null)
        {
            this.elementFoils.AddRange(value);
            // When the incoming list carries an ObjectScopeType tag, it also changes this scope.
            // Otherwise the current scope is kept.
            if (value.Tag is ObjectScopeType)
            {
                this.elementScope = (ObjectScopeType)value.Tag;
                // Property BaseObjectCollList.Tag can only set, if its count is zero!
                // -------------------------------------------------------------------
                this.elementFoils.Tag = this.elementScope;
            }
            else
            {
                // Property BaseObjectCollList.Tag can only set, if its count is zero!
                // -------------------------------------------------------------------
                this.elementFoils.Tag = this.elementScope;
            }
        }
    }
}

/// <summary>
/// Gets the element types excluded from the subtraction.
/// </summary>
public TypeList ExcludedElementTypes
{
    get { return this.excludedElementTypes; }
}

/// <summary>
/// Gets or sets the flag of an existing object subtraction.
/// </summary>
public bool ObjectSubtraction
{
    get { return this.objectSubtraction; }
    set { this.objectSubtraction = value; }
}

/// <summary>
/// Gets or sets the scope of the object foils.
/// </summary>
public ObjectScopeType ObjectScope
{
    get { return this.objectScope; }
    set
    {
        this.objectScope = value;
        // Property BaseObjectCollList.Tag can only set, if its count is zero!
        // -------------------------------------------------------------------
        this.objectFoils.Tag = this.objectScope;
    }
}

/// <summary>
/// Gets or sets the collection of the object foils.
/// </summary>
public BaseObjectCollList ObjectFoils
{
    get { return this.objectFoils; }
    set
    {
        if (ReferenceEquals(value, this.objectFoils))
            value = (BaseObjectCollList)this.objectFoils.Clone();
        this.objectFoils.Clear();
        if (value != null)
        {
            this.objectFoils.AddRange(value);
            if ((value.Tag is ObjectScopeType))
            {
                this.objectScope = (ObjectScopeType)value.Tag;
                // Property BaseObjectCollList.Tag can only set, if its count is zero!
                // -------------------------------------------------------------------
                this.objectFoils.Tag = this.objectScope;
            }
            else
            {
                // Property BaseObjectCollList.Tag can only set, if its count is zero!
                // -------------------------------------------------------------------
                this.objectFoils.Tag = this.objectScope;
            }
        }
    }
}

/// <summary>
/// Gets the object types excluded from the subtraction.
/// </summary>
public TypeList ExcludedObjectTypes
{
    get { return this.excludedObjectTypes; }
}

#endregion public properties

#region public methods

/// <summary>
/// Creates the <see cref="Brivelin.CySolid.Solid"/> from <see cref="Brivelin.CySolid.Csg.CsgTreeNode"/> tree.
/// </summary>
/// <returns><see cref="Brivelin.CySolid.Solid"/> reference if successful, otherwise <c>Null</c>.</returns>
public Solid CreateSolid()
{
    // Root must be set. A null transform list is passed, so the solid is computed without an extra
    // transform.
    return this.solidTree.Root.ComputeSolid((Transform3DList)null);
}

public Image CreatePreviewImage(int width, int height)
{
    if (previewObject == null)
    {
        // Without dialog data objects, a one-element list holding this instance is used as the
        // source of the preview.
        if (this.DialogDataObjects == null)
        {
            List<BaseProperties> element = new List<BaseProperties>(1);
            element.Add(this);
            previewObject = new BaseSolidSubtraction(null, element, true);
        }
        else
        {
            previewObject = new BaseSolidSubtraction(null, this.DialogDataObjects, true);
        }
        previewObject.ConstructSolidGeometry();
    }
    else
    {
        previewObject.ApplyDataToObject(this, null);
    }
    // The image is rendered from the same visualization object as the 3D preview. It does not
    // depend on preview3D being set.
    return SceneManager.CreatePreviewForObject(previewObject.GetVisualizationObject(), width, height);
}

#endregion public methods

#region private methods

internal void OnObjectCollChangedHandler(BaseObjectEventArgs e)
{
    // The event is ignored unless these properties belong to a BaseSolidSubtraction, since its
    // foil and document are needed.
    BaseSolidSubtraction ownerElement = this.Parent as BaseSolidSubtraction;
    if (ownerElement == null)
    {
        return;
    }

    // Special case ONLY for preview dialog:
    // -------------------------------------
    if ((this.elementFoils.Count == 0) && (this.objectFoils.Count == 0))
    {
        switch (this.elementScope)
        {
        case ObjectScopeType.Self:
            this.elementFoils.Clear();
            this.elementFoils.Add(ownerElement.Foil);
            break;

        // Selectable foils are taken at the moment this runs. Foils added to the document later
        // are not included.
        case ObjectScopeType.All:
            this.elementFoils.Clear();
            this.elementFoils.AddRange(ownerElement.Document.GetSelectableFoils());
            break;
        }

        switch (this.objectScope)
        {
        case ObjectScopeType.Self:
            this.objectFoils.Clear();
            this.objectFoils.Add(ownerElement.Foil);
            break;

        case ObjectScopeType.All:
            this.objectFoils.Clear();
            this.objectFoils.AddRange(ownerElement.Document.GetSelectableFoils());
            break;
        }
        return;
    }
    // This is reached when at least one list already has foils. Both lists are then replaced by
    // the foils the stored GUIDs resolve to.
    this.ReconstructFoilReferences(ownerElement.Document);
}

internal void OnAfterUndoRedoEventHandling(BaseObjectEventArgs e)
{
    // After undo or redo the foil lists may hold restored objects. The GUIDs are rewritten so that
    // the next save or undo step matches them.
    this.WriteFoilGuids();
}

/// <summary>
/// Write parent component foils to serialize via GUIDs
/// </summary>
private void WriteFoilGuids()
{
    // An existing list is cleared and reused. A new list is created only on the first call, sized
    // to the current foil count.
    if (this.elementFoilsGuids == null)
    {
        this.elementFoilsGuids = new GuidCollList(this.elementFoils.Count);
    }
    else
    {
        this.elementFoilsGuids.Clear();
    }
    // The GUIDs are written in list order, so reconstruction restores the same order.
    foreach (IBaseObject item in this.elementFoils)
    {
        // The cast throws if an entry is not a BFoil. The null check only skips null entries.
        BFoil foil = (BFoil)item;
        if (foil != null)
        {
            this.elementFoilsGuids.Add(foil.ObjectGuid);
        }
    }
    if (this.objectFoilsGuids == null)
    {
        this.objectFoilsGuids = new GuidCollList(this.objectFoils.Count);
    }
    else
    {
        this.objectFoilsGuids.Clear();
    }
    foreach (IBaseObject item in this.objectFoils)
    {
        BFoil foil = (BFoil)item;
        if (foil != null)
        {
            this.objectFoilsGuids.Add(foil.ObjectGuid);
        }
    }
}

/// <summary>
/// Reconstruct foils by GUIDs. Usefull after de-serializing. (UnDo/Redo references)
/// </summary>
/// <param name="doc">The current document.</param>
private void ReconstructFoilReferences(Document doc)
{
    // Without a document nothing can be resolved, and both foil lists are left as they are.
    if (doc == null)
    {
        return;
    }
    // A null GUID list means no GUIDs were ever written or read, so the current foils are kept
    // unchanged.
    if (this.elementFoilsGuids != null)
    {
        // The list is rebuilt from the GUIDs. A GUID that no longer resolves to a BFoil is skipped
        // without error, so the list can come back shorter than it was saved. Example: three GUIDs
        // with one layer deleted give two foils.
        this.elementFoils.Clear();
        foreach (Guid item in this.elementFoilsGuids)
        {
            BFoil foil = doc.FindBaseObjectByGuid(item) as BFoil;
            if (foil != null)
            {
                this.elementFoils.Add(foil);
            }
        }
        this.elementFoils.Tag = this.elementScope;
    }
    if (this.objectFoilsGuids != null)
    {
        this.objectFoils.Clear();
        foreach (Guid item in this.objectFoilsGuids)
        {
            BFoil foil = doc.FindBaseObjectByGuid(item) as BFoil;
            if (foil != null)
            {
                this.objectFoils.Add(foil);
            }
        }
        this.objectFoils.Tag = this.objectScope;
    }
}

#endregion private methods
}
}
