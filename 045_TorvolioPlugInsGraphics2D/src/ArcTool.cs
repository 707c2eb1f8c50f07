/*
 * An arc tool that collects picked points through its base class and, once enough have arrived,
 * builds one arc in the current 2D view and inserts it into the document. The constructor looks up
 * the fill and line properties registered for BaseArc, or creates defaults, and that one object is
 * handed to every new arc and exposed through Properties and Props. TransferPoint passes each
 * click to the base, then calls UpdateAction when Count reaches NumberOfPoints and clears the
 * collected points. UpdateAction reads Type to decide how the three points become center, radii,
 * start and end.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using System;

namespace Torvolio.PlugIns.Graphics2D
{
    /// <summary>
	/// Arc Tool für die beiden 2D-Module
	/// </summary>
	public class ArcTool : ToolArc
	{
        /// <summary>
        /// Looked up once in the constructor and passed unchanged to each BaseArc this tool
        /// creates.
        /// </summary>
        private readonly Filled2DProperties m_Filled2DProperties;

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="doc">Document in that the Shape is insert</param>
		/// <param name="undoText">UndoText after Operation</param>
		/// <param name="cursor">Cursor that will indicate the Shape</param>
		/// <param name="exclusiveMode">true if the Shape shall be only in the current view</param>
		/// <param name="nPoints">Number of Points, that the ManipulationTool needs</param>
		/// <param name="arcType">Arc type</param>
		public ArcTool(Document doc, BFoil foil, string undoText, Cursor cursor, 
			Tool.ExclusiveMode exclusiveMode, int nPoints, ArcType arcType) 
			: base(doc, foil, undoText, cursor, exclusiveMode, nPoints, arcType, true)
		{

			restrictToWorkingPlane = false;

            // The explicit cast throws an InvalidCastException if the properties registered for
            // BaseArc at index 0 are of another type.
            this.m_Filled2DProperties =
                (Filled2DProperties)Application.BaseProps.FindBaseProperties(typeof(BaseArc), 0);
            
            // If nothing is registered, a new Filled2DProperties with Filled2DType.NoFillLineType
            // is used instead.
            if (this.m_Filled2DProperties == null)
            {
                this.m_Filled2DProperties = new Filled2DProperties(typeof(BaseArc), 0, Filled2DType.NoFillLineType);
            }

			if(cursor == null)
				CreateDefaultCursor();

		}

		/// <summary>
		/// Indexes Points[0] through Points[2], so at least three collected points are needed. It
		/// is called only from TransferPoint, which then discards the points whether or not an arc
		/// was inserted.
		/// </summary>
		private void UpdateAction()
		{
			// The views are refreshed before the 2D check, so this happens even when no arc is
			// created.
			UpdateAllViews(ViewUpdateReason.ChangeInView);

			// Only 2D view managers are handled, and any other view returns without inserting
			// anything.
			ViewMan2D viewMan = currentViewMap.ViewMan as ViewMan2D;

			if(viewMan == null)
				return;

			Vector3 zAxis = viewMan.Transform.ZAxis; 

			
			// Passed to BaseArc. The resulting IsViewSpecific then decides whether the arc goes
			// only into the start view or onto the foil.
			bool m_DrawViewSpec = viewMan.PrefersViewSpecific;

			switch(Type)
			{
				case ArcType.Arc3P:
				case ArcType.START_END_ANGLE:
				{
					// Points[0] and Points[1] are the ends of a diameter. For example, (0,0) and
					// (4,0) give center (2,0) and radius 2. Points[1] and Points[2] become the
					// arc's start and end.
					Vector3 center = Points[0].MidPoint(Points[1]);
					double radius = center.GetDistanceTo(Points[1]);
					Arc3 arc = new Arc3(center, radius, radius, Points[1], Points[2], zAxis);
					BaseArc circle = new BaseArc(document, m_DrawViewSpec, arc, m_Filled2DProperties);
					if(circle.IsViewSpecific)
						document.InsertExclusively(circle, startViewMap,
							this.undoText);
					else
						document.Insert(circle, this.foil, this.undoText);
				}
					break;
                
                case ArcType.ArcCenterStartPoints:
                case ArcType.START_START_RADIUS:
				{
					// Points[0] is the center, and the radius is its distance to Points[1]. For
					// example, center (1,1) and point (4,5) give radius 5.
					double radius = Points[0].GetDistanceTo(Points[1]);
					Arc3 arc = new Arc3(Points[0], radius, radius, Points[1], Points[2], zAxis);
					BaseArc circle = new BaseArc(document, m_DrawViewSpec, arc, m_Filled2DProperties);
					if(circle.IsViewSpecific)
						document.InsertExclusively(circle, startViewMap,
							undoText);
					else
						document.Insert(circle, foil, undoText);
				}
					break;
                case ArcType.Sector:
                case ArcType.OUTER_AND_ONE:
			    {
				    // The three points are projected into view-manager coordinates so the circle
				    // through them can be found in 2D.
				    Vector2 end2D = new Vector2(viewMan.WCtoViewManC(Points[2]));
				    Vector2 middle2D = new Vector2(viewMan.WCtoViewManC(Points[1]));
				    Vector2 start2D = new Vector2(viewMan.WCtoViewManC(Points[0]));

				    CyMath.Collections.Vector3List vertices = new CyMath.Collections.Vector3List();
				    vertices.Add(Points[0]);
				    vertices.Add(Points[1]);
				    vertices.Add(Points[2]);
				    Poly3 poly = new Poly3(vertices);
				    
					// The side on which the end lies relative to start→middle sets the order in
					// which start and middle are passed to Arc3.
					bool fromLeft = end2D.OnLeftSide(start2D, middle2D);

					// A null center means no arc is inserted. The points are still cleared
					// afterwards.
					Vector2 center2D = ToolCircle.GetCenterFromThreePoints(start2D, middle2D, end2D);
					if(center2D != null)
					{
						// The distance to start and the distance to middle are given to Arc3 as
						// its two radii.
						double rad = center2D.GetDistanceTo(start2D);
						double rad2 = center2D.GetDistanceTo(middle2D);

						// Only center, start and middle are converted back to world coordinates.
						// The third point serves solely to find the center and the orientation.
						Vector3 center = viewMan.ViewManCtoWC(new Vector3(center2D));

						Vector3 start = viewMan.ViewManCtoWC(new Vector3(start2D));
						Vector3 middle = viewMan.ViewManCtoWC(new Vector3(middle2D));
						Arc3 arc;
						// Section views pass start and middle in the opposite order from other 2D
						// views for the same fromLeft value.
						if(viewMan is ViewManSection)
						{
							arc = fromLeft ? new Arc3(center, rad, rad2, start, middle, zAxis) : new Arc3(center, rad, rad2, middle, start, zAxis);
						}
						else
						{
							arc = fromLeft ? new Arc3(center, rad, rad2, middle, start, zAxis) : new Arc3(center, rad, rad2, start, middle, zAxis);
						}
						
						
						BaseArc circle = new BaseArc(document, m_DrawViewSpec, arc, m_Filled2DProperties);
						if(circle.IsViewSpecific)
							document.InsertExclusively(circle, startViewMap,
								undoText);
						else
							document.Insert(circle, foil, undoText);
					}
				}
					break;
			}
		}

		/// <summary>
		/// If the pick snapped onto an object, it is replaced by lastCurrentPoint before the base
		/// stores it. When enough points exist, the arc is built and collection restarts. Success
		/// is returned in every case.
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			if(SnapInfo.SnappedOnObject)
			{
				point.CopyValuesFrom(lastCurrentPoint);
			}

			//Call Transfer of the base
			base.TransferPoint (point);
			// Uses >= rather than ==, so a count that overshoots NumberOfPoints still triggers
			// creation.
			if(Count >= NumberOfPoints)
			{
				UpdateAction();
				// Resetting both Points and Count lets the tool draw the next arc straight away.
				Points.Clear();
				Count = 0;
			}
			return Result.Success;
		}

		/// <summary>
		/// Each call builds a new list holding only the shared properties object.
		/// </summary>
		public override BasePropertiesCollList Properties
		{
			get
			{
				BasePropertiesCollList props = new BasePropertiesCollList();
                props.Add(this.m_Filled2DProperties);
				return props;
			}
		}

        public Filled2DProperties Props
        {
            get
            {
                return this.m_Filled2DProperties;
            }
        }
	}
}
