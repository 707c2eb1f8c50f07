/*
 * Draws a Raster in 2D as a grid of dashed light blue lines. Vertical lines sit at x=0 and at each
 * running sum of FieldsX. Horizontal lines sit at y=0 and at each running sum of FieldsY. Every
 * line overshoots the raster's Width or Height by zoomIncrease at both ends. Like ParameterObject,
 * the object draws from the Raster in its RasterProperties and copies edits into a separate
 * referenced Raster on applied data. It has no 3D representation, and no modification can change
 * it.
 */
using System;
using System.Text;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Runtime.Serialization;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

using Torvolio.PrilaZo;

using Brivelin.PlugIns.OpeningConstruction;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	[Serializable]
	public class RasterObject : ConstructionObject
	{
		///////////////////////////////////////
		// static fields " interface "
		///////////////////////////////////////

		const double zoomIncrease = 0.2;

		///////////////////////////////////////
		// instance fields " interface "
		///////////////////////////////////////

		static readonly LineProperties lineMarks = CreateLineMarks();

		/// <summary>
		/// Write-back target for OnAppliedData; null after deserialization until RasterReference is
		/// set.
		/// </summary>
		Raster raster;

		///////////////////////////////////////
		// constructors,destructors " interface "
		///////////////////////////////////////

		public RasterObject(Torvolio.CyCore.Document document, Raster raster)
			: base(document)
		{
			// Places the grid at the raster drawing priority.
			this.drawingPriority = BViewConstruction.rasterDrawingPriority;
			this.raster = raster;
			RasterProperties objectProp = new RasterProperties(raster);
			this.objectProps.Add(objectProp);
		}

		public RasterObject(RasterObject source) : base(source)
		{
			this.raster = source.raster;
		}

		protected RasterObject(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this.raster = null;
		}

		///////////////////////////////////////
		// methods " interface "
		///////////////////////////////////////
		
		public override bool IsMutableBy(Modifications modifications)
		{
			// No modification flags can change this object.
			return false;
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			if (this.raster != null)
			{
				// Copies the values from the properties' Raster into the referenced one before the
				// base handler runs.
				this.raster.CopyValuesFrom(this.Raster);
			}
			base.OnAppliedData(eventArgs);
		}


		public override void Insert2DRep(ViewMan2D viewMan)
		{
			Raster theRaster = this.Raster;
			if (theRaster == null) 
				return;

			double cur = 0;

			// The line at 0 is drawn before the loop, so n field widths give n+1 lines. For
			// example, with FieldsX {1.0, 0.5} and Height 2, vertical lines lie at x=0, 1.0 and
			// 1.5, each running from y=-0.2 to 2.2.
			viewMan.InsertLineSegment(this, new Vector2(cur, -zoomIncrease), new Vector2(cur, theRaster.Height + zoomIncrease),
									lineMarks,
									V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable | V2DObjectBehaviorFlags.ScaleDisabled);

			foreach (double val in theRaster.FieldsX)
			{
				cur += val;

				viewMan.InsertLineSegment(this, new Vector2(cur, -zoomIncrease), new Vector2(cur, theRaster.Height + zoomIncrease),
										lineMarks,
										V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable | V2DObjectBehaviorFlags.ScaleDisabled);
			}

			// The running position is reset so the horizontal lines start again at y=0.
			cur = 0;

			viewMan.InsertLineSegment(this, new Vector2(-zoomIncrease, cur), new Vector2(theRaster.Width + zoomIncrease, cur),
									lineMarks,
									V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable | V2DObjectBehaviorFlags.ScaleDisabled);

			foreach (double val in theRaster.FieldsY)
			{
				cur += val;

				viewMan.InsertLineSegment(this, new Vector2(-zoomIncrease, cur), new Vector2(theRaster.Width + zoomIncrease, cur),
										lineMarks,
										V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable | V2DObjectBehaviorFlags.ScaleDisabled);
			}
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			Raster theRaster = this.Raster;
			if (viewMan is ViewManGraphics && theRaster != null)
			{
				// Outline for graphics views is the raster's rectangle grown by zoomIncrease on
				// every side, matching the overshoot of the grid lines.
				BBox2 box = new BBox2(
					new Vector2(-zoomIncrease, -zoomIncrease), 
					new Vector2(theRaster.Width + zoomIncrease, theRaster.Height + zoomIncrease));
				return box.CreatePolygon();
			}
			return base.GetPoly2D(viewMan);
		}

		public override object Clone()
		{
			RasterObject ret = new RasterObject(this);
			// Clones get a fresh Guid; CloneUndo keeps the original one.
			ret.objectGuid = Guid.NewGuid();
			return ret;
		}

		public override object CloneUndo()
		{
			return new RasterObject(this);
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			if (nameCase == TypeNameCase.Lower)
				return ResourceHelper.GetString("strRasterObject");
			return base.GetTypeName(nameCase);
		}

		///////////////////////////////////////
		// properties " interface "
		///////////////////////////////////////

		public Raster RasterReference
		{
			get { return this.raster; }
			set { this.raster = value; }
		}

		public Raster Raster
		{
			get 
			{
				// Returns null when no RasterProperties is present, which makes Insert2DRep draw
				// nothing.
				RasterProperties property = this.objectProps.GetTypedObject(typeof(RasterProperties)) as RasterProperties;
				if (property != null)
					return property.Raster;
				return null;
			}
		}

		///////////////////////////////////////
		// methods " implementation "
		///////////////////////////////////////

		private static LineProperties CreateLineMarks()
		{
			// Dashed, 0.01 wide, light blue pen centred on the line, shared by all raster objects.
			LineProperties lineProp = new LineProperties(LineStyle.Dash, 0.01f, Color.LightBlue);
			lineProp.PenStyle = PenStyle.Centered;			
			return lineProp;
		}
	}
}
