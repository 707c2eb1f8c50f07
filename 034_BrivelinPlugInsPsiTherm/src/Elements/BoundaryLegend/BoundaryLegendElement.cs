using System;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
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
	public class BoundaryLegendElement : PsiLegendElement<BoundaryLegendProperties>
	{
		public BoundaryLegendElement(Document doc, BoundaryLegendProperties properties)
			: base(doc, properties)
		{
		}

		public BoundaryLegendElement(BoundaryLegendElement source)
			: base(source)
		{
		}

		protected BoundaryLegendElement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}

		public override object CloneUndo()
		{
			return new BoundaryLegendElement(this);
		}

		/// <summary>
		/// The rows of the legend: symbol colour and text.
		/// </summary>
		protected override void CollectRows(List<Color> colors, List<string> texts)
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

		/// <summary>
		/// A line in the boundary's colour, in the middle of the row's symbol height.
		/// </summary>
		protected override void InsertSymbol(ViewMan2D viewMan, Vector3 origin, double y, double symbolWidth, double symbolHeight, Color color)
		{
			LineProperties lineProps = new LineProperties();
			lineProps.LineColor = color;
			lineProps.PenStyle = PenStyle.Solid;
			lineProps.Width = 0.5f;
			viewMan.InsertLineSegment(this, new Vector3(origin.x, y - 0.5 * symbolHeight, 0.0), new Vector3(origin.x + symbolWidth, y - 0.5 * symbolHeight, 0.0), lineProps, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.AdaptColor);
		}

		protected override string PageDialogText
		{
			get { return ResourceHelper.GetString(A.ZT.L(4609)); }
		}
	}
}
