using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Guides
{
	/// <summary>
	/// The guide commands of the main window: each how button starts the guide tool
	/// (<see cref="ToolGuide"/>) in its way of drawing, for the guide family (the button the guides
	/// were chosen under, e.g. "GuideLine", "GuideRange", "GuideRect"); the right clicks open the
	/// guide properties that new guides take.
	/// Lines: 1 two points, 2 along x, 3 along y, 4 parallel, 5 perpendicular, 6 angle bisector,
	/// 7 perpendicular bisector, 8 cross, 9 chain (several guides). Rectangle: 1 two corners.
	/// Circles: 1 centre and point, 2 diameter, 3 three points, 4 inscribed in three points,
	/// 5 concentric, 6 centre and a distance. Ellipses: 1 centre and axes, 2 in a rectangle,
	/// 3 axis ends. Guides in space: 1 two points, 2-4 along x/y/z, 5 parallel, 6 perpendicular,
	/// 7 plane normal, 8 angle bisector, 9 perpendicular bisector, 10 cross, 11 axes, 12 chain.
	/// </summary>
	public static class Guides
	{
		private static void StartTool(IView activeView, ToolGuide.GuideHow how, string guideFamily)
		{
			if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
			{
				return;
			}
			activeView.Document.ToolStack.Push(new ToolGuide(activeView.Document, activeView.ActiveFoil, how, guideFamily), true);
		}

		public static void OnGuideHow1Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.TwoPoints, guideFamily); }
		public static void OnGuideHow2Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Horizontal, guideFamily); }
		public static void OnGuideHow3Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Vertical, guideFamily); }
		public static void OnGuideHow4Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Parallel, guideFamily); }
		public static void OnGuideHow5Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Perpendicular, guideFamily); }
		public static void OnGuideHow6Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.AngleBisector, guideFamily); }
		public static void OnGuideHow7Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.MidPerpendicular, guideFamily); }
		public static void OnGuideHow8Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Cross, guideFamily); }
		public static void OnGuideHow9Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Chain, guideFamily); }

		public static void OnGuideRectHow1Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Rectangle, guideFamily); }

		public static void OnGuideCircleHow1Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.CircleCenterPoint, guideFamily); }
		public static void OnGuideCircleHow2Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.CircleDiameter, guideFamily); }
		public static void OnGuideCircleHow3Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.CircleThreePoints, guideFamily); }
		public static void OnGuideCircleHow4Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.CircleInscribed, guideFamily); }
		public static void OnGuideCircleHow5Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.CircleConcentric, guideFamily); }
		public static void OnGuideCircleHow6Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.CircleCenterDistance, guideFamily); }

		public static void OnGuideEllipseHow1Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.EllipseCenterAxes, guideFamily); }
		public static void OnGuideEllipseHow2Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.EllipseInRectangle, guideFamily); }
		public static void OnGuideEllipseHow3Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.EllipseAxisEnds, guideFamily); }

		public static void OnGuideGuide3DHow1Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DTwoPoints, guideFamily); }
		public static void OnGuideGuide3DHow2Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DAlongX, guideFamily); }
		public static void OnGuideGuide3DHow3Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DAlongY, guideFamily); }
		public static void OnGuideGuide3DHow4Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DAlongZ, guideFamily); }
		public static void OnGuideGuide3DHow5Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DParallel, guideFamily); }
		public static void OnGuideGuide3DHow6Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DPerpendicular, guideFamily); }
		public static void OnGuideGuide3DHow7Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DNormal, guideFamily); }
		public static void OnGuideGuide3DHow8Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DAngleBisector, guideFamily); }
		public static void OnGuideGuide3DHow9Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DMidPerpendicular, guideFamily); }
		public static void OnGuideGuide3DHow10Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DCross, guideFamily); }
		public static void OnGuideGuide3DHow11Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DAxes, guideFamily); }
		public static void OnGuideGuide3DHow12Click(IView activeView, string guideFamily) { StartTool(activeView, ToolGuide.GuideHow.Line3DChain, guideFamily); }

		/// <summary>
		/// The guide properties of every guide family (key: the chosen guide button).
		/// </summary>
		public static void OnGuidesRightClick(IView activeView, string key)
		{
			ShowProperties();
		}

		public static void OnGuidesHowRightClick(IView activeView, string howKey, string guideFamily)
		{
			ShowProperties();
		}

		/// <summary>
		/// Edits the registered guide properties, which the guide tool copies into new guides.
		/// </summary>
		private static void ShowProperties()
		{
			try
			{
				GuideProperties props = Application.BaseProps.FindBaseProperties(typeof(BGuide), 0) as GuideProperties;
				if (props == null)
				{
					return;
				}
				props.ShowDialog();
			}
			catch (System.Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Debug);
			}
		}
	}
}
