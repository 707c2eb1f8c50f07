/*
 * Holds the one setting of temperature labels, the number of decimals, and carries it through
 * copying, serialization and dialog edits; the copy constructor, Clone and CopyValuesTo each copy
 * the decimals on top of the base properties, and GetObjectData and the serialization constructor
 * write and read it under the same "Decimals" key.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.Text
{
	/// <summary>
	/// Properties of a temperature label: how many decimals the temperature is shown with.
	/// </summary>
	[Serializable]
	public class TemperatureLabelProperties : BaseProperties, ICloneable, ISerializable
	{
		private int decimals = 1;

		/// <summary>
		/// Registers under TemperatureLabel with index 0, the same type and index that
		/// TemperatureLabel.LabelProps looks up when a label has no properties of its own.
		/// </summary>
		public TemperatureLabelProperties()
			: base(typeof(TemperatureLabel), 0)
		{
		}

		public TemperatureLabelProperties(TemperatureLabelProperties source)
			: base(source)
		{
			decimals = source.decimals;
		}

		protected TemperatureLabelProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			try
			{
				decimals = info.GetInt32("Decimals");
			}
			catch
			{
				// older files keep the default
			}
		}

		/// <summary>
		/// Number of decimals of the shown temperature.
		/// </summary>
		public int Decimals
		{
			get { return decimals; }
			// No range check here: a negative value is stored as is, and
			// TemperatureLabel.UpdateText then formats with 0 decimals.
			set { decimals = value; }
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Decimals", decimals);
		}

		public override object Clone()
		{
			return new TemperatureLabelProperties(this);
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			// Copying onto itself returns before the type check and the base copy.
			if (object.ReferenceEquals(destination, this))
			{
				return;
			}
			TemperatureLabelProperties dest = destination as TemperatureLabelProperties;
			if (dest == null)
			{
				throw new BaseArgumentException("destination must be castable into a TemperatureLabelProperties", "destination");
			}
			base.CopyValuesTo(destination);
			dest.decimals = decimals;
		}
	}
}
