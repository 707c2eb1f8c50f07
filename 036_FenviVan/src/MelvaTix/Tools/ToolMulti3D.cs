/*
 * Tracks a cursor in 2D and 3D views and turns it into a target point for placing elements,
 * optionally held to a reference plane taken from a snapped face, the view direction or a roof
 * surface under the cursor. The buffer builders collect roof surfaces, de-duplicated element edges
 * and guide rays from the foil; SetSnapPoint intersects these to pull the cursor onto edge and
 * guide crossings within the snap radius. SetTargetPoint runs that snap first, then projects or
 * intersects the result with the reference plane and picks the current roof surface. The buffers
 * must be built before snapping or roof picking has any effect, and SetReferencePlane must run
 * before GetBeamMatrix can work in plane coordinates.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;

using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CySolid;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Guides;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyRoof;
using Torvolio.CyNcStruct.Lib3D;

namespace FenviVan.MelvaTix.Tools
{
	/// <summary>
	/// Base tool for placing 3D elements. Subclasses override the virtual hooks and read the
	/// results through the properties at the end.
	/// </summary>
	public class ToolMulti3D : ToolPolygon
	{
	#region member data
		/// <summary>
		/// Length of the last axis passed to GetBeamMatrix, measured before any flattening onto the
		/// reference plane.
		/// </summary>
		protected		double				axisLenght;
		protected		ViewMan3D			startViewMan;
		protected		PlanePN				referencePlanePN;
		/// <summary>
		/// referencePlaneMatrix maps plane-local coordinates to world and
		/// referencePlaneMatrixInvers maps world to plane-local. Both are set together with
		/// referencePlanePN in SetReferencePlane.
		/// </summary>
		protected		Matrix34			referencePlaneMatrix;
		protected		Matrix34			referencePlaneMatrixInvers;
		protected		Vector3				targetPoint;
		protected		Vector3				interPoint;
		/// <summary>
		/// When null, every element type is accepted. Otherwise only exact Type entries in this
		/// list are accepted.
		/// </summary>
		private			ArrayList			arTypeList;
		protected		Line3				refEdge;
		/// <summary>
		/// Roof surfaces cloned by CreateRoofSufaceBuffer, already lifted to their roof level. Each
		/// clone's Tag points back to its source element.
		/// </summary>
		private			List<CyRoofSurface>	globalRoofSurfaces;
		private			CyRoofSurface		currRoofSurface;
		/// <summary>
		/// Parent element under the cursor, set as a side effect of IsElementTypOK() and read by
		/// SetTargetPoint.
		/// </summary>
		protected		Torvolio.CaltaRa.Elements.AECElement	currAecElement;
		private			Vector3				p1					= new Vector3();
		private			Vector3				p2					= new Vector3();
		private			Vector3				p3					= new Vector3();
		/// <summary>
		/// Default cross section of 0.1 by 0.2. CreateSteelGirderUnitBox overwrites it with the
		/// real profile extents.
		/// </summary>
		protected		Vector2				crossSectionSize	= new Vector2(0.1, 0.2);
		protected		Line3List			axisList			= new Line3List();
		private			Color				crossColor			= Color.Red;
		private			int					crossWidth			= 3;
		/// <summary>
		/// Edge and guide buffers that SetSnapPoint intersects. Guide rays are appended to
		/// tempGuideList and never cleared by this class.
		/// </summary>
		protected		List<RayXYZ>		tempElementEdgeList	= new List<RayXYZ>();
		protected		List<RayXYZ>		tempGuideList		= new List<RayXYZ>();
	#endregion

		public ToolMulti3D(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, Tool.ExclusiveMode exclusiveMode, ToolPolygon.PolyType polyType)
			: 
				base(doc, foil, undoText, cursor, exclusiveMode, polyType)
		{
			// Points are not forced onto the working plane, so targets can follow snapped 3D
			// geometry.
			restrictToWorkingPlane	= false;

			startViewMan			= StartViewMap.ViewMan as ViewMan3D;

			// The cursor is created last because CursorMulti3D receives this tool.
			CreateCursor();
		}

		/// <summary>
		/// withDormers false skips surfaces that have a dormer shape among their parents.
		/// </summary>
		public virtual void CreateRoofSufaceBuffer(bool withDormers)
		{
			try
			{
				// The list is replaced, not cleared, so a list handed out earlier through
				// GlobalRoofSurfaces keeps its old contents.
				globalRoofSurfaces = new List<CyRoofSurface>();
			
				Type type = typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape);

				foreach( BaseObject baseObject in foil.BaseObjectList )
				{
					MelvaTix.Elements.Roof.BaseRoofSurface baseRoofSurface = baseObject as MelvaTix.Elements.Roof.BaseRoofSurface;
					
					if ( baseRoofSurface != null )
						if ( IsElementTypOK(baseObject) ) 
							if ( withDormers || ( baseRoofSurface.FindParent( type ) == null) ) 
								if ( baseRoofSurface.RoofSurface != null ) 
									if ( baseRoofSurface.ParentCreaseElement != null ) 
									{
										// A surface whose clone fails is skipped without a log
										// entry, and the rest are still buffered.
										try
										{
											// Surfaces are stored relative to their roof, so each
											// clone is shifted up by the roof level Z. Picking
											// along world-space view rays then hits them at the
											// right height.
											Matrix34 matrix = Matrix34.Translation(0, 0, (baseRoofSurface.ParentCreaseElement.ParentRoofShape as Torvolio.CaltaRa.Elements.Roof.AECRoofElement).GetLevelZ());

											CyRoofSurface roofSurface = Torvolio.CaltaRa.Elements.Roof.AECRoofSurface.SurfacePolyCloneFrom(baseRoofSurface.RoofSurface, matrix);
											roofSurface.Tag = baseRoofSurface;

											globalRoofSurfaces.Add(roofSurface);
										}
										catch
										{
										}
									}
				}
			}
			catch( Exception ex )
			{
				Torvolio.PrilaZo.Logging.Log( this, ex.StackTrace, LoggingType.Debug );
			}
		}

		/// <summary>
		/// Collects the boundary edges of every face contour as rays. Each contour is treated as
		/// closed, so the last point connects back to the first.
		/// </summary>
		private List<RayXYZ> TemporäreKantenGenerieren2(Torvolio.CySolid.Solid solid)
		{
			List<RayXYZ> result = new List<RayXYZ>();
			
			Poly3ExList polyList = solid.FacesPolys();

			double f1 = 0;

			foreach ( Torvolio.CyMath.Geo3D.Poly3Ex polyEx in polyList )
				foreach (Poly3 poly in polyEx.Contours)
					for ( int i=0; i<poly.Points.Count; i++)
					{
						int iNext = i + 1;
						if ( iNext >= poly.Points.Count )
							iNext = 0;

						// The flag is set when an already-collected edge matches the new one
						// within 0.0001. Shared edges of neighbouring faces are kept only once.
						RayXYZ newLine = new RayXYZ( true, poly.Points[i], poly.Points[ iNext ] );

						bool createLine = false;
						foreach ( RayXYZ l in result )
							if ( RayXYZ.LineAboutLine(l, newLine, 0.0001, ref f1) )
							{
								createLine = true;
								break;
							}

						if ( createLine == false )
							result.Add(newLine);
					}

			return result;
		}

		/// <summary>
		/// Returns null for a null element or on any exception. Duplicates are removed only within
		/// each solid, not across the element's solids.
		/// </summary>
		private List<RayXYZ> TemporäreKantenGenerieren2(BConstructionalElement te)
		{
			try
			{
				if (te == null)
					return null;

				List<RayXYZ> result = new List<RayXYZ>();

				foreach (Solid solid in te.Solids)
				{
					List<RayXYZ> list = TemporäreKantenGenerieren2(solid);

					if (list != null)
						result.AddRange( list );
				}

				return result;
			}
			catch( Exception ex )
			{
				Torvolio.PrilaZo.Logging.Log( this, ex.StackTrace, LoggingType.Debug );
				return null;
			}
		}

		private RayXYZ GuideToRayXYZ(BGuide3D guide)
		{
			// Endless guides become a long finite ray reaching 200 units past each end. For
			// example, P1 (0,0,0) and P2 (1,0,0) give (-200,0,0) to (201,0,0).
			if ( guide.Endless )
			{
				Vector3 direction = Vector3.Normalize( guide.P2 - guide.P1 ) * 200;
				return new RayXYZ( true, guide.P1 - direction, guide.P2 + direction );
			}

			return new RayXYZ( true, guide.P1, guide.P2 );
		}
		
		public virtual void CreateElementEdgeBuffer()
		{
			try
			{
				// Only edges of AECNcNodeElement objects are buffered. Other constructional
				// elements give no snap edges.
				tempElementEdgeList = new List<RayXYZ>();

				foreach( Torvolio.CyCore.BaseObject baseObject in foil.BaseObjectList )
				{
					if ( baseObject is FenviVan.MelvaTix.Elements.Beams.AECNcNodeElement )
					{
						List<RayXYZ> temporaryLines = TemporäreKantenGenerieren2(baseObject as BConstructionalElement);
						if ( temporaryLines != null )
							tempElementEdgeList.AddRange( temporaryLines );
					}
					else
					if ( baseObject is BGuide3D )
					{
						BGuide3D guide = baseObject as BGuide3D;
						tempGuideList.Add( GuideToRayXYZ(guide) );
					}
				}
			}
			catch( Exception ex )
			{
				Torvolio.PrilaZo.Logging.Log( this, ex.StackTrace, LoggingType.Debug );
			}
		}

		public bool IsElementTypOK(object obj)
		{
			if (arTypeList == null)
				return true;
			
			// The comparison is by exact runtime type, so subclasses of a listed type are
			// rejected.
			Type type = obj.GetType();
			foreach(object listEntry in arTypeList)
			{
				Type listedType = listEntry as Type;
				if ( listedType != null )
					if ( listedType == type )
						return true;
			}
			return false;
		}

		public bool IsElementTypOK()
		{
			// currAecElement is reset first, so it stays null when no type list is set, even if an
			// element is under the cursor.
			currAecElement = null;
			if ( arTypeList == null )
				return true;

			currAecElement = FindParent();
			// When nothing is found under the cursor, the check passes.
			if ( currAecElement == null )
				return true;

			return IsElementTypOK( currAecElement );
		}

		public Line3 GetSnapEdge()
		{
			return GetSnapEdge( true );
		}

		/// <summary>
		/// Returns an edge from the snap data in world coordinates. With doProjectToRefPlane it
		/// stops at the first edge found and moves it onto the reference plane. Without it, every
		/// matching snap entry is visited and the last one that produced a line wins.
		/// </summary>
		public Line3 GetSnapEdge(bool doProjectToRefPlane)
		{
			Trace.WriteLine("GetSnapEdge");

			Line3 result = null;

#region Bauteilkante

			if ( snapInfo != null )
				foreach (SnapData snapData in snapInfo)
				{
					Trace.WriteLine(" Distance : " + snapData.ToString());

					if ( snapData.Type == SnapData.SnapType.EDGE || snapData.Type == SnapData.SnapType.Line )
					{
						if (snapData.SnapLineWC != null )
						{
							result = new Line3( new Vector3( snapData.SnapLineWC.p1), new Vector3( snapData.SnapLineWC.p2) );
						}
						else
						{
							// Without a world-space line, a 2D view line is converted with the
							// view manager. A 2D view map without ViewMan2D aborts with null.
							if ( snapInfo.ViewMap is ViewMap2D )
								if ( snapData.SnapLine != null )
								{
									ViewMan2D viewMan = snapInfo.ViewMap.ViewMan as ViewMan2D;
									if ( viewMan == null )
										return null;

									Line3 line = new Line3( new Vector3( snapData.SnapLine.p1), new Vector3( snapData.SnapLine.p2) );
									result = viewMan.ViewManCtoWC( line );
								}						
						}

						if (result != null & doProjectToRefPlane )
						{
							Line3 newResult = GetEdgeOnPlane(this, result );
						
							// If projection fails, the unprojected world edge is returned.
							if ( newResult == null )
								break;		// Schleife wird verlassen

							result = newResult;
							break;		// Schleife wird verlassen
						}
					}
				}
			
#endregion

			return result;		
		}

		/// <summary>
		/// Moves the edge endpoints and the tool's target point against the plane normal by their
		/// DistanceToPoint values, lifts the results 1 mm along the normal, and returns null
		/// without a reference plane or on any error.
		/// </summary>
		public static Line3 GetEdgeOnPlane(ToolMulti3D tool, Line3 edge)
		{
			try
			{
				if ( tool.Referenceplane == null )
					return null;

				double distP1 = tool.Referenceplane.DistanceToPoint(edge.p1);
				double distP2 = tool.Referenceplane.DistanceToPoint(edge.p2);

				Vector3 offset			= tool.Referenceplane.Normal* 0.001;		// 1mm

				Vector3 edgePointP1		= edge.p1 - tool.Referenceplane.Normal * distP1;
				Vector3 edgePointP2		= edge.p2 - tool.Referenceplane.Normal * distP2;

				new Line3( edgePointP1, edgePointP2 );
					
				double distPt			= tool.Referenceplane.DistanceToPoint(tool.TargetPoint);
				Vector3 snapPointOnPlane= tool.TargetPoint - tool.Referenceplane.Normal * distPt;

				// lotPt1 is the foot of the perpendicular from the projected target onto the
				// projected edge, and lotDIr runs from that foot to the target.
				double pl				= Vector3.GetLambdaPlumb(edgePointP1, edgePointP2, snapPointOnPlane);
				Vector3 lotPt1			= edgePointP1 + Vector3.Normalize(edgePointP2 - edgePointP1) * pl;
				Vector3 lotDIr			= snapPointOnPlane - lotPt1;

				Vector3 p1				= edgePointP1 + lotDIr;
				Vector3 p2				= edgePointP2 + lotDIr;

				edgePointP1				+= offset;
				edgePointP2				+= offset;
				p1						+= offset;
				p2						+= offset;

				// If the target lies more than 1 mm off the edge line, the projected edge is
				// returned. Otherwise the copy shifted through the target is returned, which
				// differs by at most that millimetre.
				if (lotDIr.Length > 0.001)
					return new Line3(edgePointP1, edgePointP2);

				return new Line3(p1, p2);
			}
			catch( Exception ex )
			{
				Torvolio.PrilaZo.Logging.Log( null, ex.StackTrace, LoggingType.Debug );
				return null;
			}
		}

		public virtual void ShowCursorInAllViews()
		{
			// The Last update redraws where the cursor was, and the Current update draws it at its
			// new place.
			this.UpdateAllViews(ViewUpdateReason.Last);
			this.UpdateAllViews(ViewUpdateReason.Current);
		}

		public virtual bool ChangeCursorStyle(Keys keyCode)
		{
			return false;
		}

		public virtual void CreateCursor()
		{
			this.cursor = new CursorMulti3D(this);
		}

		/// <summary>
		/// Builds the beam placement matrix from the axis. Without a reference plane the axis is
		/// used as is.
		/// </summary>
		public virtual Matrix34 GetBeamMatrix(Line3 axis)
		{
			axisLenght = axis.Length;

			if ( referencePlanePN == null )
				return Matrix34.FromTwoPoints(axis.p1, axis.p2) ;

			Vector3 p1 = referencePlaneMatrixInvers.MultPoint(axis.p1);
			Vector3 p2 = referencePlaneMatrixInvers.MultPoint(axis.p2);

			Vector2 delta = new Vector2(p2 - p1);
			// Endpoints are flattened to the plane only when they differ in plane x/y, so an axis
			// along the plane normal stays vertical. For example, local (0,0,0.3) to (2,0,0.5)
			// becomes (0,0,0) to (2,0,0) before mapping back to world.
			if ( delta.Length > 1E-8 )
			{
				p1.z = 0;
				p2.z = 0;
			}

			return Matrix34.FromTwoPoints(p1, p2 ) * referencePlaneMatrix;
		}

		public Torvolio.CaltaRa.Elements.AECElement FindParent()
		{
			return ToolMulti3D.FindParent(this);
		}

		public static Torvolio.CaltaRa.Elements.AECElement FindParent(Torvolio.CyCore.Tools.Tool theTool)
		{
			return FindParentObj(theTool) as Torvolio.CaltaRa.Elements.AECElement;
		}

		/// <summary>
		/// In 3D views the first snap with a 3D object is resolved through the document by its root
		/// GUID, so the result can be a non-AEC object such as a guide. In 2D views the first snap
		/// whose owner is an AECElement is returned.
		/// </summary>
		public static object FindParentObj(Torvolio.CyCore.Tools.Tool theTool)
		{
			SnapInfo snapInfo = theTool.SnapInfo;
			if ( snapInfo != null && snapInfo.Count > 0)
			{
				if ( theTool.CurrentViewMap is ViewMap3D)
				{
					foreach ( SnapData snapData in snapInfo)
						if ( snapData.SnapObject3D != null )
							return theTool.Document.FindBaseObjectByGuid( snapData.SnapObject3D.Root.GUID ) as BaseObject;
				}
				else
				{
					foreach (SnapData snapData in snapInfo)
						if ( snapData.SnapObject != null && snapData.SnapObject.Owner is Torvolio.CaltaRa.Elements.AECElement )
							return snapData.SnapObject.Owner as Torvolio.CaltaRa.Elements.AECElement;
				}
			}
			return null;
		}

		public virtual bool GetDistance(out double dis)
		{
			dis = 0;
			return false;
		}

		public virtual bool SetDistance(double dis)
		{
			// to implement in childen
			return false;
		}

		/// <summary>
		/// Foot of the perpendicular from point onto the infinite line, so it can lie outside the
		/// segment. Returns null when the squared length is below about 1E-10. For example, line
		/// (0,0,0)-(2,0,0) and point (1,3,0) give t = 2/4 = 0.5 and so (1,0,0).
		/// </summary>
		public static Vector3 PerpendicularPoint(Vector3 lineP1, Vector3 lineP2, Vector3 point)
		{
			double dx = lineP2.x - lineP1.x;
			double dy = lineP2.y - lineP1.y;
			double dz = lineP2.z - lineP1.z;

			double dr = dx*dx + dy*dy + dz*dz;
			if ( dr < 1.0000000000000002E-10 )
				return null;

			dr = ( ( point.x - lineP1.x ) * dx + ( point.y - lineP1.y ) * dy + (point.z - lineP1.z ) * dz) / dr;

			return new Vector3( lineP1.x + dr * dx, lineP1.y + dr * dy, lineP1.z + dr * dz );
		}

		/// <summary>
		/// Sweeps the first profile polygon 1 unit and scales it by 1/width and 1/height so the
		/// result has unit cross section. It records the real width and height in crossSectionSize
		/// and returns null when no profile is found.
		/// </summary>
		protected Solid CreateSteelGirderUnitBox(string series, string size)
		{
			Poly2List pl = SteelWork.SectionalGirder.CreateSectionalPoly(series, size, 1);
			if ( pl != null)
			{
				Torvolio.CyMath.Geo2D.BBox2 bboxEx = pl.GetBBox();

				Poly3 polyezz = new Poly3(pl[0], 0);
				Solid ezzSolid = new Solid();
			
				ezzSolid.Sweep(polyezz, new Vector3(0, 0, 1) );

				Matrix4 m4 = 
					Matrix4.RotationY( Math.PI / 2) * 
					Matrix4.RotationX( -Math.PI / 2) * 
					Matrix4.Translation(0,0.5*bboxEx.Width, bboxEx.Height) * 
					Matrix4.Scaling(1, 1.0/bboxEx.Width, 1.0/bboxEx.Height);

				ezzSolid.Transform(m4);

				crossSectionSize.x = bboxEx.Width;
				crossSectionSize.y = bboxEx.Height;
			
				return ezzSolid;
			}
			else
				return null;
		}

		protected virtual void SetTargetPoint(IViewMapGeo viewMap)
		{
			// Snapping runs first because it can move currentPoint onto an edge or guide crossing,
			// and the target is copied from that result.
			SetSnapPoint(viewMap, currentPoint);

			targetPoint = new Vector3( currentPoint );
			if ( referencePlanePN != null )
			{
				SnapInfo snapInfo = this.SnapInfo;

				// In a 3D view with snaps the snapped point is moved onto the plane against its
				// normal.
				if (viewMap is ViewMap3D &&  snapInfo != null && snapInfo.Count > 0)
				{
					Point dc			= CurrentViewMap.WCtoDC(currentPoint);
					Ray ray				= (CurrentViewMap as ViewMapGeo).GetViewRay(dc);

					targetPoint			= new Vector3( currentPoint );
				
					double dl			= referencePlanePN.DistanceToPoint(targetPoint);
					targetPoint			-= referencePlanePN.Normal* dl;
				}
				else
				{
					Point dc			= CurrentViewMap.WCtoDC(currentPoint);
					Ray ray				= (CurrentViewMap as ViewMapGeo).GetViewRay(dc);

					// Otherwise interPoint is where the view ray meets the plane, and the target
					// is where a line through currentPoint along the view direction meets it. If
					// there is no intersection, the target stays at currentPoint.
					interPoint			= referencePlanePN.Intersection(ray.origin, ray.origin + ray.direction);

					Vector3 p			= referencePlanePN.Intersection(currentPoint, currentPoint + ray.direction);
					if ( p != null)
						targetPoint		= p;
				}

				// A roof surface element found by IsElementTypOK() takes priority. Picking from
				// the buffer is tried only in 2D views.
				FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface currBaseRoofSurface = currAecElement as FenviVan.MelvaTix.Elements.Roof.BaseRoofSurface;
				if ( currBaseRoofSurface != null )
				{
					currRoofSurface = currBaseRoofSurface.RoofSurface;
					if ( currRoofSurface != null )
						currRoofSurface.Tag = currBaseRoofSurface;
				}
				else
				if ( viewMap is ViewMap2D )
					if ( globalRoofSurfaces != null )
						if ( globalRoofSurfaces.Count > 0 )
						{
							Vector3 p			= new Vector3();
							Point dc			= CurrentViewMap.WCtoDC(currentPoint);
							Ray ray				= (CurrentViewMap as ViewMapGeo).GetViewRay(dc);

							currRoofSurface		= GetCurrentCyRoofSurface(ray, ref p ); 
						}

				Trace.WriteLine("SetTargetPoint(" + viewMap.ToString() + ")" + targetPoint.ToString());
				return;
			}
			
			// Without a reference plane a 2D target drops onto the roof surface hit by the view
			// ray, while a 3D target stays at the snapped currentPoint.
			if ( viewMap is ViewMap2D )
			{
				if ( globalRoofSurfaces != null )
					if ( globalRoofSurfaces.Count > 0 )
					{
						Vector3 p				= new Vector3();
						Point dc				= CurrentViewMap.WCtoDC(currentPoint);
						Ray ray					= (CurrentViewMap as ViewMapGeo).GetViewRay(dc);
						currRoofSurface			= GetCurrentCyRoofSurface(ray, ref p ); 

						if ( p != null)
							targetPoint.CopyValuesFrom(p);
					}

				Trace.WriteLine("SetTargetPoint(ViewMap2D)" + targetPoint.ToString());
				return;
			}


			if ( viewMap is ViewMap3D)
			{
				Trace.WriteLine("SetTargetPoint(ViewMap3D)" + targetPoint.ToString());
				return;
			}
		}

		/// <summary>
		/// Only updates currRoofSurface, which becomes null when nothing is hit. The target point
		/// is left unchanged.
		/// </summary>
		public void SetCurrentRoofSurfaceUnderCursor()
		{
			if ( globalRoofSurfaces != null)
				if ( globalRoofSurfaces.Count > 0 )
				{
					Vector3 p				= new Vector3();
					Point dc				= CurrentViewMap.WCtoDC(currentPoint);
					Ray ray					= (CurrentViewMap as ViewMapGeo).GetViewRay(dc);
					currRoofSurface			= GetCurrentCyRoofSurface(ray, ref p ); 

					if (currRoofSurface == null)
						Trace.WriteLine("SetTargetPoint_2:currenRoofSurface == null");
				}
		}

		/// <summary>
		/// Returns a new vector at the intersection nearest to pl, and sets outDist to its
		/// distance. With no intersection it returns null and leaves outDist at 1E99.
		/// </summary>
		private Vector3 IntersectionLineAll(List<RayXYZ> relevantLines, RayXYZ ownLine, Vector3 pl, ref double outDist)
		{
			outDist				= 1E99;
			Vector3 outSchnitt	= null;

			foreach ( RayXYZ relevantLine in relevantLines)
			{
				Vector3 curSchnitt		= RayXYZ.InterSectionTwoLines(ownLine, relevantLine, 0.0001, 1E-05);
				
				if ( curSchnitt != null )
				{
					double d			= pl.GetDistanceTo( curSchnitt );
					if ( d < outDist )
					{
						if ( outSchnitt == null )
							outSchnitt	 = new Vector3(curSchnitt);
						else
							outSchnitt.CopyValuesFrom( curSchnitt );

						outDist			= d;
					}
				}
			}
			return outSchnitt;
		}

		/// <summary>
		/// Converts the pixel snap radius into a world length at the cursor. It returns 0 for views
		/// that are not ViewMapGeo or on error.
		/// </summary>
		public double GetWourldSnapRadius()
		{
			try
			{
				int snapradius		= Torvolio.CyCore.Application.Settings.Snap.SnapRadius;	// in pix
				double worldRadius	= 0;
				ViewMapGeo vm		= CurrentViewMap as ViewMapGeo;

				if ( CurrentViewMap is ViewMap3D )
				{
					Point center	= CurrentViewMap.WCtoDC(currentPoint);
					Point sndPoint	= new Point(center.X + snapradius, center.Y );
					Ray centerRay	= vm.GetViewRay(center);
					Ray sndRay		= vm.GetViewRay(sndPoint);
					double dist		= 0;

					// In 3D the cursor is dropped onto the view ray of its pixel, and that point
					// onto the ray one snap radius to the right. Their distance, at least 0.0005,
					// is the radius at the cursor's depth.
					Vector3 p1		= Vector3.PlumbPoint( currentPoint, centerRay.origin, centerRay.origin + centerRay.direction, ref dist);
					Vector3 p2		= Vector3.PlumbPoint( p1, sndRay.origin, sndRay.origin + sndRay.direction, ref dist);

					if ( p2 !=  null)
						worldRadius	= Util.Max(0.0005, p1.GetDistanceTo(p2) );
				}
				else
				if ( vm != null )
				{
					Vector3 p1		= vm.DCtoWC( new Point(0,0) );
					worldRadius		= vm.DCtoWC( new Point(snapradius,0) ).GetDistanceTo( p1 );
				}

				return worldRadius;
			}
			catch( Exception ex )
			{
				Torvolio.PrilaZo.Logging.Log( this, ex.StackTrace, LoggingType.Debug );
				return 0;
			}
		}

		protected void SetCurrentPointCoords( Vector3 pt)
		{
			currentPoint.CopyValuesFrom( pt );
		}

		/// <summary>
		/// Pulls currentPoint onto the nearest crossing of the line under the cursor with buffered
		/// edges or guides, if it lies within the world snap radius. pl is normally currentPoint
		/// itself, so distances are measured from the unsnapped cursor.
		/// </summary>
		private void SetSnapPoint(IViewMapGeo viewMap, Vector3 pl)
		{
			try
			{
				if ( MultiCursor3D == null )
					return;

				// The crosswire box flag is cleared on every call and set again only when a
				// crossing is taken.
				MultiCursor3D.cursorFlags &= ~ CursorMulti3DFlags.crossWireBox;

				if ( tempElementEdgeList == null )
					return;

				// With no element edges buffered, guide-to-guide snapping is skipped as well.
				if ( tempElementEdgeList.Count < 1 )
					return;

				SnapInfo snapInfo = this.SnapInfo;

				if ( snapInfo != null && snapInfo.Count > 0 )
				if ( viewMap is ViewMap3D )
				{
					BGuide3D bGuide = FindParentObj(this) as BGuide3D as BGuide3D;
					double ah = GetWourldSnapRadius();

					// On a guide, element edges are tried before other guides. On an element edge,
					// guides are tried before element edges.
					if ( bGuide != null )
					{
						double outDist		= 0;
						RayXYZ ownLine		= GuideToRayXYZ(bGuide);
						Vector3 outSchnitt	= IntersectionLineAll(tempElementEdgeList, ownLine, pl, ref outDist );

						Trace.WriteLine("Cursor auf Guide, distance zu Bauteilkante: " + outDist);
						if ( outSchnitt != null && outDist < ah )
						{
							SetCurrentPointCoords( outSchnitt );
							MultiCursor3D.cursorFlags |= CursorMulti3DFlags.crossWireBox;
						}
						else
						{
							outSchnitt			= IntersectionLineAll(tempGuideList, ownLine, pl, ref outDist );

							if ( outSchnitt != null)
								if ( outDist < ah )
								{
									SetCurrentPointCoords( outSchnitt );
									MultiCursor3D.cursorFlags |= CursorMulti3DFlags.crossWireBox;
								}
						}
					}
					else
					{
						Line3 snapEdge		= GetSnapEdge(false);
							
						if ( snapEdge != null )
						{
							double outDist		= 0;
							RayXYZ ownLine		= new RayXYZ( true, snapEdge.p1, snapEdge.p2);

							Trace.WriteLine("Snapedge: " + snapEdge.ToString());

							Vector3 outSchnitt	= IntersectionLineAll(tempGuideList, ownLine, pl, ref outDist );
							Trace.WriteLine("Cursor auf Kante, distance zu Hilfsline: " + outDist);

							if ( outSchnitt != null && outDist < ah )
							{
								SetCurrentPointCoords( outSchnitt );
								MultiCursor3D.cursorFlags |= CursorMulti3DFlags.crossWireBox;
							}
							else
							{
								outSchnitt		= IntersectionLineAll(tempElementEdgeList, ownLine, pl, ref outDist );

								if ( outSchnitt != null)
									if ( outDist < ah )
									{
										SetCurrentPointCoords( outSchnitt );
										MultiCursor3D.cursorFlags |= CursorMulti3DFlags.crossWireBox;
									}
							}
						}
					}
				}
			}
			catch( Exception ex )
			{
				Torvolio.PrilaZo.Logging.Log( this, ex.StackTrace, LoggingType.Debug );
			}
		}

		public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
		{
			base.ModifyCursorOnReplace(viewMap);
			// The target is recomputed each time the cursor moves.
			SetTargetPoint(viewMap);
		}

		protected void GetPlaneNextStep( ref int stepCount )
		{
			// In 2D views the polygon restarts with the current target as its only point and the
			// step count becomes 1. In 3D views the step count becomes 0.
			if ( CurrentViewMap is ViewMap2D )
			{
				SetTargetPoint( CurrentViewMap as ViewMapGeo );

				stepCount = 1;	// build 3D bezier spline
				Poly.Points.Clear();
				Poly.Points.Add( targetPoint );
			}
			else
				stepCount = 0;
		}

		/// <summary>
		/// Sets the plane only when none exists and returns true when it did. In every other branch
		/// the polygon points are cleared and false is returned, except when a plane already
		/// exists, where nothing is cleared.
		/// </summary>
		protected virtual bool SetReferencePlane( Vector3 point )
		{
			if ( referencePlanePN == null )
			{
				SnapInfo snapInfo = this.snapInfo;

				if ( snapInfo != null && snapInfo.Count > 0 )
				{
					for ( int i = 0; i < snapInfo.Count; i++)
						if ( snapInfo[i].SnapPlane != null )
						{
							Plane snapPlane		= snapInfo[i].SnapPlane;

							Poly.Points.Clear();

							// The snapped face normal is reversed, and the plane passes through
							// the snap point.
							Vector3 normal				= snapPlane.Normal * -1.0;
							Vector3 origin				= snapInfo[i].SnapPointWC.Clone() as Vector3;
						
							referencePlanePN			= new PlanePN( origin, normal);		// PlanePN( point on plane, normal)
							referencePlaneMatrixInvers	= PlanePN.CreateInverseMatrix(origin, normal);
							referencePlaneMatrix		= Matrix34.Invert(referencePlaneMatrixInvers);
							return true;
						}
				}

				{
					if ( snapInfo != null && snapInfo.ViewMap is ViewMap2D )
					{
						// In a top view the caller's point is moved to the working plane height.
						// The plane itself is built through currentPoint, not through this point.
						if ( snapInfo.ViewMap.ViewMan is ViewManTopView )
							point.z = foil.WorkingPlane.PlanePoint.z;

						Point dc			= CurrentViewMap.WCtoDC(currentPoint);
						Ray ray				= (CurrentViewMap as ViewMapGeo).GetViewRay(dc);

						Poly.Points.Clear();

						referencePlanePN			= new PlanePN( currentPoint, Vector3.Normalize(ray.direction) );
						
						// A roof surface under the cursor replaces the view-facing plane with that
						// surface's plane through the hit point, and the caller's point is moved
						// there.
						if ( globalRoofSurfaces != null)
							if ( globalRoofSurfaces.Count > 0 )
							{
								Vector3 cwc				= new Vector3();
								CyRoofSurface rs		= GetCurrentCyRoofSurface(ray, ref cwc );
									
								if (rs != null)
								{
									Plane p					= rs.GetPolygonPlane();
									referencePlanePN		= new PlanePN( cwc, p.Normal);

									point.CopyValuesFrom( cwc );
								}
							}

						referencePlaneMatrixInvers	= referencePlanePN.CreateInverseMatrix();
						referencePlaneMatrix		= Matrix34.Invert(referencePlaneMatrixInvers);
						return true;
					}
					else
						Poly.Points.Clear();
				}
			}
	
			return false;
		}

		/// <summary>
		/// Returns the picked element's own RoofSurface with its Tag set to that element, or null
		/// when the ray hits nothing.
		/// </summary>
		private	CyRoofSurface GetCurrentCyRoofSurface(Ray ray, ref Vector3 point)
		{
			Torvolio.CaltaRa.Elements.Roof.AECRoofSurface rs = FenviVan.MelvaTix.Elements.Roof.BaseRoofShape.PickRoofSurfaceGlobal(globalRoofSurfaces, ray, ref point);
			if ( rs != null )
			{
				CyRoofSurface crs = rs.RoofSurface;
				if ( crs != null )
					crs.Tag = rs;

				return crs;
			}

			return null;
		}

		/// <summary>
		/// The base call runs ToolPolygon's TransferPoint even in subclasses that override it.
		/// </summary>
		protected void ToolMulti3DTransferPoint(Vector3 point)
		{
			base.TransferPoint(point);
		}


	#region Property-Data

		public Torvolio.CyMath.Collections.Line3List AxisList
		{
			get{ return axisList;}
			set{ axisList		= value;}
		}

		public Line3 RefEdge
		{
			get{ return refEdge;}
			set{ refEdge		= value;}
		}

		/// <summary>
		/// Set only by GetBeamMatrix.
		/// </summary>
		public double AxisLength
		{
			get{ return axisLenght;}
		}

		public string UndoTextRef
		{
			get{ return undoText;}
		}

		public BFoil FoilRef
		{
			get{ return foil;}
		}

		public Vector3 P1
		{
			get{ return this.p1;}
			set{ p1 = value;}
		}

		public Vector3 P2
		{
			get{ return this.p2;}
			set{ p2 = value;}
		}

		public Vector3 P3
		{
			get{ return this.p3;}
			set{ p3 = value;}
		}

		public double CrossSectionWidth
		{
			get{ return crossSectionSize.x;}
			set{ crossSectionSize.x = value;}
		}

		public double CrossSectionHeight
		{
			get{ return crossSectionSize.y;}
			set{ crossSectionSize.y = value;}
		}

		public Vector3 TargetPoint
		{
			get{ return targetPoint;}
			set{ targetPoint = value;}
		}

		public ViewMan3D StartViewMan
		{
			get{ return startViewMan;}
		}

		/// <summary>
		/// Setting this does not update ReferenceplaneMatrix or ReferenceplaneMatrixInvers, which
		/// GetBeamMatrix uses alongside it.
		/// </summary>
		public Torvolio.CyMath.PlanePN Referenceplane
		{
			get{ return referencePlanePN;}

			set{ referencePlanePN = value;}
		}

		/// <summary>
		/// Null when the tool's cursor is not a CursorMulti3D, which turns SetSnapPoint into a
		/// no-op.
		/// </summary>
		public CursorMulti3D MultiCursor3D
		{
			get{ return cursor as CursorMulti3D;}
		}

		public Matrix34 ReferenceplaneMatrix
		{
			get{ return referencePlaneMatrix;}
		}

		public Matrix34 ReferenceplaneMatrixInvers
		{
			get{ return referencePlaneMatrixInvers;}
		}

		public ArrayList Typelist
		{
			get{ return arTypeList;}
			
			set{ arTypeList = value;}
		}

		public List<CyRoofSurface> GlobalRoofSurfaces
		{
			get{ return globalRoofSurfaces;}
			
			set{ globalRoofSurfaces = value;}
		}

		public CyRoofSurface CurrRoofSurface
		{
			get{ return currRoofSurface;}
		}


		public Color CursorLineColor
		{
			get{ return crossColor;}
			set{ crossColor = value;}
		}

		public int CursorLineWidth
		{
			get{ return crossWidth;}
			set{ crossWidth = value;}
		}


	#endregion

	}
}
