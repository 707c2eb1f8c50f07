using System;
using System.Windows.Forms;

using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Cursor = Torvolio.CyCore.Cursors.Cursor;

namespace Torvolio.CyCore.Measuring
{
	/// <summary>
	/// The tool that measures a distance between two points (<see cref="MeasuringType.Distance"/>)
	/// or the distance of a point from a line (<see cref="MeasuringType.LinePoint"/>: the first
	/// point snaps to a line, the measure starts at the foot of the perpendicular from the second
	/// point). Each measurement is shown as a measuring object in the view it was started in,
	/// which replaces the one before unless measurings are kept; the tool goes on measuring.
	/// </summary>
	public class MeasuringTool : ToolTwoPoints
	{
		private readonly MeasuringType type;
		private Line3 snapLine;
		private Vector3 direction;

		public MeasuringTool(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, MeasuringType type)
			: base(doc, foil, undoText, cursor ?? new CursorMeasuring(null), exclusiveMode)
		{
			this.type = type;
			if (this.cursor != null && this.cursor.Tool == null)
			{
				this.cursor.Tool = this;
			}
			// measuring points are not put onto the working plane
			this.restrictToWorkingPlane = false;
			Application.DocManager.DocumentWriting += new DocumentCancelEventHandler(this.DocManager_DocumentWriting);
		}

		public MeasuringType Type
		{
			get { return this.type; }
		}

		/// <summary>
		/// The point the measure starts at (moved onto the line for a line measure).
		/// </summary>
		public new Vector3 StartPoint
		{
			get { return this.startPoint; }
			set { this.startPoint = value; }
		}

		/// <summary>
		/// The line the first point snapped to (line measures); null when it snapped to none.
		/// </summary>
		public Line3 SnapLine
		{
			get { return this.snapLine; }
		}

		/// <summary>
		/// The direction across the snapped line (in plan) along which the second point is
		/// measured from it.
		/// </summary>
		public Vector3 Direction
		{
			get { return this.direction; }
		}

		private void DocManager_DocumentWriting(DocumentCancelEventArgs e)
		{
			Measuring.RemoveExistingMeasuring(this.document, this.startViewMap, this.foil);
		}

		/// <summary>
		/// The first click fixes the view the measurements belong to.
		/// </summary>
		public override Result OnMouseDown(object sender, MouseEventArgs e, IViewMapGeo viewMap)
		{
			if (this.Count == 0)
			{
				IViewMap activeViewMap = Application.ActiveViewMap;
				this.startViewMap = activeViewMap;
				return base.OnMouseDown(sender, e, activeViewMap as IViewMapGeo);
			}
			return base.OnMouseDown(sender, e, viewMap);
		}

		protected override Result TransferPoint(Vector3 point)
		{
			Result result = base.TransferPoint(point);
			if (this.Count == 1)
			{
				this.snapLine = null;
				this.direction = null;
				if (this.type == MeasuringType.LinePoint)
				{
					this.TakeSnapLine();
				}
			}
			else if (result == Result.Done)
			{
				this.CreateMeasuringObject(new Vector3(this.lastTransferPoint));
				this.count = 0;
				this.points.Clear();
				result = Result.GoOn;
			}
			return result;
		}

		/// <summary>
		/// The line the first point snapped to, and the direction across it.
		/// </summary>
		private void TakeSnapLine()
		{
			SnapInfo snapInfo = this.LastSnapInfo;
			if (snapInfo == null)
			{
				return;
			}
			foreach (SnapData snapData in snapInfo)
			{
				if (snapData != null && snapData.SnapLineWC != null)
				{
					Line3 line = snapData.SnapLineWC;
					Vector3 along = line.p2 - line.p1;
					along.z = 0.0;
					if (along.Length < Util.Epsilon)
					{
						continue;
					}
					along.Normalize();
					this.snapLine = new Line3(line.p1, line.p2);
					this.direction = new Vector3(-along.y, along.x, 0.0);
					return;
				}
			}
		}

		private void CreateMeasuringObject(Vector3 endPoint)
		{
			MeasuringProperties properties = (Application.BaseProps != null ?
				Application.BaseProps.FindBaseProperties(typeof(BMeasuring), 0) as MeasuringProperties : null)
				?? new MeasuringProperties();
			if (!properties.Permanent)
			{
				Measuring.RemoveExistingMeasuring(this.document, this.startViewMap, this.foil);
			}
			if (this.startViewMap is ViewMap2D)
			{
				BMeasuring measuring = new BMeasuring(this.document, true, new Vector3(this.startPoint), endPoint, this.type, properties);
				this.document.InsertExclusively(measuring, this.startViewMap, Document.UndoMode.None);
			}
		}

		public override void OnDeactivate(Result result)
		{
			Application.DocManager.DocumentWriting -= new DocumentCancelEventHandler(this.DocManager_DocumentWriting);
			Measuring.RemoveExistingMeasuring(this.document, this.startViewMap, this.foil);
			base.OnDeactivate(result);
		}
	}
}
