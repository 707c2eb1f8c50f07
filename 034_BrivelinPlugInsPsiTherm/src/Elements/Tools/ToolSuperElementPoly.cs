using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Draws polygonal material areas (super elements) into the detail of the foil, one a closed polygon, with
	/// the tool's material properties (at start the registered ones of SuperElementPoly); it takes its points as the
	/// heat source tool does.
	/// </summary>
	public class ToolSuperElementPoly : ToolHeatSource
	{
		private readonly SuperElementBaseProperties superProps;
		private readonly Filled2DProperties props2D;

		public ToolSuperElementPoly(Document doc, BFoil foil, string undoText)
			: base(doc, foil, undoText)
		{
			superProps = PropertiesOf<SuperElementBaseProperties>(typeof(SuperElementPoly)) ?? new SuperElementBaseProperties(typeof(SuperElementPoly), 0);
			props2D = PropertiesOf<Filled2DProperties>(typeof(SuperElementPoly)) ?? new Filled2DProperties(typeof(SuperElementPoly), 0, Filled2DType.Poly);
		}

		/// <summary>
		/// A copy of the registered properties of the given kind of material area, so that editing them in the
		/// tool leaves the defaults.
		/// </summary>
		internal static T PropertiesOf<T>(Type elementType) where T : class
		{
			BaseProperties props = Application.BaseProps.FindBaseProperties(elementType, 0, typeof(T)) as BaseProperties;
			return props == null ? null : props.Clone() as T;
		}

		/// <summary>The material and the look of the areas the tool draws.</summary>
		public override BasePropertiesCollList Properties
		{
			get
			{
				BasePropertiesCollList props = new BasePropertiesCollList();
				props.Add(superProps);
				props.Add(props2D);
				return props;
			}
		}

		protected override void CreateArea()
		{
			try
			{
				if (poly.PointCount < 3)
					return;
				Poly3 outline = new Poly3(poly);
				outline.RemoveDuplicates();
				SuperElementPoly element = new SuperElementPoly(document, true, outline, props2D, superProps);
				Insert(document, Foil, element, undoText);
			}
			catch (Exception ex)
			{
				Torvolio.PrilaZo.Logging.Log(this, ex.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
			}
			finally
			{
				poly.Points.Clear();
			}
		}

		/// <summary>
		/// Inserts a material area into the foil as part of the foil's detail.
		/// </summary>
		internal static void Insert(Document document, BFoil foil, BaseObject element, string undoText)
		{
			PsiDetailElement detail = PsiDetailElement.Find(foil);
			if (detail != null)
				((ISuperElement)element).ParentObj = detail;
			document.Insert(element, foil, undoText);
			if (detail != null)
				detail.AddReferenceToSuperelement(element);
		}
	}
}
