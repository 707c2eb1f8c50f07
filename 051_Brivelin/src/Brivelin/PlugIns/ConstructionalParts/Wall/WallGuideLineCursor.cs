//##########################################################################################
//
//	                                ConstructionalParts
//
//	File		:	WallGuideLineCursor.cs
//
//	Description :	壁のガイド参照線のためのカーソル
//
//##########################################################################################
using System.Drawing;
using System.Windows.Forms;

using Brivelin.CyCore;
using Brivelin.CyCore.Cursors;
using Brivelin.CyCore.Tools;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Geo2D;
using Brivelin.CyVisu;
using Brivelin.CyVisu.Public;

using Cursor = Brivelin.CyCore.Cursors.Cursor;

namespace Brivelin.PlugIns.ConstructionalParts.Wall
{
	/// <summary>
	/// 壁のガイド参照線のためのカーソルです。
	/// </summary>
	public class WallGuideLineCursor : Cursor
	{
		//---------------------------------------------
		// ガイド線のためのカーソル	
		//---------------------------------------------
		public WallGuideLineCursor(Tool tool) : base(tool)
		{
		}

		/// <summary>
		/// Draws the guide line through the cursor parallel to the tool's InputDirection, clipped
		/// to the viewport width, in the start view only. It also stores in tool.DistanceToRefLine
		/// how far that line lies from the start point, measured perpendicular to InputDirection.
		/// </summary>
		private void	DrawGuideLine
		(System.Drawing.Graphics graphics, IViewMapGeo viewMap1, Vector3 point, WallTool tool)
		{
			// Only the exact map the tool started in gets a guide line.
			if (viewMap1 != tool.StartViewMap)
			{
				return;
			}
			ViewMap2D viewMap = viewMap1 as ViewMap2D;
			if (viewMap == null)
			{
				return;
			}
			ViewMan2D viewMan2D = viewMap.ViewMan2D;

			using (GdiXorDrawing xorDrawing = new GdiXorDrawing(graphics))
			{

				// Views that are not a Form draw no guide line and leave DistanceToRefLine
				// unchanged.
				Form form1 = viewMap.View as Form;
				if (form1 != null)
				{
					Rectangle dcRect = form1.ClientRectangle;

					Vector2 viewManCtl = new Vector2();
					Vector2 viewManCbr = new Vector2();
					// The viewport diagonal is used as the half-length, so the line spans the
					// viewport whenever the cursor is inside it.
					viewMap.ViewPortViewManC(ref viewManCtl, ref viewManCbr);
					double width = viewManCtl.GetDistanceTo(viewManCbr);

					Vector2 mouseMovePushed = new Vector2(viewMan2D.WCtoViewManC(point));

					// 平行線は，カーソル位置から画面の幅いっぱいの線
					Vector2 p1 = mouseMovePushed.AddedToPoint(width, tool.InputDirection.Inverted());
					Vector2 p2 = mouseMovePushed.AddedToPoint(width, tool.InputDirection);

					// 直交線は，開始点を通る線
					Vector2 p3 = new Vector2(viewMan2D.WCtoViewManC(tool.StartPoint));
					// p3 to p4 is the line through the start point perpendicular to the input
					// direction.
					Vector2 p4 = p3.AddedToPoint(10, tool.InputDirection.Perpendiculared());

					// The guide line and the perpendicular meet at the point of the guide line
					// closest to the start. For example, with start (0,0), direction (1,0) and
					// cursor (30,40), they meet at (0,40), so the distance is 40.
					Intersection2.LineIntersectionResult lir
						= Intersection2.IntersectionTwoLines(p1, p2, p3, p4);

					// カーソルと参照点までの距離を，データに登録しておく
					if (lir.Hit == true)
					{
						// The distance is measured from p3, the start point. The stored value is
						// in view coordinates.
						tool.DistanceToRefLine = p3.GetDistanceTo(lir.IntersectionPoint);
					}

					Point sp1 = viewMap.WCtoDC(new Vector3(p1));
					Point sp2 = viewMap.WCtoDC(new Vector3(p2));
					xorDrawing.DrawLine(sp1, sp2);
				}
			}
		}



		//---------------------------------------------
		// 描画
		//---------------------------------------------
		public override void Draw(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			// The base cursor is drawn first, and the guide line is added on top.
			base.Draw(graphics, viewMap, point);

			WallTool tool = Tool as WallTool;
			if (tool != null)
			{
				// Views on another ViewMan are skipped here. DrawGuideLine then also requires the
				// very same map as the start view.
				if (viewMap.ViewMan != tool.StartViewMap.ViewMan)
				{
					return;
				}
				DrawGuideLine(graphics, viewMap, point, tool);
			}
		}
	}
}
