using System;
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

namespace Brivelin.PlugIns.PsiTherm.Elements.MaterialLegend
{
	/// <summary>
	/// Legend of the materials (heat areas) of a PsiTherm detail. The legend's upper left corner sits at the element's origin; each row shows a
	/// symbol followed by its text.
	/// </summary>
	[Serializable]
	public class MaterialLegendElement : PsiLegendElement<MaterialLegendProperties>
	{
		public MaterialLegendElement(Document doc, MaterialLegendProperties properties)
			: base(doc, properties)
		{
		}

		public MaterialLegendElement(MaterialLegendElement source)
			: base(source)
		{
		}

		protected MaterialLegendElement(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
			: base(info, context)
		{
		}

		public override object CloneUndo()
		{
			return new MaterialLegendElement(this);
		}

		/// <summary>
		/// The rows of the legend: symbol colour and text.
		/// </summary>
		protected override void CollectRows(List<Color> colors, List<string> texts)
		{
			if (this.Foil == null)
				return;
			// one row per material, in the order the areas lie on the foil
			List<string> names = new List<string>();
			foreach (BaseObject obj in this.Foil.BaseObjectList)
			{
				ISuperElement area = obj as ISuperElement;
				if (area == null || area.SuperProps == null || area.SuperProps.Material == null)
					continue;
				string name = area.SuperProps.Material.Name;
				if (names.Contains(name))
					continue;
				names.Add(name);
				colors.Add(area.SuperProps.FillProps.FillColor);
				texts.Add(String.Format("{0}  \u03bb = {1:0.###} W/(mK)", name, area.SuperProps.Material.ThermalConductivity));
			}
		}

		/// <summary>
		/// A filled square in the material's colour.
		/// </summary>
		protected override void InsertSymbol(ViewMan2D viewMan, Vector3 origin, double y, double symbolWidth, double symbolHeight, Color color)
		{
			Poly2 box = new Poly2();
			box.Points.Add(new Vector2(origin.x, y));
			box.Points.Add(new Vector2(origin.x + symbolWidth, y));
			box.Points.Add(new Vector2(origin.x + symbolWidth, y - symbolHeight));
			box.Points.Add(new Vector2(origin.x, y - symbolHeight));
			box.Closed = true;
			LineProperties lineProps = new LineProperties();
			lineProps.FillProperties = new FillProperties();
			lineProps.FillProperties.FillColor = color;
			lineProps.FillProperties.FillStyle = FillStyle.Solid;
			viewMan.InsertV2DObject(this, new V2DPolygon(box, lineProps.FillProperties, lineProps, V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.AdaptColor));
		}

		protected override string PageDialogText
		{
			get { return ResourceHelper.GetString(A.ZT.L(4367)); }
		}
	}
}
