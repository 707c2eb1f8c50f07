/*
 * Shows one finite-element item of a thermal detail as coloured solids with an HTML tooltip of its
 * numbering, and defines the properties class that holds those numbers, counts and node indices.
 * The element stores a cloned properties object in its property collection, and FemEleProps finds
 * it again by type. GetVisualizationObject builds a group node and caches it. The node is empty
 * when the element is hidden, is a scaled structured node when the detail's element scale is not
 * 1, and otherwise holds one blue or red child per solid. ConstructSolidGeometry disposes the
 * cached node instead of building geometry, and OnAppliedData calls it before creating a new node.
 */
using Brivelin;using System;using System.Drawing;using System.Runtime.Serialization;using DortaRo.Elements;using Brivelin.PlugIns.PsiTherm3D.Elements3D.Detail3D;using Brivelin.CyCore;using Brivelin.CyCore.Collections;using Brivelin.CyMath;using Brivelin.CyGUI.Base;using Brivelin.CyVisu;using Brivelin.CyVisu.Public;using Brivelin.CyAEC.Elements;using Brivelin.CySolid;using Brivelin.PrilaZo;using Brivelin.PrilaZo.Collections;namespace Brivelin.PlugIns.PsiTherm3D.Elements3D.Superelements{

[Serializable]
[NineRays.Obfuscator.NotObfuscateAttribute]
public class DEBUG_FemVisuElement : NcElement, ISerializable
{

public DEBUG_FemVisuElement(Document doc, DEBUG_FemVisuElementProperties props) : base(doc)


{

// The element keeps a clone of props rather than the caller's instance, though the clone shares
// the NodeInds array (see CopyValuesFrom); the returned index is not used.
int i = Properties.Add(((CyDialogData)props).Clone() as DEBUG_FemVisuElementProperties);
}


public DEBUG_FemVisuElement(DEBUG_FemVisuElement source) : base(source) {}


public DEBUG_FemVisuElementProperties FemEleProps


{

get 
{



// Walks the element's property collection and returns the first entry of this properties type, or
// null when there is none.
IBasePropertiesEnumerator it = objectProps.GetEnumerator();while (it.MoveNext()){



DEBUG_FemVisuElementProperties props = it.Current as DEBUG_FemVisuElementProperties;
if (props != null)


return props;
}return null;
}
}


// define pure virtuals of AECElement :


public override object Clone() 
{


// The copy gets a fresh GUID and becomes a distinct object; CloneUndo below assigns no new GUID.
DEBUG_FemVisuElement newClone = new DEBUG_FemVisuElement(this)
{
objectGuid = Guid.NewGuid(),
};

return newClone;
}


public override object CloneUndo() 
{


return new DEBUG_FemVisuElement(this);
}


public override void OnReconstructSolidGeometry()


{base.OnReconstructSolidGeometry();
// Runs after the base reconstruction; here it only drops the cached scene node.
ConstructSolidGeometry();
}


public override ISceneNode GetVisualizationObject() 







{
// A hidden element gets an empty selectable group node, built anew on each call and replacing any
// cached node.
if (IsHide)

{
IGroupNode groupNode = SceneManager.CreateGroupNode();
groupNode.GUID = ObjectGuid;

visualizationObject = groupNode;

groupNode.Selectable = true;
groupNode.LockDispose = true;
return groupNode;
}









// The node is built only when none is cached, so the colours set below reflect the selection state
// at build time, not at later calls.
if (visualizationObject == null)
{
PsiDetail3DElement detail = PsiTherm3D.getDetail();
// Without a current detail nothing is built, and the cached field, still null, is returned.
if (detail != null)
{
// A scale of exactly 1.0 takes the per-solid coloured branch; any other value, e.g. 0.5, sends all
// solids in one list to the helper together with that scale.
double scale = detail.DetailProps.GetElementScale();
if (scale != 1.0)
{
IGroupNode groupNode = SceneManager.CreateGroupNode();
groupNode.GUID = ObjectGuid;

BaseList<Solid> solidList = new BaseList<Solid>();










foreach (Solid solid in this.Solids )
solidList.Add(solid);
ISceneNode sceneNode = VisualizationMatHelper.GetStructuredVisualizationObject(base.VisualizationMaterials, solidList, scale);
// A null result from the helper still leaves an empty group node cached.
if (sceneNode != null)
groupNode.AddChild(sceneNode);

visualizationObject = groupNode;

groupNode.Selectable = true;
groupNode.LockDispose = true;
}
else
{
IGroupNode groupNode = SceneManager.CreateGroupNode();
groupNode.GUID = ObjectGuid;









foreach (Solid solid in this.Solids )
{
ISceneNode solidNode = solid.VisualizationObject(base.VisualizationMaterials);
{
// Nodes without a material are added uncoloured. Unselected solids are drawn blue at transparency
// 0.9 and selected ones red at 0.5, both without texture.
if (solidNode.Material != null)
{
if (IsSelected == false)
{
solidNode.Material.BaseColor = new Color4(Color.FromArgb(255, Color.Blue));
solidNode.Material.BaseTexture = null;
solidNode.Material.Transparency = 0.9;
}
else
{
solidNode.Material.BaseColor = new Color4(Color.FromArgb(255, Color.Red));
solidNode.Material.BaseTexture = null;
solidNode.Material.Transparency = 0.5;
}
}

                        int result = groupNode.AddChild(solidNode);
}
}

visualizationObject = groupNode;

groupNode.Selectable = true;
groupNode.LockDispose = true;
}
}
}

return visualizationObject;
}


public override void Select(ViewMan viewMan) 
{
base.Select(viewMan);
}


public override ObjectToolTipInfo GetToolTipInfoCustomize(System.Drawing.Point point, ViewMapGeo viewMap) 
{

DEBUG_FemVisuElementProperties ep = FemEleProps;
ObjectToolTipInfo pTTInfo = new ObjectToolTipInfo();

// Each value line ends with a break; node indices are listed, one "- index" line each, only when
// NodeInds is set.
pTTInfo.ToolTipText = "<nobr>";
pTTInfo.ToolTipText += "<BR />";
pTTInfo.ToolTipText += "<b>FemVisu"
 + " " + "No." + ": " + ep.Number;
pTTInfo.ToolTipText += "<BR />";
pTTInfo.ToolTipText += "<b>FemVisu"
 + " " + "Super" + " "+ "No." + ": " + ep.NumberSuper;
pTTInfo.ToolTipText += "<BR />";
pTTInfo.ToolTipText += "<b>FemVisu"
 + " " + "Local" + " "+ "No." + ": " + ep.NumberLocal;
pTTInfo.ToolTipText += "<BR />";
pTTInfo.ToolTipText += "<b>Cnt Nodes(private)" + ": " + ep.CntNodes;
pTTInfo.ToolTipText += "<BR />";
pTTInfo.ToolTipText += "<b>Cnt Faces(private)" + ": " + ep.CntFaces;
pTTInfo.ToolTipText += "<BR />";
if (ep.NodeInds != null)


{
pTTInfo.ToolTipText += "<b>Cnt Nodes" + "</b>" + "<BR/>";
foreach (var nodeIndex in ep.NodeInds )
pTTInfo.ToolTipText += "<b>" + $"- {nodeIndex}" + "</b>" + "<BR/>";
pTTInfo.ToolTipText += "<BR />";
}
return pTTInfo;
}

public override void ConstructSolidGeometry() 
{
try 
{
// Disposal errors are logged at debug level and swallowed, so reconstruction continues.
if (visualizationObject != null)


DisposeVisualizationObject(false);
}
catch (Exception e) 
{
Logging.Log(this, e.StackTrace, LoggingType.Debug);
}
}


public override Transform3D TextureTransform 
{
get 
{
// A new default Transform3D is returned on each call.
return new Transform3D();
}
}


protected override void OnAppliedData(AppliedDataEventArgs eventArgs) 
{

base.OnAppliedData(eventArgs);

// Geometry and the scene node are rebuilt only when no inner event data was passed; with event
// data, only the base handling runs.
if (eventArgs == null || eventArgs.EventArgs == null)
{
this.ConstructSolidGeometry();
this.visualizationObject = this.CreateVisualizationObject();
}
}




public override void Insert2DRep(ViewMan2D viewMan) 
{
try
{
base.Insert2DRep(viewMan);
}
catch (Exception ex)
{
// Errors from the base 2D insertion are logged and not rethrown.
Logging.Log(this, ResourceHelper.GetString("strUnhandledException"), ex, LoggingType.Debug);
}
}







public override void Insert3DRep(ViewMan3D viewMan) 
{
try
{
base.Insert3DRep(viewMan);
{
// The local name hides the field. The node gets this element's selection and highlight flags
// before it is inserted.
ISceneNode visualizationObject = GetVisualizationObject();
if (visualizationObject != null)
{
visualizationObject.Selected = objectSelected;
visualizationObject.Highlighted = objectHighlighted;

viewMan.InsertVisualizationObject(this, visualizationObject);
}
}
}
catch (Exception ex)
{
Logging.Log(this, ResourceHelper.GetString("strUnhandledException3"), ex, LoggingType.Debug);
}
}
}




[Serializable]
public class DEBUG_FemVisuElementProperties : AECProperties, ISerializable, ICyDialogDefaultsProvider, ICyDialogPageProvider
{
/// <summary>
/// Node index array of the item; stays null until set and is shared between instances by
/// CopyValuesFrom.
/// </summary>
private int[] nodeInds;
/// <summary>
/// Numbers and counts default to -1, and the tooltip shows them as they are when never set.
/// </summary>
private int number = -1;
private int numberLoc = -1;
private int numberSuper = -1;
private int cntNodes = -1;
private int cntFaces = -1;
public DEBUG_FemVisuElementProperties() : base(typeof (DEBUG_FemVisuElement), 0) {}


public DEBUG_FemVisuElementProperties(Type baseObjectType, int subType) : base(baseObjectType, subType) {}


public DEBUG_FemVisuElementProperties(DEBUG_FemVisuElementProperties source) : base(source)


{

// Copies the fields declared here after the base copy constructor has run.
CopyValuesFrom(source);
}


/// <summary>
/// This constructor body reads none of the fields declared in this class.
/// </summary>
public DEBUG_FemVisuElementProperties(SerializationInfo info, StreamingContext context) : base(info, context) {}


#region Direct access

public int Number 	



{
get 
{
return this.number;
}
set 
{
this.number = value;
}
}

public int NumberLocal 	



{
get 
{
return this.numberLoc;
}
set 
{
this.numberLoc = value;
}
}

public int NumberSuper 	



{
get 
{
return this.numberSuper;
}
set 
{
this.numberSuper = value;
}
}

public int CntNodes 	



{
get 
{
return this.cntNodes;
}
set 
{
this.cntNodes = value;
}
}

public int CntFaces 	



{
get 
{
return this.cntFaces;
}
set 
{
this.cntFaces = value;
}
}

public int[] NodeInds 
{
get 
{
return this.nodeInds;
}
set 
{
this.nodeInds = value;
}
}

#endregion Direct access



// define virtuals of ICyDialogDefaultsProvider :  
public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) 
{
// Defaults are neither read nor written; both calls just report success.
return true;
}
public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) 
{
return true;
}
// define virtuals of ICyDialogPageProvider :

public bool AddDialogPages(CyDialogPageArgs args) 

{
// Fires the adding and then the added event with the same args, so listeners supply the dialog
// pages; this class adds none itself.
AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

FireAddingDialogPages(eventArgs);
FireAddedDialogPages(eventArgs);

return true;
}


// define pure virtuals of BaseProperties :
public override object Clone() 
{

DEBUG_FemVisuElementProperties props = new DEBUG_FemVisuElementProperties(this);
return props;
}



public void CopyValuesFrom(DEBUG_FemVisuElementProperties src) 
{

this.number = src.number;
this.numberLoc = src.numberLoc;
this.numberSuper = src.numberSuper;
this.cntFaces = src.cntFaces;
this.cntNodes = src.cntNodes;
// Only the array reference is copied, so source and target share one node index array.
this.nodeInds = src.nodeInds;
}}

}
