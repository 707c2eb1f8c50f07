using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;

namespace Brivelin.PlugIns.PsiTherm.Elements.Tools
{
	/// <summary>
	/// Draws rectangular material areas (super elements) into the detail of the foil, one from two opposite
	/// corners, with the tool's material properties (at start the registered ones of SuperElementRect).
	/// </summary>
	public class ToolSuperElementRect : ToolRectangle
	{
		private readonly SuperElementBaseProperties superProps;
		private readonly Filled2DProperties props2D;

		public ToolSuperElementRect(Document doc, BFoil foil, string undoText)
			: base(doc, foil, undoText, null, ExclusiveMode.Nestable, 2, RectType.Corners)
		{
			superProps = ToolSuperElementPoly.PropertiesOf<SuperElementBaseProperties>(typeof(SuperElementRect)) ?? new SuperElementBaseProperties(typeof(SuperElementRect), 0);
			props2D = ToolSuperElementPoly.PropertiesOf<Filled2DProperties>(typeof(SuperElementRect)) ?? new Filled2DProperties(typeof(SuperElementRect), 0, Filled2DType.Poly);
			CreateDefaultCursor(false);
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

		protected override Result TransferPoint(Vector3 point)
		{
			if (base.TransferPoint(point) != Result.Done)
				return Result.GoOn;
			try
			{
				Vector3 a = points[0];
				Vector3 c = points[1];
				if (!Util.NearZero(a.x - c.x) && !Util.NearZero(a.y - c.y))
				{
					SuperElementRect element = new SuperElementRect(document, true, new Vector3(a), new Vector3(a.x, c.y, a.z),
						new Vector3(c.x, c.y, a.z), new Vector3(c.x, a.y, a.z), props2D, superProps);
					ToolSuperElementPoly.Insert(document, Foil, element, undoText);
				}
			}
			catch (Exception ex)
			{
				Torvolio.PrilaZo.Logging.Log(this, ex.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
			}
			points.Clear();
			return Result.GoOn;
		}
	}
}
