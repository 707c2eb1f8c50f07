using System;
using Torvolio.CyCore.Cursors;
using Cursor = Torvolio.CyCore.Cursors.Cursor;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyCore.Tools
{
	/// <summary>
	/// A tool that takes a given number of points and is done with the last one.
	/// </summary>
	public class ToolNPoints : Tool
	{
		protected Vector3List points;
		protected int numberOfPoints;
		protected int count;

		public ToolNPoints(Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode, int numberOfPoints)
			: base(doc, foil, undoText, cursor, exclusiveMode)
		{
			this.points = new Vector3List();
			this.numberOfPoints = numberOfPoints;
		}

		/// <summary>
		/// The points taken so far.
		/// </summary>
		public Vector3List Points
		{
			get { return this.points; }
		}

		public int NumberOfPoints
		{
			get { return this.numberOfPoints; }
		}

		/// <summary>
		/// The number of points taken so far; a subclass that drops or resets points sets it
		/// itself (the tool is done once it reaches NumberOfPoints).
		/// </summary>
		public int Count
		{
			get { return this.count; }
			set { this.count = value; }
		}

		/// <summary>
		/// The first point taken; null before any.
		/// </summary>
		public Vector3 StartPoint
		{
			get { return this.points.Count > 0 ? this.points[0] : null; }
		}

		public override Result MouseDownResult()
		{
			return this.count >= this.numberOfPoints ? Result.Done : Result.GoOn;
		}

		protected override Result TransferPoint(Vector3 point)
		{
			base.TransferPoint(point);
			this.points.Add(new Vector3(this.lastTransferPoint));
			++this.count;
			return this.MouseDownResult();
		}
	}
}
