/*
 * Builds a composite wall dimension from a MultiWallMeasureInfo, made of up to four stacked child
 * measures: X coordinates, Y coordinates, total and wall thickness. The constructor asks the info
 * for the points of each display option and adds that child only when enough points come back,
 * except the thickness child, which is always added. Each child sits one DistanceBetween further
 * out than the one before. OnAppliedData lays the children out again by list index, removing the
 * measure from the views first and inserting it again afterwards.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Guides;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
namespace Torvolio.CaltaRa.MultiMeasurement
{
	[Serializable]
	public class BMeasureMultiAEC : CyCore.Measurement.BMeasureMulti
	{
		#region Constructors

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="doc">Document</param>
		/// <param name="props">Properties to copy into this measure</param>
		/// <param name="info">Wall measure information</param>
		/// <param name="isLeft">True if the measure is placed on the left side</param>
		public BMeasureMultiAEC(Document doc, BasePropertiesCollList props, MultiWallMeasureInfo info, bool isLeft)
			: base(doc)
		{

			// Holds the passed-in object, not its clone: the last MeasureMultiProperties found in
			// props. It is dereferenced without a check below, so props must contain one.
			CyCore.Measurement.MeasureMultiProperties multiprops = null;

			foreach(BaseProperties prop in  props)
			{
				Properties.Add((BaseProperties)prop.Clone());
				if (prop is CyCore.Measurement.MeasureMultiProperties)
				{
					multiprops = (CyCore.Measurement.MeasureMultiProperties) prop;
				}

			}

			// Text settings passed to every child. If the cloned properties hold none, a
			// Thickness-type default is added so that OnAppliedData can find it later.
			CyCore.Measurement.MeasureProperties textProps = Properties.GetTypedObject(typeof(CyCore.Measurement.MeasureProperties)) as CyCore.Measurement.MeasureProperties;
			if (textProps == null)
			{
				textProps = new CyCore.Measurement.MeasureProperties(CyCore.Measurement.MeasureType.Thickness);
				Properties.Add(textProps);
			}
			// Capacity 4 matches the most children the constructor can add: X, Y, Total and Wall.
			measures = new List<CyCore.Measurement.BMeasure>(4);

			List<Vector2> points = new List<Vector2>();

			points.Add(info.RefLine.p1);
			points.Add(info.RefLine.p2);

			Vector3List p2ds = new Vector3List();

			foreach(Vector2 pt in points)
			{
				p2ds.Add(new Vector3(pt));
			}

			// kva is the offset of the next child. With InnerDistance 10, DistanceBetween 5 and
			// all four children present, X sits at 10, Y at 15, Total at 20 and Wall at 25, the
			// same as InnerDistance + index * DistanceBetween in OnAppliedData.
			double kva = multiprops.InnerDistance;

			// One 3D line per measured wall segment. Only the X child receives these, together
			// with the reference line's end points, instead of a point list.
			Line3List lof = new Line3List();

			foreach(WallMeasureInfo measureCouple in info.MeasureLines)
			{
				lof.Add(new Line3(measureCouple.MeasureLine));
			}

			// X and Y children are added only when more than two points come back, and each added
			// child advances kva.
			p2ds = info.GetPoints(CyCore.Measurement.MultiMeasureDisplayOptions.X, out Vector3List arrowbasePts);
			if (p2ds.Count > 2)
			{
				CyCore.Measurement.BMeasure xmeasure = new CyCore.Measurement.BMeasure(doc, Application.ActiveView, new Vector3(info.RefLine.p1), new Vector3(info.RefLine.p2),lof, kva, isLeft,
				CyCore.Measurement.MeasureType.XCoord, textProps, this, CyCore.Measurement.MultiMeasureDisplayOptions.X);
				measures.Add(xmeasure);
				xmeasure.ParentMeasure = this;
				kva +=multiprops.DistanceBetween;

			}

			p2ds = info.GetPoints(CyCore.Measurement.MultiMeasureDisplayOptions.Y, out arrowbasePts);
			if (p2ds.Count > 2)
			{
				CyCore.Measurement.BMeasure ymeasure = new CyCore.Measurement.BMeasure(doc, Application.ActiveView,
					false, p2ds, kva, isLeft, CyCore.Measurement.MeasureType.YCoord, textProps, this, CyCore.Measurement.MultiMeasureDisplayOptions.Y, arrowbasePts);
				measures.Add(ymeasure);
				ymeasure.ParentMeasure = this;
				kva +=multiprops.DistanceBetween;
			}

			p2ds = info.GetPoints(CyCore.Measurement.MultiMeasureDisplayOptions.Total, out arrowbasePts);
			// The total child needs more than two points, or exactly two when the Total flag is
			// not set in DisplayOptions.
			if (p2ds.Count > 2|| (p2ds.Count == 2 && !multiprops.DisplayOptions.HasFlag(CyCore.Measurement.MultiMeasureDisplayOptions.Total)))
			{
				// A slope above 1000 counts as vertical and turns the text by pi/2. Otherwise the
				// angle is 0.
				textProps.TextProps.Angle = info.RefLine.Slope > 1000 ? 90/180.0 * Math.PI : 0; 
				CyCore.Measurement.BMeasure totalmeasure = new CyCore.Measurement.BMeasure(doc, Application.ActiveView,
					false, p2ds, kva, isLeft, CyCore.Measurement.MeasureType.YCoord, textProps, this, CyCore.Measurement.MultiMeasureDisplayOptions.Total, arrowbasePts);
				measures.Add(totalmeasure);
				totalmeasure.ParentMeasure = this;
				kva +=multiprops.DistanceBetween;
			}

			p2ds = info.GetPoints(CyCore.Measurement.MultiMeasureDisplayOptions.Wall, out arrowbasePts);

			// Added whatever GetPoints returns, so measures always holds at least this child.
			CyCore.Measurement.BMeasure thicknessMeasure = new CyCore.Measurement.BMeasure(doc, Application.ActiveView, 
				false, p2ds, kva, isLeft, CyCore.Measurement.MeasureType.Thickness, textProps, this, 
				CyCore.Measurement.MultiMeasureDisplayOptions.Wall,arrowbasePts);
			measures.Add(thicknessMeasure);
			thicknessMeasure.ParentMeasure = this;

			// HasReferenceTo keeps a child from being registered twice.
			foreach(CyCore.Measurement.BMeasure measure in measures)
			{
				if (!HasReferenceTo(measure))
				{
					this.AddReferenceTo(measure);
				}
			}
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="source">Measure to copy from</param>
		public BMeasureMultiAEC(BMeasureMultiAEC source)
			: base(source)
		{

		}
		/// <summary>
		/// Serializing constructor
		/// </summary>
		/// <param name="info">Serialization info object</param>
		/// <param name="context">Serialization context</param>
		public BMeasureMultiAEC(SerializationInfo info, StreamingContext context) : base(info, context)
		{
		}
		#endregion

		#region Overridden methods

		/// <summary>
		/// Updates this view container depending on a modified object
		/// </summary>
		/// <param name="eventArgs">Event data</param>
		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{

		}

		/// <summary>
		/// Insert view in 3D viewman
		/// </summary>
		/// <param name="viewMan">3D viewman </param>
		public override void Insert3DRep(ViewMan3D viewMan)
		{

		}

		/// <summary>
		/// Clone object for undo purposes
		/// </summary>
		/// <returns>Clone</returns>
		public override object CloneUndo()
		{
			return new BMeasureMultiAEC(this);
		}

		/// <summary>
		/// Clone
		/// </summary>
		/// <returns>Clone</returns>
		public override object Clone()
		{
			return new BMeasureMultiAEC(this);
		}

		/// <summary>
		/// Check if this object can be changed through a certain kind of modification
		/// </summary>
		/// <param name="modification">Type of modification</param>
		/// <returns>True if this object can be modified through the specified type, false otherwise</returns>
		public override bool IsMutableBy(Modifications modification)
		{
			// Only DeleteOnFoilChange is accepted.
			return (modification == Modifications.DeleteOnFoilChange);
		}

		/// <summary>
		/// Does nothing without a foil. Otherwise each child gets the current text properties, an
		/// offset from its index and new lines. For example, i = 2 with InnerDistance 10 and
		/// DistanceBetween 5 gives 20.
		/// </summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			if (Foil == null)
			{
				return;
			}
			base.OnAppliedData(eventArgs);

			Document.ViewManRemove(this, false);

			ChildTexts.Clear();

			CyCore.Measurement.MeasureProperties textProps = (CyCore.Measurement.MeasureProperties)Properties.GetTypedObject(typeof(CyCore.Measurement.MeasureProperties));
			CyCore.Measurement.MeasureMultiProperties prop = (CyCore.Measurement.MeasureMultiProperties)Properties.GetTypedObject(typeof(CyCore.Measurement.MeasureMultiProperties));

			for (int i = 0; i < measures.Count; i++)
			{
				CyCore.Measurement.BMeasure meas = measures[i];
				meas.Props.CopyValuesFrom(textProps);
				meas.Distance = prop.InnerDistance + i * prop.DistanceBetween;
				meas.CreateLines(null);
			}

			Document.ViewManInsert(this, true);

		}
		#endregion
	}
}
