/*
 * Implements a bar-shaped super element of a thermal 3D detail on top of the bar base element. It
 * carries mesh references, macro elements, finite macro solids and visible-surface data, all
 * assigned from outside through its properties. Its constructors build a beam node in a new NcTree
 * from an axis line, a placement matrix with a length, or a matrix with a cross-section polygon,
 * and fall back to a resource name. VisualizationMatHelper decides whether 2D and 3D output
 * appears. GetVisualizationObject adds edges when the bar is selected and otherwise appends
 * transparent solids outlined by red lines, which Deselect clears again.
 */
using System;using System.Collections.Generic;using System.Drawing;using System.Runtime.Serialization;using System.Windows.Forms;using Brivelin.CyCore;using Brivelin.CyCore.Collections;using Brivelin.CyCore.Dragging;using Brivelin.CyGUI.Base;using Brivelin.CyMath;using Brivelin.CyMath.Geo3D;using Brivelin.CyMath.Collections;using Brivelin.BridaRen;using Brivelin.CySolid;using Brivelin.CySolid.Base;using Brivelin.CySolid.Collections;using Brivelin.PrilaZo;using Brivelin.PrilaZo.Attributes;using Brivelin.PrilaZo.Collections;using Brivelin.CyVisu;using Brivelin.CyVisu.Public;using Brivelin.CyAEC.Elements;using DortaRo;using DortaRo.Elements.BarElements;using Brivelin.AECPlus.Elements.Common;using Brivelin.PlugIns.PsiTherm3D.Mesh;using Brivelin.PlugIns.PsiTherm3D.MathTools.VisibleSurfaceDetection;namespace Brivelin.PlugIns.PsiTherm3D.Elements3D.Superelements{[Serializable]public class SuperBarElement : BarBaseElement, ISuperElement3D{BaseList<MeshSuperElement> meshRefList;
BaseList<MacroBaseEle> meshMacroEleList;
BaseList<Solid> meshFiniteMacroSolids;
SolidCollList transparentSolidList;
/// <summary>
/// The visible-surface list starts empty, while the other mesh lists stay null until assigned.
/// </summary>
BaseList<VisibleSurface> visibleSurfaces = new BaseList<VisibleSurface>();







public SuperBarElement(Document doc, BarBaseProperties properties) : base(doc, properties, true)
{

// These two constructors build solid geometry at once; the cloneVisuMat and document-only
// constructors do not.
ConstructSolidGeometry();
}

public SuperBarElement(Document doc, BarNcBaseProperties properties) : base(doc, properties)


{

ConstructSolidGeometry();
}

public SuperBarElement(Document doc, BarBaseProperties properties, bool cloneVisuMat) : 
base(doc, properties, cloneVisuMat)
{

}

public SuperBarElement(Document doc) : base(doc, null, true)


{


}

public SuperBarElement(SuperBarElement src) : base(src) {}


	/// <summary>
	/// ctor for creating section
	/// </summary>
	/// <param name="doc"></param>
	/// <param name="axis"></param>
	/// <param name="rotX"></param>
	/// <param name="properties"></param>

public SuperBarElement(Document doc, Line3 axis, double rotX, BarBaseProperties properties) : base(doc, properties, true)
{
NcTree tree = new NcTree();
// The beam node runs from axis.p1 to axis.p2 with the width, height and posture of properties and
// the rotation rotX.
this.Bough = tree.Root.CreateBeamNode(true, properties.Name, axis.p1, axis.p2, properties.AxisPosture, properties.Width, properties.Height, rotX, 1);














// The resource default name is applied only when the given name is empty.
if ((properties.Name as string).Length < 1)
BarProperties.Name = ResourceHelper.GetString("strSuperBarElement");
}

public SuperBarElement(Document doc, Matrix34 globalMatrix, double axisLen, BarBaseProperties properties) 


: base(doc, properties, true)


{
NcTree tree = new NcTree();

// Here the axis comes from globalMatrix and axisLen instead of two end points.
Bough = tree.Root.CreateBeamNode(true, properties.Name, globalMatrix, properties.AxisPosture, axisLen, properties.Width, properties.Height, 1);

if ((properties.Name as string).Length < 1)
BarProperties.Name = ResourceHelper.GetString("strSuperBarElement");
}

public SuperBarElement(Document doc, Matrix34 globalMatrix, double axisLen, Poly2List crossSection, BarBaseProperties properties) : base(doc, properties, true)


{
// The two axis points are where the matrix maps 0 and axisLen along its X axis; with axisLen 2
// they lie 2 units apart.
Vector3List points = new Vector3List();
points.Add(globalMatrix.MultPointX(0));
points.Add(globalMatrix.MultPointX(axisLen));

// Unlike the other constructors, this one always sets the default name, and only the first polygon
// of crossSection is used.
BarProperties.Name = ResourceHelper.GetString("strSuperBarElement");

NcTree tree = new NcTree();
Bough = tree.Root.CreateBeamNode(true, properties.Name, globalMatrix, axisLen, points, crossSection[0], 1);
}

public SuperBarElement(SerializationInfo info, StreamingContext context) : base(info, context)


{


}


public BaseList<MeshSuperElement> MeshRefList 
	{
set { meshRefList = value; }
get { return meshRefList; }
	}
public BaseList<MacroBaseEle> MeshMacroEleList

	{
set { meshMacroEleList = value; }
get { return meshMacroEleList; }
	}

public BaseList<Solid> MeshFiniteMacroSolids

	{
set { meshFiniteMacroSolids = value; }
get { return meshFiniteMacroSolids; }
	}

public BaseList<VisibleSurface> VisibleSurfaces

	{
set { visibleSurfaces = value; }
get { return visibleSurfaces; }
	}


[AssignablePropertyAttribute(typeof(ResourceHelper), "strDlgSuperBarElement3D")]
public SuperElement3DProperties SuperProps 
	{
get
		{
// Returns the first SuperElement3DProperties in the base property collection, or null.
IBasePropertiesEnumerator it = base.Properties.GetEnumerator();while (it.MoveNext()){



BaseProperties props = it.Current;
if (props is SuperElement3DProperties)


return props as SuperElement3DProperties;
}return null;
}
	}


public override double CrossSectionHeight 
{
get 
{
return base.BarProperties.Height;
}
}

public override double CrossSectionWidth 
{
get 
{
return base.BarProperties.Width;
}
}


public override Transform3D TextureTransform 
{
get
{
return base.BarProperties.TextureTransform;
}
}

public PsiDetail3DElement ParentDetail 
{
get
{
// Null when the parent is not a PsiDetail3DElement.
return parent as PsiDetail3DElement;
}
}

public override void GetObjectData(SerializationInfo info, StreamingContext context) 
{
base.GetObjectData(info, context);
}


public override object Clone() 
{

// The copy gets a fresh GUID; CloneUndo below assigns none.
SuperBarElement newClone = new SuperBarElement(this)
{
objectGuid = Guid.NewGuid(),
};

return newClone;
}


public override object CloneUndo() 
{

return new SuperBarElement(this);
}


public override void Insert2DRep(ViewMan2D viewMan)
{
// Nothing is drawn when the helper rejects the element for this view.
if (!VisualizationMatHelper.IsInsert2D3D(this, viewMan))
return;
	

if (viewMan is ViewManSection)


{

ViewManSection viewManSection = viewMan as ViewManSection;
// Only perspective and section views raise DrawingPriority to 6 and may hide the 2D output through
// the helper's second check.
if (viewManSection.ViewManKey == PsiTherm3D.VIEMAN_PERSPECTIVE_GUID ||
viewManSection.ViewManKey == PsiTherm3D.VIEMAN_SECTIONVIEW_GUID)














{
this.DrawingPriority = 6;

bool hide2D;
VisualizationMatHelper.IsInsert2D3D(this, viewMan, out hide2D);







if (hide2D)
return;
}
}
base.Insert2DRep(viewMan);
}


public override string GetTypeName(TypeNameCase nameCase) 
{
switch (nameCase)


{
case TypeNameCase.NAMECASE_EXPLORER:
return ResourceHelper.GetString("strSuperBarElement3D");
	

case TypeNameCase.NAMECASE_INI:


// The INI case and every unlisted case use the same resource string; only the explorer name
// differs.
return ResourceHelper.GetString("strSuperBarElement");	


}

return ResourceHelper.GetString("strSuperBarElement");
}


public override bool IsMutableBy(Modifications modification) 







{



// Location, connection, reconstruct and colour changes may modify the bar; a mask with none of
// these flags returns false.
if (FlagSet.AnyFlagsSet(modification, Modifications.Location))


return true;




if (FlagSet.AnyFlagsSet(modification, Modifications.HasConnections | Modifications.PrimarySecondaryReconstruct | Modifications.GroupReconstruct))


return true;




if (FlagSet.AnyFlagsSet(modification, Modifications.Color))


return true;




return false;
}


public override ObjectToolTipInfo GetToolTipInfoCustomize(System.Drawing.Point point, ViewMapGeo viewMap) 






{
try
{
PsiDetail3DElement parDetail = ParentDetail;

// The parent detail's tooltip comes first. The bar's own tooltip is used when there is no detail,
// when the detail returns null, or after an exception.
ObjectToolTipInfo tooltipInfo = (parDetail == null) ? 
null : parDetail.GetSuperElementToolTipInfo(point, viewMap);



if (tooltipInfo != null)
return tooltipInfo;



return base.GetToolTipInfoCustomize(point, viewMap);
}
catch (System.Exception ex)
{
Logging.Log(this, ex.StackTrace, LoggingType.Debug);
return base.GetToolTipInfoCustomize(point, viewMap);
}
}




void insertEdgesOfSolid(ISceneNode groupNode, Solid solid) 









{
// Each contour of each face becomes closed red segments: point i joins point i+1 and the last
// point joins point 0, so a four-point contour gives four lines.
IPoly3ExEnumerator it = solid.FacesPolys().GetEnumerator();while (it.MoveNext()){


Poly3Ex poly = it.Current;
if (poly.Contours.Count >= 1)


{


IPoly3Enumerator contouerEnum = poly.Contours.GetEnumerator();while (contouerEnum.MoveNext()){


Poly3 p = contouerEnum.Current;
Vector3 sPoint = null;
for (int i = 0; i < p.Points.Count; i++)

{
if (i < p.Points.Count - 1)
sPoint = p.Points[i + 1];
else
sPoint = p.Points[0];

ColoredLine3 line = new ColoredLine3();
line.Color = new Color4(Color.Red);

// The end points are copied by value into the line's own vectors.
line.Line.p1.CopyValuesFrom(p.Points[i]);
line.Line.p2.CopyValuesFrom(sPoint);

line.ParentNode = groupNode;

int index = groupNode.Lines3D.Add(line);
}
}
}
}
}




public override void OnReconstructReferences() 














{
base.OnReconstructReferences();

// for undo redo

if (meshMacroEleList != null)


{
// Points each macro element's parent back at this bar after undo or redo.
foreach (MacroBaseEle macroEle in meshMacroEleList )
macroEle.parent = this;
}
}	


public override void Select(ViewMan viewMan) 










{
base.Select(viewMan);

// For a selected bar shown transparently, the group node and its direct children are marked
// unselected after the base selection.
if (IsSelected && TransparentVisualization &&
visualizationObject != null)


{
visualizationObject.Selected = false;

for (int i = 0; i < visualizationObject.ChildCount; i++)

{
ISceneNode node = visualizationObject.GetChild(i);
if (node != null)


{
node.Selected = false;
}
}
}
}


public override void Deselect(ViewMan viewMan) 










{
// instead of insertEdgesOfSolid() i remove the edges


if (visualizationObject != null)


{
// Removes the edge lines from every direct child before the base deselection.
for (int i=0; i<visualizationObject.ChildCount; i++)


{
ISceneNode node = visualizationObject.GetChild(i);
if (node != null)


node.Lines3D.Clear();
}
}
base.Deselect(viewMan);
}


public override ISceneNode GetVisualizationObject() 







{
ISceneNode ret;
try 







{

// A selected bar gets edges on the base node and returns it without transparent solids. If that
// throws, control falls through to the normal path below.
if (this.IsSelected) 
			{
try			 
				{
var obj = base.GetVisualizationObject();
VisualizationMatHelper.InsertEdges(this, visualizationObject);
	


				return visualizationObject;
}
catch 
				{

}
}


ISceneNode visuObj = base.GetVisualizationObject();
// StructureVisu2 works on the field visualizationObject; the value returned by the base call is
// not used.
VisualizationMatHelper.StructureVisu2(this, this.SuperProps, visualizationObject);


if (transparentSolidList == null)
{
return visualizationObject;
}

// Each transparent solid is added as a transparent child carrying its red edge lines.
foreach (Solid elementSolid in transparentSolidList) 
			{
ISceneNode solidNode = elementSolid.VisualizationObject(base.VisualizationMaterials);
solidNode.Transparent = true;




insertEdgesOfSolid(solidNode, elementSolid);
int index = visualizationObject.AddChild(solidNode);
}




ret = visualizationObject;
}
	

catch (Exception)


{
// Any exception returns the cached node as it stands, which may be only partly built.
ret = visualizationObject;
}
	

return ret;
}
	

public override void Insert3DRep(ViewMan3D viewMan) 








{
// The 3D output is skipped when the helper rejects this element for its super properties.
if (!VisualizationMatHelper.IsInsert3D(this, SuperProps))

return;

base.Insert3DRep(viewMan);
}	


public override bool PrepareForCopying(bool notifyDereferencedObjects, 
BaseObjectCollList origs, 
BaseObjectCollList copies) 







{
return base.PrepareForCopying (notifyDereferencedObjects, origs, copies);
}	

public override bool PrepareForPasting(Document document, BFoil foil, 
BaseObjectCollList copyObjects, 
BaseObjectCollList pasteObjects) 







{
return base.PrepareForPasting(document, foil, copyObjects, pasteObjects);
}	

public override void OnInitClonedElement(BaseObject srcObj) 







{
// Drops references into other documents first, then adds the clone to the source's parent element,
// if any; the index is unused.
RemoveDiffElementReferences(srcObj.Document);


if (srcObj is AECElement)


{
AECElement aecEle = srcObj as AECElement;
if (aecEle.Parent != null)


{
int index = aecEle.Parent.AddChildElement(this, false);
}
}
}




public override DragPointList GetDragPoints(DragPoint.eType type) 









{
Matrix34 refMatrix;
Vector3 dim;
// Returns null, offering no drag points, when the box parameters cannot be obtained.
if (!GetBoxParameter(out refMatrix, out dim))


return null;

DragPointList dragPoints = new DragPointList();
switch (type)

{
// X-dimension and height requests both return two open-polyline points at local x 0 and dim.x,
// each typed BLOCK_DIM_X; other types give an empty list.
case DragPoint.eType.BLOCK_DIM_X:
case DragPoint.eType.BLOCK_HEIGHT:
Vector3 point1 = refMatrix.MultPoint(0, 0, 0);
Vector3 point2 = refMatrix.MultPoint(dim.x, 0, 0);


dragPoints.IsClosedPoly = false;
dragPoints.ReferenceplaneMatrix = refMatrix;
// The inverse matrix is stored with the reference plane so drag positions can be mapped back to
// its local frame.
dragPoints.ReferenceplaneMatrixInvers = Matrix34.Invert(refMatrix);
dragPoints.Add(new DragPoint() { Type = DragPoint.eType.BLOCK_DIM_X, LinkPoint1 = point1, LinkPoint2 = null, IsModified = false });
dragPoints.Add(new DragPoint() { Type = DragPoint.eType.BLOCK_DIM_X, LinkPoint1 = point2, LinkPoint2 = null, IsModified = false });
break;	


}


return dragPoints;
}}

}
