using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CyCore.Text;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// A multi measure: several chains of measured segments (<see cref="BMeasure"/>) stacked beside
	/// one measured line, kept and drawn as one object. Its chains are not inserted into the
	/// document themselves; a subclass builds them.
	/// </summary>
	[Serializable]
	public class BMeasureMulti : BaseObject
	{
		/// <summary>
		/// The chains, from the measured line outward.
		/// </summary>
		protected List<BMeasure> measures;

		[NonSerialized]
		private readonly List<BChildText> childTexts = new List<BChildText>();

		public BMeasureMulti(Document doc)
			: base(doc)
		{
			this.measures = new List<BMeasure>();
			this.drawingPriority = 12;
		}

		/// <summary>
		/// Copy: the chains are copied and belong to the copy.
		/// </summary>
		public BMeasureMulti(BMeasureMulti source)
			: base(source)
		{
			this.measures = new List<BMeasure>(source.measures.Count);
			foreach (BMeasure measure in source.measures)
			{
				BMeasure copy = new BMeasure(measure);
				copy.ParentMeasure = this;
				this.measures.Add(copy);
			}
		}

		protected BMeasureMulti(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			BMeasure[] stored = (BMeasure[])info.GetValue("Measures", typeof(BMeasure[]));
			this.measures = stored != null ? new List<BMeasure>(stored) : new List<BMeasure>();
		}

		/// <summary>
		/// The texts that belong to the multi measure; they are made again with its chains.
		/// </summary>
		protected List<BChildText> ChildTexts
		{
			get { return this.childTexts; }
		}

		public override object Clone()
		{
			BMeasureMulti obj = new BMeasureMulti(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new BMeasureMulti(this);
		}

		#region representation

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			foreach (BMeasure measure in this.measures)
			{
				measure.Insert2DRep(viewMan);
			}
		}

		public override void RemoveRepresentation(ViewMan viewMan, bool updateOnly)
		{
			base.RemoveRepresentation(viewMan, updateOnly);
			foreach (BMeasure measure in this.measures)
			{
				measure.RemoveRepresentation(viewMan, updateOnly);
			}
		}

		/// <summary>
		/// The hull of the dimension lines of all chains.
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			if (viewMan == null)
			{
				return null;
			}
			Line2List outline = new Line2List();
			foreach (BMeasure measure in this.measures)
			{
				Poly2 poly = measure.GetPoly2D(viewMan);
				if (poly == null || poly.Points.Count == 0)
				{
					continue;
				}
				for (int i = 0; i < poly.Points.Count; i++)
				{
					outline.Add(new Line2(poly.Points[i], poly.Points[(i + 1) % poly.Points.Count]));
				}
			}
			if (outline.Count == 0)
			{
				return new Poly2();
			}
			return Poly2.ConvexHull(outline);
		}

		#endregion

		#region transformation

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			if (createUndoEntry)
			{
				Document.DocUndoManager.AddElement(this);
			}
			base.Move(translation, false);
			foreach (BMeasure measure in this.measures)
			{
				measure.Move(translation, false);
				if (measure.Points != null)
				{
					foreach (Vector3 point in measure.Points)
					{
						point.Translate(translation);
					}
				}
				measure.CreateLines();
			}
		}

		#endregion

		#region serialization

		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();
			foreach (BMeasure measure in this.measures)
			{
				measure.ParentMeasure = this;
				measure.OnDeserializationFinished();
			}
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Measures", this.measures.ToArray());
		}

		#endregion
	}
}
