using System;
using System.Drawing;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// The 3D measure of one segment of a path object (a path, a fence, a railing), shown in a
	/// 3D view while the segment is highlighted: the measure line with a mark standing across it
	/// at each end and the length at its middle. A click on a mark lets the object edit the length
	/// (<see cref="IMeasure3DProvider.OnMeasure3DClicked"/>): the start mark from the start
	/// (<see cref="MeasurePosition.Start"/>), the end mark from the end
	/// (<see cref="MeasurePosition.EndToStart"/>), the middle mark that of the segment
	/// (<see cref="MeasurePosition.OnSegment"/>). One measure is shown at a time.
	/// </summary>
	public class Measure3D
	{
		/// <summary>
		/// The length of the marks (world units).
		/// </summary>
		private const double MarkSize = 0.1;

		private IMeasure3DProvider parentProvider;
		private IGroupNode measureVisuObject;
		private ISceneNode startMark;
		private ISceneNode endMark;
		private ISceneNode middleMark;
		private ViewMap3D viewMap;

		/// <summary>
		/// The object whose measure is shown (null when none is).
		/// </summary>
		public IMeasure3DProvider ParentProvider
		{
			get { return this.parentProvider; }
		}

		/// <summary>
		/// The scene node of the shown measure (null when none is).
		/// </summary>
		public ISceneNode MeasureVisuObject
		{
			get { return this.measureVisuObject; }
		}

		/// <summary>
		/// Shows the measure of the line in the view (the one shown before is hidden). The marks
		/// stand across the line in its vertical plane: the line runs in the horizontal angle
		/// <paramref name="horiAngle"/> with the slope <paramref name="vertAngle"/> (radians; the
		/// slope rises from p1 to p2 when p2 is higher).
		/// </summary>
		public void Draw3DMeasureObject(Line3 line, IMeasure3DProvider provider, double horiAngle, double vertAngle, ViewMap3D viewMap)
		{
			this.HideMeasureObject();
			if (line == null || provider == null || viewMap == null)
			{
				return;
			}

			double slope = line.p2.z < line.p1.z ? -Math.Abs(vertAngle) : Math.Abs(vertAngle);
			Vector3 direction = new Vector3(Math.Cos(horiAngle) * Math.Cos(slope), Math.Sin(horiAngle) * Math.Cos(slope), Math.Sin(slope));
			Vector3 up = new Vector3(-Math.Cos(horiAngle) * Math.Sin(slope), -Math.Sin(horiAngle) * Math.Sin(slope), Math.Cos(slope));
			Vector3 middle = new Vector3((line.p1.x + line.p2.x) / 2.0, (line.p1.y + line.p2.y) / 2.0, (line.p1.z + line.p2.z) / 2.0);
			Color4 color = new Color4(Color.Black);

			this.measureVisuObject = SceneManager.CreateGroupNode();
			this.AddLine(line.p1, line.p2, color);
			this.AddLine(line.p1 - MarkSize * up, line.p1 + MarkSize * up, color);
			this.AddLine(line.p2 - MarkSize * up, line.p2 + MarkSize * up, color);
			this.startMark = this.AddMark(line.p1, direction, up);
			this.endMark = this.AddMark(line.p2, direction, up);
			this.middleMark = this.AddMark(middle, direction, up);

			ISceneNode textNode = SceneManager.CreateGroupNode();
			textNode.Parent = this.measureVisuObject;
			textNode.TransformControl.MoveTo(middle + MarkSize * up);
			Text3DData text = new Text3DData(FormatLength(line.Length), SystemFonts.DefaultFont, Color.Black, false, Text3DData.defaultWorldHeight);
			textNode.TextData.Add(text);

			this.parentProvider = provider;
			this.viewMap = viewMap;
			viewMap.SceneGraph.AddObject(this.measureVisuObject);
			viewMap.UpdateView(ViewUpdateReason.InvalidateView, viewMap);
		}

		/// <summary>
		/// Takes the shown measure out of its view.
		/// </summary>
		public void HideMeasureObject()
		{
			if (this.measureVisuObject != null && this.viewMap != null)
			{
				this.viewMap.SceneGraph.RemoveObject(this.measureVisuObject);
				this.viewMap.UpdateView(ViewUpdateReason.InvalidateView, this.viewMap);
			}
			this.measureVisuObject = null;
			this.startMark = null;
			this.endMark = null;
			this.middleMark = null;
			this.parentProvider = null;
			this.viewMap = null;
		}

		/// <summary>
		/// Called with the node a click in a 3D view hit: a mark of the shown measure lets its
		/// object edit the length. False when the node is no mark.
		/// </summary>
		public bool OnNodeClicked(ISceneNode node)
		{
			if (node == null || this.parentProvider == null)
			{
				return false;
			}
			MeasurePosition position;
			if (node == this.startMark)
			{
				position = MeasurePosition.Start;
			}
			else if (node == this.endMark)
			{
				position = MeasurePosition.EndToStart;
			}
			else if (node == this.middleMark)
			{
				position = MeasurePosition.OnSegment;
			}
			else
			{
				return false;
			}
			this.parentProvider.OnMeasure3DClicked(position);
			return true;
		}

		private void AddLine(Vector3 p1, Vector3 p2, Color4 color)
		{
			ColoredLine3 coloredLine = new ColoredLine3();
			coloredLine.Color = color;
			coloredLine.Line.p1.CopyValuesFrom(p1);
			coloredLine.Line.p2.CopyValuesFrom(p2);
			coloredLine.Endless = false;
			coloredLine.ParentNode = this.measureVisuObject;
			this.measureVisuObject.Lines3D.Add(coloredLine);
		}

		/// <summary>
		/// A small square around the point in the plane of the line and its marks (the part of the
		/// measure a click hits).
		/// </summary>
		private ISceneNode AddMark(Vector3 point, Vector3 direction, Vector3 up)
		{
			double half = MarkSize / 2.0;
			Poly3 square = new Poly3();
			square.Points.Add(point - half * direction - half * up);
			square.Points.Add(point + half * direction - half * up);
			square.Points.Add(point + half * direction + half * up);
			square.Points.Add(point - half * direction + half * up);
			square.Closed = true;

			IGeometryNode mark = SceneManager.CreateGeometryNode();
			mark.Parent = this.measureVisuObject;
			mark.Material = SceneManager.CreateBaseMaterial();
			mark.Material.BaseColor.Set(1, 0, 0);
			mark.Material.TwoSided = true;
			mark.AddPolygon(square);
			return mark;
		}

		/// <summary>
		/// The length as the single measures write it.
		/// </summary>
		private static string FormatLength(double length)
		{
			MeasureProperties props = Application.BaseProps.FindBaseProperties(typeof(BMeasure), (int)MeasureType.Single) as MeasureProperties;
			return props != null ? props.GetFormatedText(length) : Util.Round(length, 3).ToString();
		}
	}
}
