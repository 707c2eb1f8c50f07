using System;
using Torvolio.CyCore.Cursors;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool that takes two points: the first is kept as startPoint, the second ends the tool.
	/// </summary>
	public class ToolTwoPoints : Tool
	{
		/// <summary>
		/// The number of points taken so far.
		/// </summary>
		protected int count;
		protected Vector3 startPoint;
		protected Vector3List points;
		/// <summary>
		/// With freezeInput set the tool takes no points (it only shows its cursor).
		/// </summary>
		protected bool freezeInput;

		public ToolTwoPoints(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode)
			: this(doc, foil, undoText, cursor, exclusiveMode, false)
		{
		}

		public ToolTwoPoints(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, bool freezeInput)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
			this.count = 0;
			this.startPoint = new Vector3();
			this.points = new Vector3List();
			this.freezeInput = freezeInput;
		}

		public int Count
		{
			get { return this.count; }
		}

		public Vector3 StartPoint
		{
			get { return this.startPoint; }
		}

		/// <summary>
		/// The step of the input: the number of points given so far.
		/// </summary>
		public int State
		{
			get { return this.count; }
		}

		public Vector3List Points
		{
			get { return this.points; }
		}

		public override Result MouseDownResult()
		{
			return this.count >= 2 ? Result.Done : Result.GoOn;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			if (this.freezeInput)
			{
				return Result.GoOn;
			}

			base.TransferPoint(point);
			this.count++;
			if (this.count == 1)
			{
				this.startPoint = new Vector3(this.lastTransferPoint);
			}

			this.points.Add(new Vector3(this.lastTransferPoint));
			return this.MouseDownResult();
		}
	}
}
