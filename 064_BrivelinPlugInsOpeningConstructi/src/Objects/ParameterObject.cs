/*
 * Draws a Parameter in 2D as a dimension line. The line is offset from the parameter's base line
 * by its Distance. Horizontal and vertical parameters get bracket marks at both ends. A filled box
 * and the formatted length text sit at the line's midpoint. The Parameter that gets drawn is
 * always read from the ParameterProperties held in objectProps. The separate `parameter` field is
 * a reference that OnAppliedData refreshes by copying values from that properties' Parameter, and
 * it is null after deserialization or construction from properties. The line and text styles are
 * static and shared by every instance. Insert2DRep overwrites the shared text on each call.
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
	public class ParameterObject : ConstructionObject
	{
		///////////////////////////////////////
		// static fields " interface "
		///////////////////////////////////////

		static readonly LineProperties lineDimension = new LineProperties();
		/// <summary>
		/// Shared by all ParameterObject instances; Insert2DRep sets its Text to the current length
		/// every time it draws, so the value only holds for the draw in progress.
		/// </summary>
		static readonly TextProperties textDimension = CreateTextDimension();

		const double extensionCap = 0.05; //Length of the extension line caps
		const double extensionSpacing = 0.02; //Half the spacing between the caps of the extension lines

		///////////////////////////////////////
		// instance fields " interface "
		///////////////////////////////////////

		Parameter parameter;

		///////////////////////////////////////
		// constructors,destructors " interface "
		///////////////////////////////////////

		public ParameterObject(Torvolio.CyCore.Document document, Parameter parameter)
			: base(document)
		{
			// The field keeps the caller's Parameter as the write-back target, while drawing and
			// GetPoly2D read the Parameter exposed by the ParameterProperties added below.
			this.parameter = parameter;
			ParameterProperties objectProp = new ParameterProperties(parameter);
			this.objectProps.Add(objectProp);
		}

		internal ParameterObject(Torvolio.CyCore.Document document, ParameterProperties objectProp)
			: base(document)
		{
			// Stores a Clone of the given properties rather than the passed instance, and leaves
			// the reference null, so OnAppliedData has nothing to copy into.
			this.drawingPriority = BViewConstruction.frameDrawingPriority;
			this.parameter = null;
			this.objectProps.Add((BaseProperties)((CyDialogData)objectProp).Clone());
		}

		public ParameterObject(ParameterObject source) : base(source)
		{
			// Copies made through this constructor, by Clone and CloneUndo, all keep the same
			// write-back reference as the source.
			this.parameter = source.parameter;
		}

		protected ParameterObject(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// After deserialization there is no write-back target until ParameterReference is
			// assigned.
			this.parameter = null;
		}

		///////////////////////////////////////
		// methods " interface "
		///////////////////////////////////////
		
		public override bool IsMutableBy(Modifications modifications)
		{
			// Only the ResizeObjects flag makes this object mutable; any other combination of
			// flags returns false.
			if (FlagSet.AnyFlagsSet(modifications, Modifications.ResizeObjects))
				return true;
			return false;
		}

		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			if (this.parameter != null)
			{
				// Pushes the edited values from the properties' Parameter into the referenced one
				// before the base handler runs.
				this.parameter.CopyValuesFrom(this.Parameter);
			}
			base.OnAppliedData(eventArgs);
		}


		public override void Insert2DRep(ViewMan2D viewMan)
		{
			Parameter theParameter = this.Parameter;
			if (theParameter == null) 
				return;

			// Uses the application's default length unit when one is set, otherwise falls back to
			// the plain double ToString.
			Unit lengthUnit = Torvolio.CyCore.Application.DefaultLengthUnit;
			if (lengthUnit != null)
				textDimension.Text = lengthUnit.FormatValue(theParameter.Length, false);
			else
				textDimension.Text = theParameter.Length.ToString();

			double width = 0;
			double height = 0;
			// Measures the text in world units of the first view; note the order of arguments,
			// height before width, both used below to size the box and the text.
			textDimension.UpdateWorldDimensions(viewMan[0].View, ref height, ref width);

	
			Line2 baseLine = theParameter.CreateBaseLine();
	
			// baseLine is passed both as the source and as the second argument, and is used
			// afterwards as the offset dimension line.
			baseLine.CreateParallel(theParameter.Distance, baseLine);
	
			viewMan.InsertLineSegment(this, baseLine.p1, baseLine.p2, lineDimension,
				V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable);

			// The angles make each end mark open toward the other end. For a horizontal line with
			// p1.x=0 and p2.x=2, p1 gets angle 0 (caps pointing toward +x) and p2 gets PI (caps
			// pointing toward -x). Parameters that are neither horizontal nor vertical get no end
			// marks.
			if (theParameter.IsHorizontal)
			{
				bool left = (baseLine.p1.x < baseLine.p2.x);
				InsertPerpendicular(viewMan, baseLine.p1, left ? 0 : Math.PI);
				InsertPerpendicular(viewMan, baseLine.p2, left ? Math.PI : 0);
			}
			else if (theParameter.IsVertical)
			{
				bool up = (baseLine.p1.y < baseLine.p2.y);
				InsertPerpendicular(viewMan, baseLine.p1, up ?  Math.PI / 2 : Math.PI * 1.5);
				InsertPerpendicular(viewMan, baseLine.p2, up ? Math.PI * 1.5 :  Math.PI / 2);
			}

			Vector2 mid = baseLine.CreateCollinearPointEx(0.5);

			// Rectangle of the measured text size centred on the midpoint. It is inserted with no
			// outline and default fill, before the text.
			Poly2 polyFont = new Poly2();
			polyFont.Closed = true;
			polyFont.AddPoint(new Vector2(mid.x - 0.5 * width, mid.y - 0.5 * height));
			polyFont.AddPoint(new Vector2(mid.x - 0.5 * width, mid.y + 0.5 * height));
			polyFont.AddPoint(new Vector2(mid.x + 0.5 * width, mid.y + 0.5 * height));
			polyFont.AddPoint(new Vector2(mid.x + 0.5 * width, mid.y - 0.5 * height));
	
			viewMan.InsertPoly2(this,
				polyFont,
				LineProperties.Empty,
				FillProperties.Default,
				V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable);
	
			viewMan.InsertText(this,
				new Vector3(mid),
				textDimension,
				height,
				width,
				V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable);
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			Parameter parameter = this.Parameter;
			// Graphics view managers get the parameter's bounding box as outline; all other cases,
			// including a missing Parameter, defer to the base.
			if (viewMan is ViewManGraphics && parameter != null)
			{
				BBox2 box = parameter.GetBBox();
				return box.CreatePolygon();
			}
			return base.GetPoly2D(viewMan);
		}

		public override object Clone()
		{
			ParameterObject ret = new ParameterObject(this);
			// A normal clone is a new object and gets its own Guid, unlike CloneUndo.
			ret.objectGuid = Guid.NewGuid();
			return ret;
		}

		public override object CloneUndo()
		{
			// Undo copies keep the source's Guid so they stand for the same object.
			return new ParameterObject(this);
		}

		public override string GetTypeName(TypeNameCase nameCase)
		{
			if (nameCase == TypeNameCase.Lower)
				return ResourceHelper.GetString("strParameterObject");
			return base.GetTypeName(nameCase);
		}

		///////////////////////////////////////
		// properties " interface "
		///////////////////////////////////////

		public Parameter ParameterReference
		{
			get { return this.parameter; }
			set { this.parameter = value; }
		}

		public Parameter Parameter
		{
			get 
			{
				// Returns null when objectProps holds no ParameterProperties.
				ParameterProperties property = this.objectProps.GetTypedObject(typeof(ParameterProperties)) as ParameterProperties;
				if (property != null)
					return property.Parameter;
				return null;
			}
		}

		public bool IsRasterParameter
		{
			get
			{
				ParameterProperties property = this.objectProps.GetTypedObject(typeof(ParameterProperties)) as ParameterProperties;
				// Subtype 0 marks a raster parameter; the properties page uses the same test to
				// choose its type label.
				return (property != null && property.BaseObjectSubType == 0);
			}
		}

		///////////////////////////////////////
		// methods " implementation "
		///////////////////////////////////////

		void InsertPerpendicular(ViewMan2D viewMan, Vector2 position, double angle)
		{
			// Builds a bracket in local coordinates around the origin. a-b is a 0.04 long cross
			// bar, and a-c and b-d are 0.05 long caps along +x. The points are rotated by angle
			// about the origin and only then moved to position; swapping the order would rotate
			// them around the wrong point.
			Vector2 a = new Vector2(0, extensionSpacing);
			Vector2 b = new Vector2(0, -extensionSpacing);
			Vector2 c = new Vector2(extensionCap, extensionSpacing);
			Vector2 d = new Vector2(extensionCap, -extensionSpacing);
			a.Rotate(angle);
			b.Rotate(angle);
			c.Rotate(angle);
			d.Rotate(angle);
			a.Translate(position);
			b.Translate(position);
			c.Translate(position);
			d.Translate(position);
			
			viewMan.InsertLineSegment(this, a, b, lineDimension, V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable);
			viewMan.InsertLineSegment(this, a, c, lineDimension, V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable);
			viewMan.InsertLineSegment(this, b, d, lineDimension, V2DObjectBehaviorFlags.Thickenable | V2DObjectBehaviorFlags.Angulable);
			
		}

		static TextProperties CreateTextDimension()
		{
			// Centred, scaled sans-serif text 0.06 world units high, so the box in Insert2DRep is
			// centred on the same midpoint as the text.
			TextProperties textProp = new TextProperties(typeof(ParameterObject), TextType.TwoD);
			textProp.TextData.FamilyName = FontFamily.GenericSansSerif.Name;
			textProp.TextData.HAlign = HAlignment.Center;
			textProp.TextData.VAlign = VAlignment.Center;
			textProp.TextData.Scaled = true;
			textProp.TextData.WorldHeight = 0.06;
			textProp.CreateFontObject();
			return textProp;
		}
	}
}
