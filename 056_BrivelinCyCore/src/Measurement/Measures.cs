using System;
using Torvolio.CyCore.Measuring;
using Torvolio.CyCore.Tools;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// The measure commands of the main window. The how buttons start the measure tool
	/// (<see cref="MeasureTool"/>) for the measure family they were chosen under:
	/// "SingleMeasurement": 1 aligned to its two points, 2 along x, 3 along y, 4 and 5 only measure
	/// (the measuring tool of a distance and of a point from a line, no measure object);
	/// "MultiMeasurement": 1 through the objects along the line, 2 through picked points, 3 through
	/// picked points along x; "CumulativeMeasurement": 1 along the line, 2 through picked points;
	/// "HeightMeasurement1"/"HeightMeasurement2": 1 the height mark; "AngleMeasurement": 1 the
	/// measuring tool of an angle. The right clicks open the properties new measures of that kind take.
	/// </summary>
	public static partial class Measures
	{
		/// <summary>
		/// The measure type a how of a family starts; null for the hows that start no measure tool.
		/// </summary>
		private static MeasureType? GetMeasureType(string family, int how)
		{
			switch (family)
			{
				case "MultiMeasurement":
					return how == 1 ? MeasureType.MultiAuto : MeasureType.MultiNPoints;
				case "CumulativeMeasurement":
					return how == 1 ? MeasureType.CumulativeAuto : MeasureType.CumulativeNPoints;
				case "HeightMeasurement1":
				case "MeasurementHeight1":
					return MeasureType.Height1;
				case "HeightMeasurement2":
				case "MeasurementHeight2":
					return MeasureType.Height2;
				case "AngleMeasurement":
					return null;
				default:
					return how <= 3 ? MeasureType.Single : (MeasureType?)null;
			}
		}

		private static void StartTool(IView activeView, string family, int how)
		{
			if (activeView == null || !activeView.IsGraphicView || activeView.Document == null)
			{
				return;
			}
			MeasureType? type = GetMeasureType(family, how);
			if (type == null)
			{
				if (family == "AngleMeasurement")
				{
					Measuring.Measuring.OnMeasuringHow4Click(activeView);
				}
				else if (how == 4)
				{
					Measuring.Measuring.OnMeasuringHow1Click(activeView);
				}
				else
				{
					Measuring.Measuring.OnMeasuringHow2Click(activeView);
				}
				return;
			}

			string undoText = ResourceHelper.GetString("Measure");
			// two measured points and the position of the measure line
			int nPoints = 3;
			MeasureTool tool;
			if ((family == "SingleMeasurement" || family == null) && how == 2)
			{
				tool = new MeasureToolOriented(activeView.Document, activeView.ActiveFoil, undoText, nPoints, type.Value, MeasureToolOriented.Orientation.Horizontal);
			}
			else if ((family == "SingleMeasurement" || family == null) && how == 3)
			{
				tool = new MeasureToolOriented(activeView.Document, activeView.ActiveFoil, undoText, nPoints, type.Value, MeasureToolOriented.Orientation.Vertical);
			}
			else if (family == "MultiMeasurement" && how == 3)
			{
				tool = new MeasureToolOriented(activeView.Document, activeView.ActiveFoil, undoText, nPoints, type.Value, MeasureToolOriented.Orientation.Horizontal);
			}
			else
			{
				tool = new MeasureTool(activeView.Document, activeView.ActiveFoil, undoText, null, nPoints, type.Value);
			}
			activeView.Document.ToolStack.Push(tool, true);
		}

		public static void OnMeasureHow1Click(IView activeView, string family) { StartTool(activeView, family, 1); }
		public static void OnMeasureHow2Click(IView activeView, string family) { StartTool(activeView, family, 2); }
		public static void OnMeasureHow3Click(IView activeView, string family) { StartTool(activeView, family, 3); }
		public static void OnMeasureHow4Click(IView activeView, string family) { StartTool(activeView, family, 4); }
		public static void OnMeasureHow5Click(IView activeView, string family) { StartTool(activeView, family, 5); }

		public static void OnMeasureHow1RightClick(IView activeView, string family) { ShowProperties(family, 1); }
		public static void OnMeasureHow2RightClick(IView activeView, string family) { ShowProperties(family, 2); }
		public static void OnMeasureHow3RightClick(IView activeView, string family) { ShowProperties(family, 3); }

		/// <summary>
		/// The properties of the measure family of the button (e.g. "SingleMeasurement",
		/// "MeasurementHeight1").
		/// </summary>
		public static void OnMeasureRightClick(IView activeView, string key)
		{
			ShowProperties(key, 1);
		}

		/// <summary>
		/// The properties of the multi measures of walls (registered by the plug-in that makes them).
		/// </summary>
		public static void OnFullMeasurementRightClick(IView activeView, string family)
		{
			try
			{
				foreach (BaseProperties props in Application.BaseProps)
				{
					if (props is MeasureMultiProperties && props.SubType == (int)MeasureType.LinearMultiAEC
						&& props.BaseObjectType != null && props.BaseObjectType.IsSubclassOf(typeof(BMeasureMulti)))
					{
						props.ShowDialog();
						return;
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Debug);
			}
		}

		private static void ShowProperties(string family, int how)
		{
			try
			{
				MeasureType? type = GetMeasureType(family, how);
				if (type == null)
				{
					if (family == "AngleMeasurement")
					{
						Measuring.Measuring.OnMeasuringRightClick(null);
					}
					return;
				}
				BaseProperties props = Application.BaseProps.FindBaseProperties(typeof(BMeasure), (int)type.Value);
				if (props == null)
				{
					return;
				}
				props.ShowDialog();
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Debug);
			}
		}
	}
}
