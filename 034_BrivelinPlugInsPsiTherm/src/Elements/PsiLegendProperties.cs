using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
	/// <summary>
	/// Lettering of a legend (<see cref="PsiLegendElement{TProperties}"/>): height of its texts, width of the symbol in front of each text and
	/// the distance between two rows.
	/// </summary>
	[Serializable]
	public abstract class PsiLegendProperties : PsiThermProperties
	{
		#region fields

		private double textHeight = 0.05;

		private double symbolWidth = 0.1;

		private double rowDistance = 0.08;

		#endregion fields

		#region ctor

		protected PsiLegendProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		protected PsiLegendProperties(PsiLegendProperties source)
			: base(source)
		{
			Copy(source);
		}

		protected PsiLegendProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			try
			{
				textHeight = info.GetDouble("TextHeight");
				symbolWidth = info.GetDouble("SymbolWidth");
				rowDistance = info.GetDouble("RowDistance");
			}
			catch
			{
				//Default is assigned if no data was stored.
			}
		}

		#endregion ctor

		#region properties

		/// <summary>Height of the legend texts.</summary>
		public double TextHeight
		{
			get { return textHeight; }
			set { textHeight = value; }
		}

		/// <summary>Width of the symbol in front of each text.</summary>
		public double SymbolWidth
		{
			get { return symbolWidth; }
			set { symbolWidth = value; }
		}

		/// <summary>Distance between two rows.</summary>
		public double RowDistance
		{
			get { return rowDistance; }
			set { rowDistance = value; }
		}

		#endregion properties

		#region methods

		protected override void Copy(PsiThermProperties properties)
		{
			PsiLegendProperties source = (PsiLegendProperties)properties;
			textHeight = source.textHeight;
			symbolWidth = source.symbolWidth;
			rowDistance = source.rowDistance;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("TextHeight", textHeight);
			info.AddValue("SymbolWidth", symbolWidth);
			info.AddValue("RowDistance", rowDistance);
		}

		#endregion methods

		#region ICyDialogDefaultsProvider Member

		/// <summary>
		/// Reads the values from the category.
		/// </summary>
		protected override void ReadConfig(CyConfigCategory configCategory)
		{
			Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "TextHeight", ref textHeight);
			Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "SymbolWidth", ref symbolWidth);
			Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "RowDistance", ref rowDistance);
		}

		/// <summary>
		/// Writes the same values into the category.
		/// </summary>
		protected override void WriteConfig(CyConfigCategory configCategory)
		{
			Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "TextHeight", textHeight);
			Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "SymbolWidth", symbolWidth);
			Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "RowDistance", rowDistance);
		}

		#endregion ICyDialogDefaultsProvider Member
	}
}
