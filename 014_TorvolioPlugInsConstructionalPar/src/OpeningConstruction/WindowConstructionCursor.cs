/*
 * Cursor used while placing a window construction with a WallElementTool. In 3D views it moves the
 * cursor's scene node to the pointer, rotated to the construction's wall normal, but only once an
 * insertion wall is known. In 2D views it places the construction's hull at the pointer and draws
 * red dimension lines with arrows and text. Both draw methods return early when the tool, the
 * cursoring object or the view map is not of the expected type.
 */
using System.Drawing;

using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.ConstructionalParts.OpeningConstruction
{
	public class WindowConstructionCursor: CursorStandard   {

		public WindowConstructionCursor(Tool Tool) 
			: base(Tool, CursorType.Object)   {
		}
		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)   {
			if(visuObject == null)
				return;

			ISceneNode childHighlightedNode = null;
			// With more than one child, the last child is treated as the highlight node, and its
			// transform is reset along with the main node's.
			if(visuObject.ChildCount > 1)
				childHighlightedNode = visuObject.GetChild(visuObject.ChildCount-1);


			WallElementTool tool = this.tool as WallElementTool;
			ViewMap3D viewMap3D = viewMap as ViewMap3D;
			BaseWindowConstruction winConstr = null;
			if(tool != null && tool.CursoringObject != null)
				winConstr = tool.CursoringObject as BaseWindowConstruction;
			// Transforms are reset before rotating and moving, so the per-frame operations do not
			// accumulate across redraws.
			if(viewMap3D != null && tool != null && tool.InsertionWall != null)   {
				// rotate it according to its rotation in a wall
				this.visuObject.TransformControl.Reset();
				if(childHighlightedNode != null)
					childHighlightedNode.TransformControl.Reset();					
				if(winConstr != null)
					visuObject.TransformControl.RotateZ(winConstr.RefNormalRotationZ);
				// translate
				this.visuObject.TransformControl.MoveTo(point + this.tool.ToggleOffset);
				viewMap3D.AddVisuObject(visuObject);
			}			
		}
		public override void Draw(Graphics graphics, IViewMapGeo viewMap, Vector3 point)    {
			base.Draw (graphics, viewMap, point);

			// try to get the wall element tool
			WallElementTool wallTool = this.tool as WallElementTool;
			if(wallTool == null)
				return; // exit...

			// try to get the cursoring window construction
			BaseWindowConstruction winConstruction = wallTool.CursoringObject as BaseWindowConstruction;
			if(winConstruction == null || winConstruction.Parent == null)
				return; // exit...

			// try to get 2d viewmap
			ViewMap2D viewMap2D = viewMap as ViewMap2D;
			if(viewMap2D == null)
				return; // exit...


			// The hull is turned back by the wall-normal rotation around the origin and then moved
			// to the pointer before its measurements are generated.
			BaseWindowConstruction tempConstr = winConstruction;
			winConstruction.Transformation.ExtractTranslate();
			Poly2 hull = (Poly2)winConstruction.Hull;
			hull.Rotate(Vector2.zeroVector,-winConstruction.RefNormalRotationZ);
			hull.Translate(new Vector2(point));
			foreach(Line2 _wLine in tempConstr.GetMeasuring(viewMap2D.ViewMan2D, new Poly3(hull), true))   {
				// remove zero length lines
				if(_wLine.Length < 0.00001)
					continue;
				
				// A line without an int tag is offset by 15 pixels; a tag of n raises the factor
				// to n+2. For example, tag 0 gives a 30-pixel offset, which keeps tagged dimension
				// rows from overlapping.
				int deltaY = 1;
				if(_wLine.Tag is int)
					deltaY += (int)_wLine.Tag + 1;
				
				Line2 wLine = new Line2(_wLine.CreateParallel(viewMap2D.GetDistancePerPixel()*15.0*deltaY));
				Brush brush = new SolidBrush(Color.Red);
				graphics.DrawLine(Pens.Red, 
					viewMap2D.ViewMan2D.ViewMap.WCtoDC(new Vector3(wLine.p1)),
					viewMap2D.ViewMan2D.ViewMap.WCtoDC(new Vector3(wLine.p2)));
				// A new red brush is created for each line's 12-unit arrows and disposed right
				// after drawing.
				base.DrawArrows2D(viewMap2D, graphics, new Line3(wLine), brush, 12, true, false);
				brush.Dispose();

				Torvolio.CyCore.Cursors.Cursor.DrawMeasureText(viewMap2D, graphics, 
					new Line3(wLine), null, Brushes.Red, false, true);
			}

		}
	}
}
