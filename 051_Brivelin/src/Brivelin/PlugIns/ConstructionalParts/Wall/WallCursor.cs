//##########################################################################################
//
//	                                ConstructionalParts
//
//
//	File		:	WallCursor.cs
//
//	Description :	カーソル
//				
//##########################################################################################

using System;
using System.Drawing;

using Brivelin.CyCore;
using Brivelin.CyCore.Cursors;
using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Collections;
using Brivelin.CyMath;
using Brivelin.CyMath.Geo3D;
using Brivelin.CyMath.Geo2D;

using Brivelin.CyVisu.Public;

namespace Brivelin.PlugIns.ConstructionalParts.Wall
{
	//---------------------------------------------
	// WallCursor
	//---------------------------------------------
	public class WallCursor : Cursor
	{
		#region フィールド・プロパティ

		/// <summary>
		/// Endpoints of the previewed wall in world coordinates. Initialize sets them to null, and
		/// Draw leaves them null until the tool has a start point. After the Left or Right offset,
		/// Draw writes the shifted x and y back into them and keeps z.
		/// </summary>
		private  Vector3  _pointFrom;
		private  Vector3  _pointTo;

		/// <summary>
		/// Identity given to the geometry node that CreateCursor3D creates. A reused node keeps
		/// whatever GUID it already has.
		/// </summary>
		private  System.Guid  _geometryNodeGUID0;	// スナップ用
		#endregion


		#region コンストラクタ

		/// <summary>
		/// Runs Initialize so the endpoints start as null and Draw returns early until the tool
		/// supplies a start point.
		/// </summary>
		public WallCursor(Tool Tool) : base(Tool)
		{
			Initialize();
		}
		#endregion

		#region 各種メソッド


		/// <summary>
		/// Clears the cached endpoints and draws a fresh GUID. The new GUID only reaches nodes
		/// created after this call, because a node already held in Cursor3D is reused as it is.
		/// </summary>
		public void Initialize()
		{
			_pointFrom = null;
			_pointTo = null;

			_geometryNodeGUID0 = System.Guid.NewGuid();	// スナップ用
		}
		#endregion

		//---------------------------------------------
		// 書類カーソル表示
		//---------------------------------------------
		private void	CreateCursor3D(WallTool  tool, Vector3  pointFrom, Vector3  pointTo){

			// スナップ用
			double  height		= pointFrom.z;
			// Makes the box reach from the cursor height to the top of the story. With StoryLevel
			// 0, StoryHeight 3000 and z 500, layerVolume is 2500 and the top lands at 3000.
			double  layerVolume = tool.StoryLevel + tool.StoryHeight - height;

			IGeometryNode geometryNode;
			// The existing node is reused and its old geometry is cleared. If Cursor3D holds
			// something that is not an IGeometryNode, nothing is built.
			if(Cursor3D==null)
			{
				geometryNode = SceneManager.CreateGeometryNode();
				geometryNode.GUID	=_geometryNodeGUID0;
			}else{
				geometryNode = Cursor3D as IGeometryNode;
				if(geometryNode == null){	return;}
				geometryNode.ClearGeometry();
			}

			// A zero-length wall has no direction to normalize, so the 3D cursor is dropped. The
			// cleared node is released, and the next call creates a new one.
			if(pointFrom.NearEqual(pointTo))
			{
				Cursor3D = null;
				return;
			}

			// Every vertex gets this same zero texture coordinate.
			Vector2 texelCoordinate		= new Vector2();
			Vector2 xyMenFrom			= new Vector2(pointFrom);
			Vector2 xyMenTo				= new Vector2(pointTo);
			// wp1 and wp3 lie half a thickness to one side of the from and to points, and wp2 and
			// wp4 lie the same distance to the other side. With thickness 200, each corner sits
			// 100 off the line, so the footprint is a 200-wide rectangle centred on it.
			Vector2 normalVectorWallMen	= xyMenTo.SubtractNormalized(xyMenFrom);
			Vector2 perpendicular		= normalVectorWallMen.Perpendiculared();
			Vector2 perpendicularRight	= normalVectorWallMen.PerpendicularedRight();
			Vector2 wp1 = xyMenFrom.AddedToPoint(tool.WallProps.Thickness/2, perpendicular);
			Vector2 wp2 = xyMenFrom.AddedToPoint(tool.WallProps.Thickness/2, perpendicularRight);
			Vector2 wp3 = xyMenTo.AddedToPoint(tool.WallProps.Thickness/2, perpendicular);
			Vector2 wp4 = xyMenTo.AddedToPoint(tool.WallProps.Thickness/2, perpendicularRight);

			// Six quads are built, each as four AddVertex calls closed by AddFace: the from end
			// (wp2–wp1), one long side (wp4–wp2), the to end (wp3–wp4), the other long side
			// (wp1–wp3), the bottom, then the top.
			geometryNode.AddVertex(wp2.x, wp2.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp2.x, wp2.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp1.x, wp1.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp1.x, wp1.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddFace();
			geometryNode.AddVertex(wp4.x, wp4.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp4.x, wp4.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp2.x, wp2.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp2.x, wp2.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddFace();
			geometryNode.AddVertex(wp3.x, wp3.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp3.x, wp3.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp4.x, wp4.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp4.x, wp4.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddFace();
			geometryNode.AddVertex(wp1.x, wp1.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp1.x, wp1.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp3.x, wp3.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp3.x, wp3.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddFace();
			geometryNode.AddVertex(wp2.x, wp2.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp1.x, wp1.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp3.x, wp3.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp4.x, wp4.y,  height,					texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddFace();
			geometryNode.AddVertex(wp2.x, wp2.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp4.x, wp4.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp3.x, wp3.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddVertex(wp1.x, wp1.y,  height+layerVolume,		texelCoordinate.x, texelCoordinate.y);
			geometryNode.AddFace();

			// Assigning here also stores a node created above, so the next call takes the reuse
			// branch.
			Cursor3D = geometryNode;


		}

		//---------------------------------------------
		// 描画
		//---------------------------------------------
		public override void Draw(System.Drawing.Graphics graphics, IViewMapGeo viewMap, Vector3 point)
		{
			// Any tool other than a WallTool draws nothing.
			WallTool tool = Tool as WallTool;
			if (tool == null)
			{
				return;
			}


			// ガイドラインが作られて，平行ツールを使っているとき
			if (tool.Parallel && tool.Count == 0 && tool.InputDirection == null)
			{
				// In parallel mode, before any point or direction exists, the first snap line is
				// drawn as a red reference line, but only in the view where the tool started. The
				// wall box is not reached in this case, because the Count check below returns.
				ViewMap2D viewMap2D = viewMap as ViewMap2D;
				if (viewMap2D == null || viewMap2D.ViewForm == null)
				{
					return;
				}

				// 平行カーソルの長さは全域を対象とするため，画面のサイズを使って計算する
				Rectangle screenRect = viewMap2D.ViewForm.ClientRectangle;
				// The length is the screen diagonal in view coordinates. The line extends that far
				// both ways from p1, so it crosses the whole view whenever p1 is on screen.
				Vector2 screenTopLeft = viewMap2D.DCtoViewManC(new Point(screenRect.Left, screenRect.Top));
				Vector2 screenBottomRight = viewMap2D.DCtoViewManC(new Point(screenRect.Right, screenRect.Bottom));
				double len = screenTopLeft.GetDistanceTo(screenBottomRight);

				if (tool.SnapInfo != null && tool.SnapInfo.Count > 0 && tool.SnapInfo[0].SnapLine != null
					&& viewMap == tool.StartViewMap)
				{
					// 参照線
					Vector2 p1 = new Vector2((tool.SnapInfo)[0].SnapLine.p1);
					Vector2 p2 = new Vector2((tool.SnapInfo)[0].SnapLine.p2);
					Vector2 nv = p2.SubtractNormalized(p1);

					Vector2 d1 = p1.AddedToPoint(len, nv);
					Vector2 d2 = p1.AddedToPoint(len, nv.Inverted());
					Point pp1 = viewMap2D.ViewManCtoDC(d1);
					Point pp2 = viewMap2D.ViewManCtoDC(d2);
					using (Cursor.GdiXorDrawing xorDrawing = new Cursor.GdiXorDrawing(graphics, 1, Cursor.GdiXorDrawing.RGB(255, 0, 0)))
					{
						xorDrawing.DrawLine(pp1, pp2);
					}
				}
			}

			// ##2007.09.07　平行ツール開始前は終了
			if (tool.Parallel)
			{
				// Parallel mode may go on with no points only once a distance has been set. Every
				// other mode needs at least one point.
				if (tool.Count <= 0 && !tool.DistanceSet)
				{
					return;
				}
			}
			else
			{
				if (tool.Count <= 0)
				{
					return;
				}
			}


			// The 2D box uses the full StoryHeight measured up from the cursor's z. CreateCursor3D
			// instead stops the box at the top of the story.
			double hthickness = tool.WallProps.Thickness / 2;
			double height = point.z;
			double layerVolume = tool.StoryHeight;

			// Without a start point, _pointFrom and _pointTo keep their earlier values.
			if (tool.StartPoint != null)
			{
				_pointFrom = new Vector3(tool.StartPoint);
				_pointTo = new Vector3(point);
			}

			// ##2007.09.07　以下平行も対応
			if (tool.Parallel && tool.InputDirection != null)
			{
				// Parallel input works in view-manager coordinates, which only a ViewMap2D
				// provides.
				ViewMap2D viewMap2D = viewMap as ViewMap2D;
				if (viewMap2D == null)
				{
					return;
				}
				ViewMan2D viewMan2D = viewMap2D.ViewMan2D;


				// 始点がまだなくて，距離が指定されていれば，
				if (tool.StartPoint == null && tool.DistanceSet)
				{
					// 平行カーソルの長さは全域を対象とするため，画面のサイズを使って計算する
					Rectangle screenRect = viewMap2D.ViewForm.ClientRectangle;
					// Before a start point exists, the reference line is drawn across the screen
					// and a snap mark is placed where it meets the line through the cursor
					// perpendicular to InputDirection. When they meet, the method returns without
					// drawing the wall box.
					Vector2 screenTopLeft = viewMap2D.DCtoViewManC(new Point(screenRect.Left, screenRect.Top));
					Vector2 screenBottomRight = viewMap2D.DCtoViewManC(new Point(screenRect.Right, screenRect.Bottom));
					double len = screenTopLeft.GetDistanceTo(screenBottomRight);

					// 参照線
					Vector2 p1 = new Vector2(tool.SnapLine.p1);
					Vector2 p2 = new Vector2(tool.SnapLine.p2);
					Vector2 nv = p2.SubtractNormalized(p1);

					Vector2 l1 = p1.AddedToPoint(len, nv);
					Vector2 l2 = p1.AddedToPoint(len, nv.Inverted());
					Point pp1 = viewMap2D.ViewManCtoDC(l1);
					Point pp2 = viewMap2D.ViewManCtoDC(l2);
					using (Cursor.GdiXorDrawing xorDrawing = new Cursor.GdiXorDrawing(graphics, 1, Cursor.GdiXorDrawing.RGB(255, 0, 0)))
					{
						xorDrawing.DrawLine(pp1, pp2);
					}

					// カーソル
					Vector2 start = new Vector2(viewMan2D.WCtoViewManC(point));
					Vector2 end = start.AddedToPoint(10, tool.InputDirection.Perpendiculared());
					// カーソル線と参照線の交差箇所にスナップ線を表示する
					Intersection2.LineIntersectionResult snapIp = Intersection2.IntersectionTwoLines(new Line2(start, end), tool.SnapLine);
					if (snapIp.Hit)
					{
						Point snapPoint = viewMap2D.ViewManCtoDC(snapIp.IntersectionPoint);
						DrawSnapLine(graphics, snapPoint);
						return;
					}
				}

				// With no start point nothing more can be drawn, so the method returns whether or
				// not a snap mark was drawn.
				if (tool.StartPoint == null)
				{
					return;
				}

				_pointFrom = new Vector3(tool.StartPoint);
				_pointTo = new Vector3(point);

				// 始点からの距離を求める
				Vector2 d = new Vector2(viewMan2D.WCtoViewManC(tool.StartPoint));
				Vector2 c = new Vector2(viewMan2D.WCtoViewManC(point));
				Vector2 d1 = d.AddedToPoint(10, tool.InputDirection);
				Vector2 c1 = c.AddedToPoint(10, tool.InputDirection.Perpendiculared());
				// カーソル線と参照線の交差箇所が終点となる
				Intersection2.LineIntersectionResult ip = Intersection2.IntersectionTwoLines(d, d1, c, c1);
				if (ip.Hit)
				{
					// If the lines do not meet, the raw start and cursor points set just above are
					// used instead.
					_pointFrom = viewMan2D.ViewManCtoWC(new Vector3(d));
					_pointTo = viewMan2D.ViewManCtoWC(new Vector3(ip.IntersectionPoint));
				}
			}

			// This also returns when _pointFrom is still null from Initialize.
			if (_pointFrom == null || _pointFrom.NearEqual(_pointTo))
			{
				return;
			}


			Vector2 xyMenFrom = new Vector2(_pointFrom);
			Vector2 xyMenTo = new Vector2(_pointTo);
			// Axis keeps the centre line as it is. Left and Right move both endpoints half a
			// thickness sideways, so the input line becomes one face of the wall. With thickness
			// 200, the shift is 100.
			switch (tool.Mode)
			{
				case WallTool.InputMode.Axis:
					break;

				case WallTool.InputMode.Left:
					// 壁心から壁厚のオフセット値を加算する
					Vector2 leftOffset = xyMenTo.Subtracted(xyMenFrom).Normalized().PerpendicularedRight();
					xyMenFrom.AddToPoint(hthickness, leftOffset);
					xyMenTo.AddToPoint(hthickness, leftOffset);
					break;

				case WallTool.InputMode.Right:
					// 壁心から壁厚のオフセット値を加算する
					Vector2 rightOffset = xyMenTo.Subtracted(xyMenFrom).Normalized().Perpendiculared();
					xyMenFrom.AddToPoint(hthickness, rightOffset);
					xyMenTo.AddToPoint(hthickness, rightOffset);
					break;
			}

			// スナップ情報用
			_pointFrom.x = xyMenFrom.x;
			_pointFrom.y = xyMenFrom.y;
			_pointTo.x = xyMenTo.x;
			_pointTo.y = xyMenTo.y;

			// The corners are built the same way as in CreateCursor3D, but from the offset line.
			Vector2 normalVectorWallMen = xyMenTo.SubtractNormalized(xyMenFrom);
			Vector2 perpendicular = normalVectorWallMen.Perpendiculared();
			Vector2 perpendicularRight = normalVectorWallMen.PerpendicularedRight();
			Vector2 wp1 = xyMenFrom.AddedToPoint(hthickness, perpendicular);
			Vector2 wp2 = xyMenFrom.AddedToPoint(hthickness, perpendicularRight);
			Vector2 wp3 = xyMenTo.AddedToPoint(hthickness, perpendicular);
			Vector2 wp4 = xyMenTo.AddedToPoint(hthickness, perpendicularRight);


			// The outline is rebuilt from scratch on every Draw as six quads: four sides, the base
			// face and the top face.
			Lines3D.Clear();

			Poly3  poly3;

			poly3 = new Poly3();
			poly3.Points.Add(new Vector3(wp2.x, wp2.y, height));
			poly3.Points.Add(new Vector3(wp2.x, wp2.y, height+layerVolume));
			poly3.Points.Add(new Vector3(wp1.x, wp1.y, height+layerVolume));
			poly3.Points.Add(new Vector3(wp1.x, wp1.y, height));
			Lines3DAddPoly(poly3);

			poly3 = new Poly3();
			poly3.Points.Add(new Vector3(wp4.x, wp4.y, height));
			poly3.Points.Add(new Vector3(wp4.x, wp4.y, height+layerVolume));
			poly3.Points.Add(new Vector3(wp2.x, wp2.y, height+layerVolume));
			poly3.Points.Add(new Vector3(wp2.x, wp2.y, height));
			Lines3DAddPoly(poly3);

			poly3 = new Poly3();
			poly3.Points.Add(new Vector3(wp3.x, wp3.y, height));
			poly3.Points.Add(new Vector3(wp3.x, wp3.y, height+layerVolume));
			poly3.Points.Add(new Vector3(wp4.x, wp4.y, height+layerVolume));
			poly3.Points.Add(new Vector3(wp4.x, wp4.y, height));
			Lines3DAddPoly(poly3);

			poly3 = new Poly3();
			poly3.Points.Add(new Vector3(wp1.x, wp1.y, height));
			poly3.Points.Add(new Vector3(wp1.x, wp1.y, height+layerVolume));
			poly3.Points.Add(new Vector3(wp3.x, wp3.y, height+layerVolume));
			poly3.Points.Add(new Vector3(wp3.x, wp3.y, height));
			Lines3DAddPoly(poly3);

			poly3 = new Poly3();	// 基準面
			poly3.Points.Add(new Vector3(wp2.x, wp2.y, height));
			poly3.Points.Add(new Vector3(wp1.x, wp1.y, height));
			poly3.Points.Add(new Vector3(wp3.x, wp3.y, height));
			poly3.Points.Add(new Vector3(wp4.x, wp4.y, height));
			Lines3DAddPoly(poly3);

			poly3 = new Poly3();	// ##2007.09.07　上面を追加
			poly3.Points.Add(new Vector3(wp2.x, wp2.y, height + layerVolume));
			poly3.Points.Add(new Vector3(wp4.x, wp4.y, height + layerVolume));
			poly3.Points.Add(new Vector3(wp3.x, wp3.y, height + layerVolume));
			poly3.Points.Add(new Vector3(wp1.x, wp1.y, height + layerVolume));
			Lines3DAddPoly(poly3);


			// 始点はベースクラスで使わないので適当に指定
			base.Draw(graphics, viewMap, new Vector3());
		}


		//---------------------------------------------
		public override void Draw3D(IViewMapGeo viewMap, Vector3 point)
		{
			// The 3D cursor needs at least one placed point.
			WallTool tool = Tool as WallTool;
			if (tool == null || tool.Count <= 0)
			{
				return;
			}

			// Both endpoints take the cursor's z, so the 3D box starts at the cursor height.
			Vector2 xyMenFrom = new Vector2(tool.StartPoint);
			Vector2 xyMenTo = new Vector2(point);
			switch (tool.Mode)
			{
				case WallTool.InputMode.Axis:
					CreateCursor3D(tool,
						new Vector3(xyMenFrom.x, xyMenFrom.y, point.z),
						new Vector3(xyMenTo.x, xyMenTo.y, point.z));
					break;

				case WallTool.InputMode.Left:
					// 壁心から壁厚のオフセット値を加算する
					Vector2 leftOffset = xyMenTo.Subtracted(xyMenFrom).Normalized().PerpendicularedRight();
					xyMenFrom.AddToPoint(tool.WallProps.Thickness / 2, leftOffset);
					xyMenTo.AddToPoint(tool.WallProps.Thickness / 2, leftOffset);
					CreateCursor3D(tool,
						new Vector3(xyMenFrom.x, xyMenFrom.y, point.z),
						new Vector3(xyMenTo.x, xyMenTo.y, point.z));
					break;

				case WallTool.InputMode.Right:
					// 壁心から壁厚のオフセット値を加算する
					Vector2 rightOffset = xyMenTo.Subtracted(xyMenFrom).Normalized().Perpendiculared();
					xyMenFrom.AddToPoint(tool.WallProps.Thickness / 2, rightOffset);
					xyMenTo.AddToPoint(tool.WallProps.Thickness / 2, rightOffset);
					CreateCursor3D(tool,
						new Vector3(xyMenFrom.x, xyMenFrom.y, point.z),
						new Vector3(xyMenTo.x, xyMenTo.y, point.z));
					break;
			}
			// CreateCursor3D leaves Cursor3D null for a zero-length wall. In that case the base
			// class is skipped.
			if (Cursor3D != null)
			{
				Vector3 worldPosition = Cursor3D.GetWorldPosition();
				// The node's world position is used with its z replaced by the cursor height.
				worldPosition.z = point.z;
				base.Draw3D(viewMap, worldPosition);
			}
		}
	}

}
