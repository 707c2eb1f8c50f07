/*
 * A circle tool that gathers picked points through ToolCircle and, once NumberOfPoints is reached,
 * creates a BaseCircle in the current 2D view. It does this from center and radius point, diameter
 * ends, or three points on the circumference. One properties object, found in the application's
 * registry for BaseCircle or created as a default, is shared by every circle it creates and is
 * exposed through Properties and Props. TransferPoint triggers UpdateAction and then clears the
 * points so a new circle can begin.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.PlugIns.Graphics2D
{
	/// <summary>
	/// Circle Tool for Graphics2D and 2D Module
	/// </summary>
	public class CircleTool : ToolCircle
	{
        /// <summary>
        /// Shared by every BaseCircle this tool creates.
        /// </summary>
        private readonly Filled2DProperties m_Filled2DProperties;

		/// <summary>
		/// Constructor to create a CircleTool
		/// </summary>
		/// <param name="doc">Document in that the Shape is insert</param>
		/// <param name="undoText">UndoText after Operation</param>
		/// <param name="cursor">Cursor that will indicate the Shape</param>
		/// <param name="exclusiveMode">true if the Shape shall be only in the current view</param>
		/// <param name="nPoints">Number of Points, that the ManipulationTool needs</param>
		/// <param name="circleType">Type of the Circle</param>
		/// <param name="bDiameter">True to create a new circle with diameter</param>
		public CircleTool(Document doc, BFoil foil, string undoText, Cursor cursor, 
			Tool.ExclusiveMode exclusiveMode, int nPoints, CircleType circleType, bool bDiameter) 
			: base(doc, foil, undoText, cursor, exclusiveMode, nPoints, circleType, bDiameter)
		{
			restrictToWorkingPlane = false;

			// Snapping on objects is limited to the combined Middle and nTile flags.
			AdjustAtObjectFlags = (Tool.SnapOnObjectFlags)
				(Tool.SnapOnObjectFlags.Middle | Tool.SnapOnObjectFlags.nTile);

            // The explicit cast throws if the registered properties are not Filled2DProperties. A
            // missing entry falls back to NoFillFillType below.
            m_Filled2DProperties =
                (Filled2DProperties)Application.BaseProps.FindBaseProperties(typeof(BaseCircle), 0);
            
            if (m_Filled2DProperties == null)
            {
                m_Filled2DProperties = new Filled2DProperties(typeof(BaseCircle), 0, Filled2DType.NoFillFillType);
            }

			if(cursor == null)
				CreateDefaultCursor();
		}

		/// <summary>
		/// Returns after refreshing the views when the view is not 2D, so no circle is inserted
		/// there. The plane normal of each circle is the view's Z axis.
		/// </summary>
		private void UpdateAction()
		{
			UpdateAllViews(ViewUpdateReason.ChangeInView);

			ViewMan2D viewMan = currentViewMap.ViewMan as ViewMan2D;

			if(viewMan == null)
				return;


			switch(Type)
			{
				case CircleType.CenterRadius:
				case CircleType.CENTER:
					{
						// Points[0] is the center. For example, center (0,0) and point (3,4) give
						// radius 5.
						double radius = Points[0].GetDistanceTo(Points[1]);

						Circle3 crcl3d = new Circle3(Points[0], radius, viewMan.Transform.ZAxis);

                        BaseCircle newCircle = new BaseCircle(document, viewMan.PrefersViewSpecific, crcl3d, m_Filled2DProperties);

                        if (newCircle.IsViewSpecific)
							document.InsertExclusively(newCircle, startViewMap,
								undoText);
						else
							document.Insert(newCircle, foil, 
                                undoText);
					}
					break;
				case CircleType.CenterDiameter:
				case CircleType.DIAMETER:
					{
						// The two points are diameter ends. For example, (0,0) and (6,8) give
						// center (3,4) and radius 5.
						Vector3 center = Points[0].MidPoint(Points[1]); 
						double radius = center.GetDistanceTo(Points[1]);

						Circle3 crcl3d = new Circle3(center, radius, viewMan.Transform.ZAxis);

                        BaseCircle newCircle = 
                            new BaseCircle(document, viewMan.PrefersViewSpecific, crcl3d, m_Filled2DProperties);
						if(newCircle.IsViewSpecific)
							document.InsertExclusively(newCircle, startViewMap,
								undoText);
						else
							document.Insert(newCircle, foil,
								undoText);
					}
					break;
				case CircleType.ThreePointsToCircle:
				case CircleType.THREEPNT:
				{
					// The center is computed in view-manager coordinates and converted back to
					// world coordinates, while the radius is measured in view-manager coordinates.
					Vector2 point0 = new Vector2(viewMan.WCtoViewManC(Points[0]));
					Vector2 point1 = new Vector2(viewMan.WCtoViewManC(Points[1]));
					Vector2 point2 = new Vector2(viewMan.WCtoViewManC(Points[2]));

					Vector2 center = ToolCircle.GetCenterFromThreePoints(point0, point1, point2);
					// A null center inserts nothing, and the points are cleared anyway.
					if(center != null)
					{
						double radius = center.GetDistanceTo(point0);

						Circle3 crcl3d = new Circle3(viewMan.ViewManCtoWC(new Vector3(center)),
							radius, viewMan.Transform.ZAxis);

						var newCircle = new BaseCircle(document, viewMan.PrefersViewSpecific, crcl3d,
                            m_Filled2DProperties);
						if(newCircle.IsViewSpecific)
							document.InsertExclusively(newCircle, startViewMap,
								undoText);
						else
							document.Insert(newCircle, foil,
								undoText);
					}
				}
					break;
			}
		}

		/// <summary>
		/// Unlike the arc and ellipse tools, this does not replace snapped picks with
		/// lastCurrentPoint. Success is returned in every case.
		/// </summary>
		protected override Result TransferPoint(Vector3 point)
		{
			//Call Transfer of the base
			base.TransferPoint (point);
			if(Count >= NumberOfPoints)
			{
				UpdateAction();
				// Clearing the points and resetting Count starts a new circle with the same tool.
				Points.Clear();
				Count = 0;
			}
			return Result.Success;
		}

		/// <summary>
		/// Returns a fresh list on each call, containing only the shared properties.
		/// </summary>
		public override BasePropertiesCollList Properties
		{
			get
			{
				BasePropertiesCollList props = new BasePropertiesCollList();
                props.Add(m_Filled2DProperties);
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
