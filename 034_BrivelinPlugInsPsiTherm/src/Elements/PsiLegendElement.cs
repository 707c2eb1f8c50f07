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

namespace Brivelin.PlugIns.PsiTherm.Elements
{
	/// <summary>
	/// Legend of a PsiTherm detail (boundary conditions, materials). The legend's upper left corner sits at the element's origin; each row shows a
	/// symbol followed by its text. The derived legends collect the rows and draw the symbol.
	/// </summary>
	[Serializable]
	public abstract class PsiLegendElement<TProperties> : AECElement, ICloneable, System.Runtime.Serialization.ISerializable, IPsiThermElement
		where TProperties : PsiLegendProperties
	{
		protected PsiLegendElement(Document doc, TProperties properties)
			: base(doc)
		{
			base.DrawingPriority = 16;

			base.Properties.Add(properties.Clone() as TProperties);
		}

		protected PsiLegendElement(PsiLegendElement<TProperties> source)
			: base(source)
		{
		}

		protected PsiLegendElement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}

		public override object Clone()
		{
			PsiLegendElement<TProperties> x = (PsiLegendElement<TProperties>)CloneUndo();
			x.objectGuid = Guid.NewGuid();
			return x;
		}

		public abstract override object CloneUndo();

		public TProperties LegendProps
		{
			get
			{
				IBasePropertiesEnumerator enumerator = base.Properties.GetEnumerator();
				while (enumerator.MoveNext())
				{
					if (enumerator.Current is TProperties)
						return enumerator.Current as TProperties;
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
		protected abstract void CollectRows(List<Color> colors, List<string> texts);

		/// <summary>
		/// The symbol of a row, left of its text: width of the legend's symbol, height of the row's symbol, upper edge at y.
		/// </summary>
		protected abstract void InsertSymbol(ViewMan2D viewMan, Vector3 origin, double y, double symbolWidth, double symbolHeight, Color color);

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			try
			{
				base.Insert2DRep(viewMan);

				if (viewMan.PrefersViewSpecific != this.IsViewSpecific)
					return;

				TProperties props = LegendProps;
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
					InsertSymbol(viewMan, origin, y, props.SymbolWidth, symbolHeight, colors[i]);

					TextProperties textProps = new TextProperties(GetType(), 0);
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
			TProperties props = LegendProps;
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

		/// <summary>
		/// Title of the legend's dialog.
		/// </summary>
		protected abstract string PageDialogText { get; }

		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			if (args.PageDialog == null)
				return null;

			args.PageDialog.Text = PageDialogText;
			return this.AddDialogPages(args);
		}

		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			this.ObjectVersion = 1;
			base.GetObjectData(info, context);
		}
	}
}
