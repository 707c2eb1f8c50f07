/*
 * Draws the live preview of a railing while its polygon tool collects points. The constructor
 * reads the shared railing properties, creating their face if none exists, and keeps a 2D outline
 * of that face. Draw rebuilds the tool's 2D polygon from the picked points and adds the current
 * pointer position. It then draws two outlines offset by the tool's distance and the railing
 * depth, two lines joining their ends, and a rubber-band segment from the last picked point to the
 * pointer. Draw returns early when the tool is not a RailingToolPolygon or has no points, and
 * draws nothing while the sketch has fewer than two points.
 */
#region Usings
using System;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.PlugIns.ConstructionalParts.Resources;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
#endregion

namespace Torvolio.PlugIns.ConstructionalParts.Railings
{


    public class RailingCursor : CursorPolygon
    {

	#region Attributes
	private List<Line3> paths = new List<Line3>();
	private Poly3ExList interimPath;
	private Poly2 pathInPlane;
	private Font hintFont = new Font( "Arial", 10f );
	private Vector3 bottomPointOriginal;
	private Vector3 topPointOriginal;
	#endregion

	#region Properties
	public List<Line3> Paths { get { return paths; } }

	internal Poly3 DrawPoly
	{
	    get; private set;
	}

	internal ISceneNode SceneNode
	{
	    get { return visuObject; }
	}

	#endregion

	#region Construction
	public RailingCursor( Tool tool, BasePropertiesCollList propsList )
	    : base( tool, true )
	    {
	    BaseRailingProperties roofProps = (propsList.GetTypedObject(typeof(BaseRailingProperties))as BaseRailingProperties);
	    if (roofProps.Face == null)
		{
		// The face is created on demand so that GetPoly2 below has an outline to read.
		roofProps.CreateFace(true);
		}
	    pathInPlane = roofProps?.Face.GetPoly2(true);
	    }

	#endregion

	#region Operations
	public void Update( ViewMap3D viewMap3D )
	    {
	    }

	public override void Draw( Graphics graphics, IViewMapGeo viewMap, Vector3 point )
	    {
	    RailingToolPolygon tool = this.Tool as RailingToolPolygon;

	    if (tool == null)
		{
		return;
		}

	    if (tool.Count <= 0)
		{
		return;
		}

	    //Clean last drawed lines.
	    Lines3D.Clear();
	    // Rebuilding Poly2 from the 3D points, projected along Z, on every draw stops offsets from
	    // earlier frames from adding up.
	    tool.Poly2 = new Poly2(tool.Poly, AxisType.Z);
	    //In plane position plus distance
	    
	    Poly2 sketchPoly = tool.Poly2;
		// The pointer is appended only when it differs from the last picked point, so the preview
		// never ends in a zero-length edge.
		if (!tool.Poly.LastPoint.NearEqual(Tool.CurrentPoint))
		    {
		    sketchPoly.AddPoint(new Vector2(Tool.CurrentPoint));
		    }

		// With fewer than two points there is no edge to offset.
		if (sketchPoly.PointCount < 2)
		    {
		    return;
		    }
		//handle distance interactive
		sketchPoly.MoveEdgesParallel(-tool.RailingProps.Depth / 2 + tool.Distance + (tool.Distance < 0 ? 0 : 0));
		Lines3DAddPoly(new Poly3(sketchPoly));


		Poly2 secondPoly = new Poly2(tool.Poly2);
		// The second outline is built from the tool's polygon and shifted by the full railing
		// depth.
		secondPoly.MoveEdgesParallel(tool.RailingProps.Depth);
		Lines3DAddPoly(new Poly3(secondPoly));
		//Now add three connected lines.
	       
		Lines3DAddLine(new Line3(new Vector3(sketchPoly.FirstPoint), new Vector3(secondPoly.FirstPoint)));//first connect line:left
		Lines3DAddLine(new Line3(new Vector3(sketchPoly.LastPoint),  new Vector3(secondPoly.LastPoint)));//second connect line:right
		Lines3DAddLine(new Line3(new Vector3(tool.Poly.LastPoint), new Vector3(point)));//third candidatge
	    
		DrawLines3D( graphics, viewMap, tool.ToggleOffset );
	    }

	public override void Draw3D( IViewMapGeo viewMap, Vector3 point )
	    {
	    ViewMap3D viewMap3D = viewMap as ViewMap3D;
	    }
	#endregion

	/// <summary>
	/// Intersects the two lines and, when they meet, moves the start point of the first line onto
	/// the intersection; otherwise the line is left unchanged.
	/// </summary>
	private void IntersectStart(Line2 first, Line2 second)
	    {
	
		IntersectionResult ir = first.Intersection(second);
		if (ir.Intersection2 != null)
		    {
			 first.p1.CopyValuesFrom( ir.Intersection2);
		    }

	    }
	}


}
