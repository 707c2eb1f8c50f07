using System;
using System.Collections.Generic;
using Torvolio.CyCore.Cursors;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool that lets the user choose one document object: the object of the detection kinds
	/// under the cursor (found by its <see cref="ToolConstraintChooseObject"/>) is the current
	/// object, outlined by the cursor; a click on it ends the tool with <see cref="Tool.Result.Object"/>
	/// and the object as <see cref="Tool.ResultingObject"/>, which the tool below receives. It runs
	/// on top of the running tool (nestable).
	/// </summary>
	public class ToolChooseObject : Tool, IChooseObjectTool
	{
		protected ObjectDetectionArgs detectionArgs;
		protected BaseObject currentObject;

		private readonly bool selectChosenObject;
		private readonly Dictionary<IViewMapGeo, Line3List> viewMapLines = new Dictionary<IViewMapGeo, Line3List>();

		public ToolChooseObject(Document doc, BFoil foil, string undoText)
			: this(doc, foil, undoText, false)
		{
		}

		/// <summary>
		/// With selectChosenObject the chosen object also becomes the document's selection.
		/// </summary>
		public ToolChooseObject(Document doc, BFoil foil, string undoText, bool selectChosenObject)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable)
		{
			this.selectChosenObject = selectChosenObject;
			this.detectionArgs = new ObjectDetectionArgs();
			this.cursor = new CursorChooseObject(this);
			this.ToolConstraintStack.Push(new ToolConstraintChooseObject());
		}

		/// <summary>
		/// What the tool looks for under the cursor.
		/// </summary>
		public ObjectDetectionArgs DetectionArgs
		{
			get { return this.detectionArgs; }
		}

		/// <summary>
		/// The object under the cursor (or chosen); setting another one outlines it.
		/// </summary>
		public BaseObject CurrentObject
		{
			get { return this.currentObject; }
			set
			{
				if (ReferenceEquals(this.currentObject, value))
				{
					return;
				}

				this.currentObject = value;
				this.OnCurrentObjectChanged();
			}
		}

		/// <summary>
		/// The outline lines of the current object, per view map the cursor was drawn in.
		/// </summary>
		public Dictionary<IViewMapGeo, Line3List> ViewMapLines
		{
			get { return this.viewMapLines; }
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);

			if (this.currentObject == null)
			{
				return Result.GoOn;
			}

			this.resultingObject = this.currentObject;
			if (this.selectChosenObject)
			{
				SelectionList selection = new SelectionList();
				selection.Add(new Selection(this.currentObject));
				this.document.SelectObjects(selection, true);
			}

			return Result.Object;
		}

		public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
		{
			this.CreateCursorLines3D(viewMap);
		}

		public override void OnDeactivate(Result result)
		{
			base.OnDeactivate(result);
			this.viewMapLines.Clear();
			this.UpdateAllViews(ViewUpdateReason.ClearCursor);
		}

		/// <summary>
		/// Called when another object (or none) came under the cursor.
		/// </summary>
		protected virtual void OnCurrentObjectChanged()
		{
			this.SetStatusbarText();
			this.UpdateAllViews(ViewUpdateReason.ReplaceCursor);
		}

		/// <summary>
		/// Makes the cursor lines for the view map: the edges of the current object's bounding box.
		/// </summary>
		protected virtual void CreateCursorLines3D(IViewMapGeo viewMap)
		{
			if (this.cursor == null)
			{
				return;
			}

			this.cursor.Lines3DClear();
			Line3List lines = new Line3List();
			BConstructionalElement element = this.currentObject as BConstructionalElement;
			IBounds bounds = element != null ? element.GetBounds() : null;
			if (bounds != null && !bounds.Empty)
			{
				Vector3 min = bounds.BoxMin;
				Vector3 max = bounds.BoxMax;
				Vector3[] c = new Vector3[8];
				for (int i = 0; i < 8; i++)
				{
					c[i] = new Vector3((i & 1) == 0 ? min.x : max.x, (i & 2) == 0 ? min.y : max.y, (i & 4) == 0 ? min.z : max.z);
				}

				int[,] edges = { { 0, 1 }, { 1, 3 }, { 3, 2 }, { 2, 0 }, { 4, 5 }, { 5, 7 }, { 7, 6 }, { 6, 4 }, { 0, 4 }, { 1, 5 }, { 2, 6 }, { 3, 7 } };
				for (int e = 0; e < edges.GetLength(0); e++)
				{
					Line3 line = new Line3(c[edges[e, 0]], c[edges[e, 1]]);
					lines.Add(line);
					this.cursor.Lines3DAddLine(line);
				}
			}

			if (viewMap != null)
			{
				this.viewMapLines[viewMap] = lines;
			}
		}
	}
}
