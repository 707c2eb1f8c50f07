using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Brivelin.PlugIns.PsiTherm.Elements.ColorBar
{
	/// <summary>
	/// Size and lettering of the colour bar: the bar's width and height, the height of its scale
	/// texts, the temperature step between texts and the number of texts for the heat flow scale.
	/// </summary>
	[Serializable]
	public class ColorBarProperties : PsiThermProperties
	{
		#region fields

		private double width = 0.1;

		private double height = 1.0;

		private double textHeight = 0.05;

		private double textStepKelvin = 1.0;

		private long textCntStepFlow = 10;

		#endregion fields

		#region ctor

		public ColorBarProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		public ColorBarProperties(ColorBarProperties source)
			: base(source)
		{
			Copy(source);
		}

		protected ColorBarProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			try
			{
				width = info.GetDouble("Width");
				height = info.GetDouble("Height");
				textHeight = info.GetDouble("TextHeight");
				textStepKelvin = info.GetDouble("TextStepKelvin");
				textCntStepFlow = info.GetInt64("TextCntStepFlow");
			}
			catch
			{
				//Default is assigned if no data was stored.
			}
		}

		#endregion ctor

		#region properties

		/// <summary>Width of the bar.</summary>
		public double Width
		{
			get { return width; }
			set { width = value; }
		}

		/// <summary>Height of the bar.</summary>
		public double Height
		{
			get { return height; }
			set { height = value; }
		}

		/// <summary>Height of the scale texts.</summary>
		public double TextHeight
		{
			get { return textHeight; }
			set { textHeight = value; }
		}

		/// <summary>Temperature step (K) between two scale texts.</summary>
		public double TextStepKelvin
		{
			get { return textStepKelvin; }
			set { textStepKelvin = value; }
		}

		/// <summary>Number of steps of the heat flow scale.</summary>
		public long TextCntStepFlow
		{
			get { return textCntStepFlow; }
			set { textCntStepFlow = value; }
		}

		#endregion properties

		#region methods

		protected override void Copy(PsiThermProperties properties)
		{
			ColorBarProperties source = (ColorBarProperties)properties;
			width = source.width;
			height = source.height;
			textHeight = source.textHeight;
			textStepKelvin = source.textStepKelvin;
			textCntStepFlow = source.textCntStepFlow;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Width", width);
			info.AddValue("Height", height);
			info.AddValue("TextHeight", textHeight);
			info.AddValue("TextStepKelvin", textStepKelvin);
			info.AddValue("TextCntStepFlow", textCntStepFlow);
		}

		public override object Clone()
		{
			return new ColorBarProperties(this);
		}

		#endregion methods

		#region ICyDialogDefaultsProvider Member

		/// <summary>
		/// Reads the values from the category.
		/// </summary>
		protected override void ReadConfig(CyConfigCategory configCategory)
		{
			Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "Width", ref width);
			Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "Height", ref height);
			Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "TextHeight", ref textHeight);
			Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "TextStepKelvin", ref textStepKelvin);
			int cnt = (int)textCntStepFlow;
			Utils.PsiThermUtils.GetConfigValueInt(configCategory, "TextCntStepFlow", ref cnt);
			textCntStepFlow = cnt;
		}

		/// <summary>
		/// Writes the same values into the category.
		/// </summary>
		protected override void WriteConfig(CyConfigCategory configCategory)
		{
			Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "Width", width);
			Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "Height", height);
			Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "TextHeight", textHeight);
			Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "TextStepKelvin", textStepKelvin);
			Utils.PsiThermUtils.SetConfigValueInt(configCategory, "TextCntStepFlow", (int)textCntStepFlow);
		}

		#endregion ICyDialogDefaultsProvider Member
	}
}
