using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;

namespace Brivelin.PlugIns.PsiTherm.Elements.BoundaryLegend
{
	/// <summary>
	/// Legend of the heat boundaries (boundary conditions) of a PsiTherm detail. The legend's upper left corner sits at the element's origin; each row shows a
	/// symbol followed by its text.
	/// </summary>
	[Serializable]
	public class BoundaryLegendElement : AECElement, ICloneable, System.Runtime.Serialization.ISerializable, IPsiThermElement
	{
		public BoundaryLegendElement(Document doc, BoundaryLegendProperties properties)
			: base(doc)
		{
			base.DrawingPriority = 16;

			base.Properties.Add(properties.Clone() as BoundaryLegendProperties);
		}

		public BoundaryLegendElement(BoundaryLegendElement source)
			: base(source)
		{
		}

		protected BoundaryLegendElement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			BoundaryLegendElement x = new BoundaryLegendElement(this);
			x.objectGuid = Guid.NewGuid();
			return x;
		}

		public override object CloneUndo()
		{
			return new BoundaryLegendElement(this);
		}

		public BoundaryLegendProperties LegendProps
		{
			get
			{
				IBasePropertiesEnumerator enumerator = base.Properties.GetEnumerator();
				while (enumerator.MoveNext())
				{
					if (enumerator.Current is BoundaryLegendProperties)
						return enumerator.Current as BoundaryLegendProperties;
				}
				return null;
			}
		}

		#region IPsiThermElement Member

		public bool IsPartOfPsiTherm { get { return true; } }

		public bool NewCalculationIsNecessary { get { return false; } }

		#endregion

		/// <summary>
		/// The legend is only moved; it is not rotated, mirrored or resized.
		/// </summary>
		public override bool IsMutableBy(Modifications modification)
		{
			if (FlagSet.AnyFlagsSet(modification, Modifications.Rotate | Modifications.Mirror | Modifications.Resize | Modifications.Scale))
				return false;
			return true;
		}

		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
		}

		/// <summary>
		/// The rows of the legend: symbol colour and text.
		/// </summary>
		private void CollectRows(List<Color> colors, List<string> texts)
		{
			if (this.Foil == null)
				return;
			// one row per kind of boundary condition (name, temperature and surface resistance)
			List<string> keys = new List<string>();
			foreach (BaseObject obj in this.Foil.BaseObjectList)
			{
				IBasePropertiesEnumerator enumerator = obj.Properties.GetEnumerator();
				while (enumerator.MoveNext())
				{
					BoundaryPropertries bound = enumerator.Current as BoundaryPropertries;
					if (bound == null || bound.Data == null)
						continue;
					string text = String.Format("{0}  \u03b8 = {1:0.##} \u00b0C  Rs = {2:0.###} m\u00b2K/W", bound.Data.name, bound.Data.psiTemp, bound.Data.psiRs);
					if (keys.Contains(text))
						continue;
					keys.Add(text);
					colors.Add(bound.BoundColor);
					texts.Add(text);
				}
			}
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			try
			{
				base.Insert2DRep(viewMan);

				if (viewMan.PrefersViewSpecific != this.IsViewSpecific)
					return;

				BoundaryLegendProperties props = LegendProps;
				if (props == null)
					return;

				List<Color> colors = new List<Color>();
				List<string> texts = new List<string>();
				CollectRows(colors, texts);

				Vector3 origin = this.transformation.Matrix.Origin;
				double symbolHeight = Math.Min(props.TextHeight, props.RowDistance);
				for (int i = 0; i < texts.Count; i++)
				{
					double y = origin.y - props.RowDistance * i;
					// line in the boundary's colour
					LineProperties lineProps = new LineProperties();
					lineProps.LineColor = colors[i];
					lineProps.PenStyle = PenStyle.Solid;
					lineProps.Width = 0.5f;
					viewMan.InsertLineSegment(this, new Vector3(origin.x, y - 0.5 * symbolHeight, 0.0), new Vector3(origin.x + props.SymbolWidth, y - 0.5 * symbolHeight, 0.0), lineProps, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.AdaptColor);

					TextProperties textProps = new TextProperties(typeof(BoundaryLegendElement), 0);
					textProps.Text = texts[i];
					textProps.TextData.HAlign = HAlignment.Left;
					textProps.TextData.VAlign = VAlignment.Bottom;
					textProps.TextData.Scaled = true;
					Vector3 position = new Vector3(origin.x + props.SymbolWidth * 1.25, y - symbolHeight, 0.0);
					viewMan.InsertText(this, position, textProps, props.TextHeight, props.TextHeight * texts[i].Length * 0.6, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.AdaptColor);
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}

		public override void Insert3DRep(ViewMan3D viewMan)
		{
		}

		/// <summary>
		/// The frame around the symbols and texts.
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			BoundaryLegendProperties props = LegendProps;
			if (props == null || viewMan is ViewManSection)
				return new Poly2();

			List<Color> colors = new List<Color>();
			List<string> texts = new List<string>();
			CollectRows(colors, texts);
			int maxLength = 1;
			foreach (string text in texts)
				maxLength = Math.Max(maxLength, text.Length);

			Vector3 origin = this.transformation.Matrix.Origin;
			double width = props.SymbolWidth * 1.25 + props.TextHeight * maxLength * 0.6;
			double height = props.RowDistance * Math.Max(1, texts.Count);
			Poly2 poly = new Poly2();
			poly.Points.Add(new Vector2(origin.x, origin.y));
			poly.Points.Add(new Vector2(origin.x, origin.y - height));
			poly.Points.Add(new Vector2(origin.x + width, origin.y - height));
			poly.Points.Add(new Vector2(origin.x + width, origin.y));
			poly.Closed = true;
			return poly;
		}

		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args.PageDialog == null)
				return null;

			args.PageDialog.Text = ResourceHelper.GetString(A.ZT.L(4609));
			return this.AddDialogPages(args);
		}

		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			this.ObjectVersion = 1;
			base.GetObjectData(info, context);
		}
	}
}
