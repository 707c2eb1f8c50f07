/*
 * Interactive tool that collects a railing path as a polygon of picked points, or takes a finished
 * polygon or reference plane as input, and builds a BaseRailing from it. The constructor finds or
 * creates the shared railing properties, resets their level distance, attaches the preview cursor
 * and sets the offset distance to half the railing depth. TransferPoint records an input mode for
 * each point and opens the distance panel at the first point. For Left and Right modes it shifts
 * the newest segment sideways by half the thickness. When input completes, CreateRailing offsets
 * the path, fills the properties, shows the dialog and inserts the railing.
 */
#region Usings
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PlugIns.ConstructionalParts.Resources;
using static Torvolio.CyMath.Util;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

#endregion

namespace Torvolio.PlugIns.ConstructionalParts.Railings
{
    public class RailingToolPolygon : ToolPolygon
    {
	    #region Members
	    private readonly BasePropertiesCollList properties;
	    private Plane referencePlane;
	    private Poly3 resultingPoly;
	    /// <summary>
	    /// One entry per picked point, at the same index as in Poly.Points; mode is applied to the
	    /// next point.
	    /// </summary>
	    private List<InputMode> inputModes;
	    private InputMode mode;
	    /// <summary>
	    /// Sideways offset of the path, read by the cursor and edited by the options panel.
	    /// </summary>
	    private double distance;
	    private Poly2 poly2;
	    /// <summary>
	    /// Set only when a Plane arrives in OnDataReceived; CreateRailing sets the level distance
	    /// only when it is true.
	    /// </summary>
	    private bool planeIsSet;
	    #endregion
	    #region Construction

	    public RailingToolPolygon( Document doc, BFoil foil, bool closedPoly )
		: base( doc, foil, Strings.strHandrail, default( Torvolio.CyCore.Cursors.Cursor ), ExclusiveMode.On, closedPoly ? PolyType.Closed : PolyType.Open )
		{
		restrictToWorkingPlane = true;

		properties = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList( typeof( BaseRailing ), 0 );

		// Adds a default entry so that GetTypedObject below finds railing properties.
		if( properties.Count == 0 )
		    {
		    properties.Add( new BaseRailingProperties( typeof( BaseRailing ), true ) );
		    }

		RailingProps = properties.GetTypedObject( typeof( BaseRailingProperties ) ) as BaseRailingProperties;
		

		if( RailingProps != null )
		    {
			RailingProps.DistanceToLevel = 0;
		    cursor = new RailingCursor( this, properties );
		    // With Depth 0.2 the path starts offset by 0.1.
		    distance = RailingProps.Depth/2.0;
		    }
		}

	    #endregion

	    #region Properties


	    public Plane ReferencePlane
	    {
		get
		    {
		    return referencePlane;
		    }
	    }

	    public override BasePropertiesCollList Properties
	    {
		get
		    {
		    return properties;
		    }
	    }

	    public BaseRailingProperties RailingProps
		{
		get; set;
		}

	    public List<InputMode> Modes
		{
		    get { return inputModes; }
		}

	    internal Poly2 Poly2
		{
		    get { return poly2; }
		    set { poly2 = value; }
		}
	    #endregion

	    #region Operations

	    public override Result Finish( bool aborted )
		{
		Result success = base.Finish( aborted );

		// Unless aborted, the railing is created and Success is returned whatever the base result
		// was.
		if( aborted == false )
		    {
		    CreateRailing();
		    
		    return Result.Success;
		    }

		return success;
		}

	    protected override Result TransferPoint( Vector3 point )
		{
		Result result = base.TransferPoint( point );

		if (inputModes == null)
		    {
		    inputModes = new List<InputMode>();
		    }

		// Adds only when the point count outgrows the list, so a point already recorded by
		// ToggleInputMode is not added again.
		if (Poly.Points.Count > inputModes.Count)
		    {
		    inputModes.Add(mode);
		    }

		if( Poly.Points.Count == 1 )
		    {
		    optionsControl = new RailingDistanceOptionsControl( this );
		    }


		if (Poly.Points.Count>1)
		    {
		    Vector3 point1 = Poly.Points[Poly.Points.Count - 2]; //previous
		    Vector3 point2 = Poly.Points[Poly.Points.Count - 1]; //current

		    Vector2 p1 = new Vector2( point1 );
		    Vector2 p2 = new Vector2( point2 );

		    Line3 line3 = new Line3(point1, point2);

		    Line3 parallel = null;
		
		    // Mode recorded for the newest point, which decides how its segment is shifted.
		    InputMode m = inputModes[Poly.PointCount-1];
		    switch (m)
			{
		    case InputMode.Left:
			// Left shifts both ends along the right-hand perpendicular by half the thickness,
			// Right shifts them along the other perpendicular, and Axis leaves the segment on the
			// picked points.
			Vector2 right = p2.Subtracted( p1 ).Normalized().PerpendicularedRight();
			p1.AddToPoint(Thickness / 2, right);
			p2.AddToPoint(Thickness / 2, right);
			parallel =	line3.CreateParallel3D(-Thickness / 2);
			break;
		    case InputMode.Right:
			Vector2 left = p2.Subtracted( p1 ).Normalized().Perpendiculared();
			p1.AddToPoint(Thickness / 2, left);
			p2.AddToPoint(Thickness / 2, left);
			parallel = line3.CreateParallel3D(Thickness / 2); 
			break;
			}

		    // Only x and y are assigned, so the picked heights are kept.
		    if (parallel != null)
			{
			point1.x = parallel.p1.x;
			point1.y = parallel.p1.y;
			point2.x = parallel.p2.x ;
			point2.y = parallel.p2.y ;

			point1.x = p1.x;
			point1.y = p1.y;
			point2.x = p2.x;
			point2.y = p2.y;
			}
		    }
		// Compares result kinds, so any result of the Success kind ends input once the polygon is
		// valid.
		if( ToolStack.Kind(result) == ToolStack.Kind(Result.Success) && Poly.IsValid)
		    { 
		    CreateRailing();
		    return Result.Success ;
		    }
		// Transfer tells the caller that more points are expected.
		return Result.Transfer;
		}

	    /// <summary>
	    /// Width that sets the sideways shift: the pole size in y for diagonal poles; otherwise
	    /// Width without a handrail, or the handrail size in y with one.
	    /// </summary>
	    public double Thickness
		{
		get
		    {
		    if (RailingProps.PoleOptions == PoleSettings.Diagonal)
			{
			return RailingProps.DefaultSegment.Pole.Size.y;
			}
		    else 
			{
			if (!RailingProps.WithHandrail)
			    {
			    return RailingProps.Width;
			    }
			else
			    {
			    return RailingProps.DefaultSegment.Handrail.Size.y;
			    }
			}
		    }
		}

	    public double Distance
		{
		    get { return distance; }
		    set { distance = value; }
		}

	    public override void OnDataReceived( Result result )
		{
		if( resultingObject is Plane )
		    {
		    planeIsSet = true;
		    referencePlane = resultingObject as Plane;
		    ToolConstraintStack.Clear();
		    // Replacing the constraint stack keeps later points on the received plane.
		    ToolConstraintStack.Push( new ToolConstraintPlane( referencePlane ) );

		    }
		else if( resultingObject is Poly3 )
		    {
		    resultingPoly = resultingObject as Poly3;

		    if ( resultingPoly != null)
			{
			Poly.CopyValuesFrom( resultingPoly );
			// The reference plane comes from the polygon's Tag and is null when the Tag is not a
			// Plane.
			referencePlane = resultingPoly.Tag as Plane;
			CreateRailing();
		        }

		    }

		base.OnDataReceived( result );
		}

	    public override Result TransferObject()
		{
		// Once a polygon has been received, the transfer succeeds without further input.
		if( resultingPoly != null )
		    {
		    return Result.Success;
		    }

		return base.TransferObject();
		}

	    public override void ToggleInputMode()
		{
		// Cycles Axis, Left, Right, then back to Axis.
		mode = (InputMode)( (int)mode + 1 );
		if( mode > InputMode.Right )
		    {
		    mode = InputMode.Axis;
		    }

		// Before the first point the mode is only kept in mode; TransferPoint records it.
		if (inputModes != null && Poly.PointCount > 0)
		    {
		    // Otherwise the mode stored at the newest point's index is replaced, so toggling after
		    // a pick changes that point's mode.
		    if (inputModes.Count < Poly.PointCount -1 )
			{
			inputModes.Add(mode);
			}
		    else
			{
			inputModes[Poly.PointCount - 1] = mode;
			}
		    }

		UpdateAllViews( ViewUpdateReason.ToolTip );
		}

	    public override void UpdateAllViews( ViewUpdateReason reason )
		{


		// Passes the last 3D view map found among the document views to the cursor; this is null
		// when no view is 3D.
		if( reason == ViewUpdateReason.ToolTip )
		    {
		    RailingCursor cI = cursor as RailingCursor;
		    if( cI != null )
			{
			ViewMap3D viewMap3D = null;

			foreach( IView view in Document.Views )
			    {
			    ViewMap3D vm3D = view.ViewMap as ViewMap3D;
			    if( vm3D != null )
				{
				viewMap3D = vm3D;
				}
			    }

			cI.Update( viewMap3D );
			}
		    }

		base.UpdateAllViews( reason );
		}

	    public override Tool.Result OnKeyDown( object sender, KeyEventArgs e, IViewMapGeo viewMap )
		{
		Result result = base.OnKeyDown( sender, e, viewMap );

		if( ToolStack.Kind(result) == ToolStack.Kind(Result.Success) )
		    {
		    CreateRailing();
		    return Result.Success;
		    }
		else if( e.KeyData == Keys.Escape )
		    {
		    // Escape puts the next point back in Axis mode.
		    mode = InputMode.Axis;
		    }

		return result;
		}
	    #endregion

	    #region 
	    /// <summary>
	    /// Writes the distance and rebuilds the path from the offset 2D polygon, keeping the z
	    /// value of each picked point. Each pair of neighbouring points adds one line, so four
	    /// points give three.
	    /// </summary>
	    private void CreateRailing()
		{
		    BaseRailingProperties typedObject = properties.GetTypedObject( typeof( BaseRailingProperties ) ) as BaseRailingProperties;
		    if( typedObject == null )
		{
		    return;
		    }
	    //     Dialog data corresponding style and parameters
		typedObject.Distance = distance;
		typedObject.Path.Clear();
		double delta = typedObject.Distance - distance;
		poly2 = new Poly2(Poly, AxisType.Z);
		//In plane position plus distance
		poly2.MoveEdgesParallel(distance + (distance < 0 ? 0 : 0) );
		//handle distance interactive
		poly2.MoveEdgesParallel(delta);

		for (int i = 0; i < Poly.Points.Count-1; i++)
		    {
		    typedObject.Path.Add(new Line3(new Vector3(poly2.Points[i].x,poly2.Points[i].y, Poly.Points[i].z), 
						   new Vector3(poly2.Points[i+1].x, poly2.Points[i+1].y, Poly.Points[i+1].z)));
		    }      
		if (planeIsSet)
		    {
                    // A plane 3.0 high at the origin over a working plane at 0.5 gives a level
                    // distance of 2.5.
                    typedObject.DistanceToLevel = referencePlane.GetZHeightAt(Vector2.zeroVector) - foil.WorkingPlane.PlanePoint.z;
		    }
		// If the dialog is cancelled, nothing is inserted, but the properties already hold the new
		// path and distance.
		if (typedObject.ShowDialog() != DialogResult.OK)
		    {
		    return;
		    }

		BaseRailing railing = new BaseRailing(document, typedObject);
		railing.RailingProps.InputPoly.CopyValuesFrom( Poly );
		// RebuildAll stays true only while the solid is built and inserted.
		railing.RebuildAll = true;
		railing.ConstructSolidGeometry();
		this.document.Insert(railing, foil, undoText);
		// Clears the preview once the railing is in the document.
		this.cursor.ClearCursor3D();
		railing.RebuildAll = false;
		}
	    #endregion
	    public enum InputMode
		{
		Axis = 0,
		Left = 1,
		Right = 2
		}
    }

}
