/*
 * An ellipse tool that gathers picked points through ToolEllipse and, when NumberOfPoints is
 * reached, builds one BaseEllipse in the current 2D view and inserts it. The ellipse is built from
 * center and corner, from two opposite corners, or from two axis ends plus a third point with
 * rotation. The properties registered for BaseEllipse, or a NoFillFillAndLineType default, are
 * shared by all ellipses created here and exposed through Properties and Props. TransferPoint
 * substitutes lastCurrentPoint for snapped picks, then creates the ellipse and resets the points.
 */
using System;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath;
using Torvolio.CyCore.Collections;

namespace Torvolio.PlugIns.Graphics2D
{
	/// <summary>
	/// Inherited from ToolEllipse for Graphics2D and 2D Module
	/// </summary>
	public class EllipseTool : ToolEllipse
	{
        /// <summary>
        /// Shared by every BaseEllipse this tool creates.
        /// </summary>
        Filled2DProperties m_Filled2DProperties;

		/// <summary>
		/// Constructor for an EllipseTool
		/// </summary>
		/// <param name="doc">Document in that the Shape is insert</param>
		/// <param name="undoText">UndoText after Operation</param>
		/// <param name="cursor">Cursor that will indicate the Shape</param>
		/// <param name="exclusiveMode">true if the Shape shall be only in the current view</param>
		/// <param name="nPoints">Number of Points, that the ManipulationTool needs</param>
		/// <param name="ellipseType">Type of the Ellipse</param>
		/// <param name="bDiameter">True to create a new ellipse with diameter</param>
		public EllipseTool(Document doc, BFoil foil, string undoText, Cursor cursor, 
			Tool.ExclusiveMode exclusiveMode, int nPoints, EllipseType ellipseType, bool bDiameter) 
			: base(doc, foil, undoText, cursor, exclusiveMode, nPoints, ellipseType, bDiameter)
		{
			restrictToWorkingPlane = false;
            
            // The explicit cast throws if the registered entry is not Filled2DProperties.
            m_Filled2DProperties = 
                (Filled2DProperties)Application.BaseProps.FindBaseProperties(typeof(BaseEllipse), 0);
            
            if(m_Filled2DProperties == null)
            {
                m_Filled2DProperties= 
                    new Filled2DProperties(typeof(BaseEllipse), 0, Filled2DType.NoFillFillAndLineType);            
            }

			if(cursor == null)
				CreateDefaultCursor();
		}

		/// <summary>
		/// Reads up to three points depending on Type, and inserts nothing outside 2D views.
		/// </summary>
		private void UpdateAction()
		{
			UpdateAllViews(ViewUpdateReason.ChangeInView);

			ViewMan2D viewMan = currentViewMap.ViewMan as ViewMan2D;

			if(viewMan == null)
				return;

			switch(Type)
			{
				case EllipseType.CenterPosition:
				case EllipseType.CENTER:
				{
					// Points[0] is the center. The radii are the absolute x and y offsets in
					// view-manager coordinates. For example, center (0,0) and point (3,2) give
					// radii 3 and 2.
					Vector2 start = new Vector2(viewMan.WCtoViewManC(Points[0]));
					Vector2 end = new Vector2(viewMan.WCtoViewManC(Points[1]));

					double radiusX = Util.Abs(end.x - start.x);
					double radiusY = Util.Abs(end.y - start.y);

					Ellipse3 ellipse3d = new Ellipse3(Points[0], radiusX, radiusY, viewMan.Transform.ZAxis);

					BaseEllipse baseEll = new BaseEllipse(document, viewMan.PrefersViewSpecific, ellipse3d, m_Filled2DProperties);

					if(baseEll.IsViewSpecific)
						document.InsertExclusively(baseEll, startViewMap,
							undoText);
					else
						document.Insert(baseEll, foil,
							undoText);
				}
					break;
				case EllipseType.CornerToCorner:
				case EllipseType.DIAMETER:
				{
					// Two opposite corners give the center and half-extents. For example, (0,0)
					// and (6,4) give center (3,2) with radii 3 and 2. The world-coordinate
					// midpoint becomes the center.
					Vector2 start = new Vector2(viewMan.WCtoViewManC(Points[0]));
					Vector2 end = new Vector2(viewMan.WCtoViewManC(Points[1]));
				
					Vector2 center = start.MidPoint(end);
				
					double radiusX = Util.Abs(end.x - center.x);
					double radiusY =  Util.Abs(end.y - center.y);


					Ellipse3 ellipse3d = new Ellipse3(Points[0].MidPoint(Points[1]), radiusX, radiusY, viewMan.Transform.ZAxis);

                    BaseEllipse baseEll = new BaseEllipse(document, viewMan.PrefersViewSpecific, ellipse3d, m_Filled2DProperties);

					if(baseEll.IsViewSpecific)
						document.InsertExclusively(baseEll, startViewMap,
							undoText);
					else
						document.Insert(baseEll, foil,
							undoText);
				}
					break;
				case EllipseType.CenterScaleAngle:
				case EllipseType.Diameter2PntsTool:
				{
					// The first two points are the ends of one axis and the third sets the other
					// radius. For transformed points (0,0), (8,0) and (4,3), the midpoint is
					// (4,0), radiusX is 4 and radiusY is 3.
					Vector3 center = Points[0].Transformed(viewMan.Transform);
					Vector3 dimension = Points[1].Transformed(viewMan.Transform);
					Vector3 pt3 = Points[2].Transformed(viewMan.Transform);

					// The rotation angle is taken from the vector between the first and second
					// points in world coordinates.
					double angle = (Points[0] - Points[1]).Angle;

					Vector3 c_center = center.MidPoint(dimension);

					double radiusX = (dimension - c_center).Length;
					double radiusY = (pt3 - c_center).Length;
					
					Ellipse3 ellipse3d = new Ellipse3(Points[0].MidPoint(Points[1]), radiusX, radiusY, viewMan.Transform.ZAxis, angle);

                    BaseEllipse baseEll = new BaseEllipse(document, viewMan.PrefersViewSpecific, ellipse3d, m_Filled2DProperties);

					if(baseEll.IsViewSpecific)
						document.InsertExclusively(baseEll, startViewMap,
							undoText);
					else
						document.Insert(baseEll, foil,
							undoText);
				}
					break;
			}
		}

		/// <summary>
		/// A snapped pick is overwritten with lastCurrentPoint before the base stores it. Success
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

			// Uses >= so that any count at or above NumberOfPoints creates the ellipse and
			// restarts collection.
			if(Count >= NumberOfPoints)
			{
				UpdateAction();
				Points.Clear();
				Count = 0;
			}
			return Result.Success;
		}

		/// <summary>
		/// Builds a new list each call, holding only the shared properties object.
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
