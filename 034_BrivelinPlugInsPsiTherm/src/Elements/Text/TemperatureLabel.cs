using System;
using System.Globalization;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Text;
using Torvolio.CyMath;
using Application = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Elements.Text
{
	/// <summary>
	/// A text at a point of a detail that shows the calculated temperature there, e.g. "12.6 °C".
	/// Its text is taken again from the detail's result each time it is shown; while the detail
	/// has no result it shows "-".
	/// </summary>
	[Serializable]
	public class TemperatureLabel : BText
	{
		/// <param name="doc">The document.</param>
		/// <param name="view">The view the text is measured for.</param>
		/// <param name="position">The point whose temperature is shown.</param>
		/// <param name="textProperties">Font and alignment of the text (copied).</param>
		/// <param name="labelProperties">The label's own properties (copied); null takes the defaults.</param>
		public TemperatureLabel(Document doc, IView view, Vector3 position, TextProperties textProperties, TemperatureLabelProperties labelProperties)
			: base(doc, view, true, position, textProperties)
		{
			if (labelProperties != null)
			{
				objectProps.Add(labelProperties.Clone() as BaseProperties);
			}
		}

		public TemperatureLabel(TemperatureLabel source)
			: base(source)
		{
		}

		protected TemperatureLabel(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		/// <summary>
		/// The label's own properties, else those registered for all labels.
		/// </summary>
		public TemperatureLabelProperties LabelProps
		{
			get
			{
				TemperatureLabelProperties props = objectProps.GetTypedObject(typeof(TemperatureLabelProperties)) as TemperatureLabelProperties;
				if (props == null)
				{
					props = Application.BaseProps.FindBaseProperties(typeof(TemperatureLabel), 0, typeof(TemperatureLabelProperties)) as TemperatureLabelProperties;
				}
				return props;
			}
		}

		/// <summary>
		/// Sets the text to the temperature of the detail at the label's point.
		/// </summary>
		public void UpdateText(PsiDetailElement detail)
		{
			TextProperties textProps = TextProps;
			if (textProps == null)
			{
				return;
			}
			double temp = 0.0;
			if (detail != null && detail.GetTemperatureUnderPoint(new Vector2(Position.x, Position.y), ref temp))
			{
				TemperatureLabelProperties props = LabelProps;
				int decimals = props != null ? Math.Max(0, props.Decimals) : 1;
				textProps.Text = temp.ToString("F" + decimals, CultureInfo.CurrentCulture) + " °C";
			}
			else
			{
				textProps.Text = "-";
			}
		}

		/// <summary>
		/// Sets the text of every temperature label in the list from the detail in that list.
		/// </summary>
		public static void TryAddTemperatureLabelsTexts(Document doc, BaseObjectCollList list)
		{
			if (list == null)
			{
				return;
			}
			PsiDetailElement detail = PsiDetailElement.Find(list);
			foreach (IBaseObject obj in list)
			{
				TemperatureLabel label = obj as TemperatureLabel;
				if (label != null)
				{
					label.UpdateText(detail);
				}
			}
		}

		public override void Insert2DRep(ViewMan2D viewMan)
		{
			BFoil foil = Foil as BFoil;
			if (foil != null)
			{
				UpdateText(PsiDetailElement.Find(foil));
			}
			base.Insert2DRep(viewMan);
		}

		public override object Clone()
		{
			TemperatureLabel obj = new TemperatureLabel(this);
			obj.objectGuid = Guid.NewGuid();
			return obj;
		}

		public override object CloneUndo()
		{
			return new TemperatureLabel(this);
		}
	}
}
