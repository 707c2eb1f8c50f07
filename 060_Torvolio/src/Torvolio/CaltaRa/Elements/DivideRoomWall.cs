/*
 * Models a room-dividing wall that has no thickness in plan. Its top-view outline collapses onto
 * the center line, and only wall sides 0 and 2 keep segments; their first segments are linked to
 * each other in a two-element ring. The top view draws the center line and those side segments.
 * The 3D solid is extruded from the side segments, each pushed half the property thickness to its
 * own side. Volume and area report zero or null, the element is drawn transparent and is hidden in
 * groups. BuildWallSides does nothing until BuildTopViewEdges has created the outline.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyPlugIn;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.CaltaRa.Elements.Wall;

namespace Torvolio.CaltaRa.Elements
{
	[Serializable]
	public class DivideRoomWall
		: BaseWall
	{
		#region Construction

		public
		DivideRoomWall( Document doc, IAECModelNode parentNode, Vector3 p1, Vector3 p2, double ll, double ul, IList propsList )
			: base( doc, parentNode, p1, p2, ll, ul, propsList )
		{

		}

		public
		DivideRoomWall( DivideRoomWall source )
			: base( source )
		{

		}

		protected
		DivideRoomWall( SerializationInfo b, StreamingContext c )
			: base( b, c )
		{
		}

		#endregion

		#region Wall Geometry

		protected override void BuildTopViewEdges()
		{
			// The outline p1, p2, p2, p1 encloses zero area: both long edges lie on the center
			// line and the two closing edges have zero length.
			if( topViewEdges == null ) topViewEdges = new Poly2();
			topViewEdges.Points.Clear();
			topViewEdges.Points.Add( new Vector2( centerLine.p1.x, centerLine.p1.y ) );
			topViewEdges.Points.Add( new Vector2( centerLine.p2.x, centerLine.p2.y ) );
			topViewEdges.Points.Add( new Vector2( centerLine.p2.x, centerLine.p2.y ) );
			topViewEdges.Points.Add( new Vector2( centerLine.p1.x, centerLine.p1.y ) );

			// The inner polygon is a closed copy of the same degenerate outline.
			if( innerPoly == null ) innerPoly = new Poly2();
			innerPoly.CopyValuesFrom( topViewEdges );
			innerPoly.Closed = true;
		}

		protected override void BuildWallSides()
		{
			// Without an outline from BuildTopViewEdges there is nothing to derive sides from.
			if( topViewEdges == null ) return;

			if( wallSides == null ) wallSides = new WallSideArray();

			wallSides.Update( this );
			// Sides 1 and 3 are emptied so that only sides 0 and 2 carry segments, which are the
			// only sides the drawing and solid code read.
			wallSides[1].Segments.Clear();
			wallSides[3].Segments.Clear();

			// Links the first segment of side 0 and side 2 to each other in both directions; both
			// sides must hold at least one segment after Update, or the indexing throws.
			wallSides[ 0 ].Segments[ 0 ].Next = wallSides[ 2 ].Segments[ 0 ];
			wallSides[ 2 ].Segments[ 0 ].Previous = wallSides[ 0 ].Segments[ 0 ];
			wallSides[ 2 ].Segments[ 0 ].Next = wallSides[ 0 ].Segments[ 0 ];
			wallSides[ 0 ].Segments[ 0 ].Previous = wallSides[ 2 ].Segments[ 0 ];
		}

		#endregion

		#region Graphical 2D Insertion

		public override void
		Insert2DRep( ViewMan2D viewMan )
		{
			// A zero-length center line produces no drawing at all.
			if( Util.NearZero( centerLine.p1.GetDistanceTo( centerLine.p2 ) ) ) return;
			BaseWallProperties wProp = Props;
			if( wProp == null ) return;
			// Views other than the top view receive nothing from this wall.
			if( viewMan is ViewManTopView )
			{
				// The center line gets empty line properties and is selectable but not measurable.
				viewMan.InsertLineSegment( this, centerLine.p1, centerLine.p2,
					LineProperties.Empty, V2DObjectBehaviorFlags.Selectable );

				// Zero-length segments are skipped; sides 0 and 2 both use face line properties
				// index 0.
				foreach( WallSegment ws in wallSides[0].Segments )
					if( !ws.p1.NearEqual( ws.p2 ) )
						viewMan.InsertLineSegment( this, ws.p1, ws.p2,
						wProp.WallFaceLineProps[0], V2DObjectBehaviorFlags.Measureable | V2DObjectBehaviorFlags.Selectable );

				foreach( WallSegment ws in wallSides[2].Segments )
					if( !ws.p1.NearEqual( ws.p2 ) )
						viewMan.InsertLineSegment( this, ws.p1, ws.p2,
						wProp.WallFaceLineProps[0], V2DObjectBehaviorFlags.Measureable | V2DObjectBehaviorFlags.Selectable );
			}
		}

		#endregion

		#region Graphical 3D Insertion

		public override Poly2 GetPoly2D( ViewMan2D viewMan )
		{
			// A null view manager is treated like the top view: the result is an open two-point
			// polyline along the center line.
			if( viewMan == null || viewMan is ViewManTopView )
			{
				Poly2 result = new Poly2( 2, false );
				result.Points.Add( new Vector2( centerLine.p1 ) );
				result.Points.Add( new Vector2( centerLine.p2 ) );
				return result;
			}
			return base.GetPoly2D(viewMan);
		}

		public override ISceneNode
		GetVisualizationObject()
		{
			// The base class builds the node first; the transparency flag is then set on every
			// call.
			ISceneNode node = base.GetVisualizationObject();
			TransparentVisualization = true;
			return node;
		}

		#endregion

		#region Solid Handling

		/// <summary>
		/// Builds one solid from vertical quads. Side 0 is offset toward dir3 (the right
		/// perpendicular of the direction) and side 2 toward dir1. With thickness 0.2, each face
		/// lies 0.1 from the center line. Each segment yields a quad from zwert to zwert + Height,
		/// and end quads join side 0 to side 2 and back. poly2 collects each quad's start point as
		/// the footprint for the top and bottom caps. materialIDs stays parallel to poly3s, one
		/// entry per face.
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			if( Util.NearZero( centerLine.p1.GetDistanceTo( centerLine.p2 ) ) ) return;
			BaseWallProperties wProp = Props;
			if( wProp == null ) return;

			// Old visuals and solids are discarded so a rebuild never mixes with stale geometry.
			if( visualizationObject != null ) DisposeVisualizationObject( false );
			ClearSolidGeometry();

			try
			{
				Poly3List poly3s = new Poly3List();
				Poly2 poly2 = new Poly2();
				ArrayList materialIDs = new ArrayList();
				WallSegment lastSeg = null;
				WallSegment currSeg = null;
				Vector2 lastPoint = null;
				Vector2 currPoint = null;

				double zwert = transformation.Matrix.Origin.z;

				Vector2 dir = new Vector2( direction );
				Vector2 dir1 = dir.Perpendiculared();
				Vector2 dir3 = dir.PerpendicularedRight();

				for( int i = 0; i < wallSides[0].Segments.Count; i++ )
				{
					currSeg = wallSides[0].Segments[i];
					// Consecutive segments that do not touch get a bridging quad across the gap.
					if( lastSeg != null && !lastSeg.p2.NearEqual( currSeg.p1 ) )
					{
						lastPoint = lastSeg.p2.AddedToPoint( .5 * wProp.Thickness, dir3 );
						currPoint = currSeg.p1.AddedToPoint( .5 * wProp.Thickness, dir3 );

						Poly3 poly3 = new Poly3( 4, true );
						poly3.Points.Add( new Vector3( lastPoint, zwert ) );
						poly3.Points.Add( new Vector3( currPoint, zwert ) );
						poly3.Points.Add( new Vector3( currPoint, zwert + wProp.Height ) );
						poly3.Points.Add( new Vector3( lastPoint, zwert + wProp.Height ) );

						poly3s.Add( poly3 );
						// Gap faces get material -1 instead of the lateral material.
						materialIDs.Add( -1 );
						poly2.Points.Add( lastPoint );
					}

					lastPoint = currSeg.p1.AddedToPoint( .5 * wProp.Thickness, dir3 );
					currPoint = currSeg.p2.AddedToPoint( .5 * wProp.Thickness, dir3 );

					Poly3 poly3Temp = new Poly3( 4, true );
					poly3Temp.Points.Add( new Vector3( lastPoint, zwert ) );
					poly3Temp.Points.Add( new Vector3( currPoint, zwert ) );
					poly3Temp.Points.Add( new Vector3( currPoint, zwert + wProp.Height ) );
					poly3Temp.Points.Add( new Vector3( lastPoint, zwert + wProp.Height ) );

					poly3s.Add( poly3Temp );
					materialIDs.Add( Props.Materials[lateralMatID].VisuMaterialIndex );
					// Only the start point enters the footprint; each end point arrives as the
					// next quad's start.
					poly2.Points.Add( lastPoint );

					lastSeg = currSeg;
				}
				//End Part of Wall
				lastPoint = currPoint;
				// After the loop, currPoint is the offset end of side 0's last segment, so this
				// quad crosses to the offset start of side 2.
				currPoint = wallSides[2].Segments[0].p1.AddedToPoint( .5 * wProp.Thickness, dir1 );

				Poly3 poly3End = new Poly3( 4, true );
				poly3End.Points.Add( new Vector3( lastPoint, zwert ) );
				poly3End.Points.Add( new Vector3( currPoint, zwert ) );
				poly3End.Points.Add( new Vector3( currPoint, zwert + wProp.Height ) );
				poly3End.Points.Add( new Vector3( lastPoint, zwert + wProp.Height ) );

				poly3s.Add( poly3End );
				materialIDs.Add( Props.Materials[lateralMatID].VisuMaterialIndex );
				poly2.Points.Add( lastPoint );

				// Resetting lastSeg keeps side 2's first gap test from comparing against side 0's
				// last segment.
				lastPoint = null;
				currPoint = null;
				lastSeg = null;

				for( int i = 0; i < wallSides[2].Segments.Count; i++ )
				{
					currSeg = wallSides[2].Segments[i];
					if( lastSeg != null && !lastSeg.p2.NearEqual( currSeg.p1 ) )
					{
						lastPoint = lastSeg.p2.AddedToPoint( .5 * wProp.Thickness, dir1 );
						currPoint = currSeg.p1.AddedToPoint( .5 * wProp.Thickness, dir1 );

						Poly3 poly3 = new Poly3( 4, true );
						poly3.Points.Add( new Vector3( lastPoint, zwert ) );
						poly3.Points.Add( new Vector3( currPoint, zwert ) );
						poly3.Points.Add( new Vector3( currPoint, zwert + wProp.Height ) );
						poly3.Points.Add( new Vector3( lastPoint, zwert + wProp.Height ) );

						poly3s.Add( poly3 );
						materialIDs.Add( -1 );
						poly2.Points.Add( lastPoint );
					}

					lastPoint = currSeg.p1.AddedToPoint( .5 * wProp.Thickness, dir1 );
					currPoint = currSeg.p2.AddedToPoint( .5 * wProp.Thickness, dir1 );

					Poly3 poly3Temp = new Poly3( 4, true );
					poly3Temp.Points.Add( new Vector3( lastPoint, zwert ) );
					poly3Temp.Points.Add( new Vector3( currPoint, zwert ) );
					poly3Temp.Points.Add( new Vector3( currPoint, zwert + wProp.Height ) );
					poly3Temp.Points.Add( new Vector3( lastPoint, zwert + wProp.Height ) );

					poly3s.Add( poly3Temp );
					materialIDs.Add( Props.Materials[lateralMatID].VisuMaterialIndex );
					poly2.Points.Add( lastPoint );

					lastSeg = currSeg;
				}
				//End Part of Wall
				lastPoint = currPoint;
				// Closes the loop back to side 0's first point, so the footprint in poly2 is a
				// complete ring.
				currPoint = wallSides[0].Segments[0].p1.AddedToPoint( .5 * wProp.Thickness, dir3 );

				Poly3 poly3END = new Poly3( 4, true );
				poly3END.Points.Add( new Vector3( lastPoint, zwert ) );
				poly3END.Points.Add( new Vector3( currPoint, zwert ) );
				poly3END.Points.Add( new Vector3( currPoint, zwert + wProp.Height ) );
				poly3END.Points.Add( new Vector3( lastPoint, zwert + wProp.Height ) );

				poly3s.Add( poly3END );
				materialIDs.Add( Props.Materials[lateralMatID].VisuMaterialIndex );
				poly2.Points.Add( lastPoint );

                poly2.Closed = true;
                poly3s.Add( new Poly3( poly2, zwert + wProp.Height ) );
				materialIDs.Add( Props.Materials[lateralMatID].VisuMaterialIndex );
				// The winding rule is set between the two cap constructions, so it is in place
				// only when the bottom cap is built.
				poly2.Winding = Util.WindingRule.NonZero;
				poly3s.Add( new Poly3( poly2, zwert ) );
				materialIDs.Add( Props.Materials[lateralMatID].VisuMaterialIndex );

				int[] matIDs = new int[materialIDs.Count];
				materialIDs.CopyTo( matIDs );

				Solid solid = new Solid();
				solid.Construct( poly3s, matIDs );
				Solids.Add( solid );
			}
			catch( Exception ex )
			{
				// Solids.Add is the last step, so any failure leaves the solid list empty after
				// the earlier clear.
				Logging.Log( this, ex );
			}
		}

		#endregion

		#region Clone, Serializable

		public override object
		Clone()
		{
			DivideRoomWall newobj = new DivideRoomWall( this );
			// A clone gets a new GUID and its own visualization materials.
			newobj.objectGuid = Guid.NewGuid();
			newobj.Props.Materials.CloneOrInstantiateVisuMaterials();
			newobj.Props.Materials.UpdateVisuMaterials( newobj.visualizationMaterials );
			return (object)newobj;
		}

		/// <summary>
		/// Unlike Clone, no new GUID is assigned and the materials are not re-instantiated.
		/// </summary>
		public override object CloneUndo()
		{
			// No need to clone GUID here, so don't do!
			return new DivideRoomWall( this );
		}

		#endregion

		#region Behavior

		public override bool AddToggleOffsets(
			Vector3List toggleOffsets, Modifications modification )
		{
			// Adds a single offset, the vector from p2 to p1, whatever the modification is.
			toggleOffsets.Add( this.centerLine.p1 - this.centerLine.p2 );
			return true;
		}

		#endregion

		#region Miscellaneous

		/// <summary>
		/// Volume and area are zero, and the result objects are null, so callers must handle null.
		/// </summary>
		public override double GetVolume( params object[] options ) => 0;

		public override VolumeResult GetVolumeResult( params object[] options ) => null;

		public override double GetArea( params object[] options ) => 0;

		public override AreaResult GetAreaResult( params object[] options ) => null;

		public override string
		GetTypeName( TypeNameCase nameCase )
		{
			switch( nameCase )
			{
				case TypeNameCase.Singular:
					return ResourceHelper.GetString( "strDivideRoomWallSingular" );
				case TypeNameCase.Plural:
					return ResourceHelper.GetString( "strDivideRoomWallPlural" );
				case TypeNameCase.Genitive:
					return ResourceHelper.GetString( "strDivideRoomWallGenitive" );
				default:
					// Any other name case falls back to the base class text.
					return base.GetTypeName( nameCase );
			}
		}

		public override IList
		PreparePageDialog( CyDialogPageArgs args )
		{
			if( args == null ) return null;
			args.PageDialog.Text = ResourceHelper.GetString( "strDivideRoomWallSingular" );

			IList pageGroupNames = AddDialogPages( args );

			// Data changes refresh defaults and preview, default changes refresh data, and preview
			// changes trigger nothing.
			args.PageDialog.DataEventHandling = PageEventHandlingType.DefaultsAndPreview;
			args.PageDialog.DefaultsEventHandling = PageEventHandlingType.Data;
			args.PageDialog.PreviewEventHandling = PageEventHandlingType.None;

			return pageGroupNames;
		}

		public override Solid HullSolid
		{
			get
			{
				// Builds the solids lazily. A null result means construction produced nothing, for
				// example for a zero-length center line or a logged exception.
				if( solids == null || solids.Count == 0 ) ConstructSolidGeometry();
				if( solids == null || solids.Count == 0 ) return null;

				return solids[0];
			}
		}

		public override bool HideInGroup
		{
			get { return true; }
		}
		#endregion       
	}
}
