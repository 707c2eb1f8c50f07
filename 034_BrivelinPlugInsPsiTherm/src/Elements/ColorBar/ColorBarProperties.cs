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
	public class ColorBarProperties : AECProperties, ICloneable, ISerializable, ICyDialogPageProvider, ICyDialogDefaultsProvider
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

		private void Copy(ColorBarProperties source)
		{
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

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this)
			{
				return;
			}
			ColorBarProperties dest = destination as ColorBarProperties;
			if (dest == null)
			{
				throw new BaseArgumentException("destination must be castable into a ColorBarProperties", "destination");
			}
			base.CopyValuesTo(destination);
			dest.Copy(this);
		}

		#endregion methods

		#region ICyDialogPageProvider Member

		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventargs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(eventargs);
			FireAddedDialogPages(eventargs);
			return true;
		}

		#endregion ICyDialogPageProvider Member

		#region ICyDialogDefaultsProvider Member

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			try
			{
				CyConfigCategory configCategory = eventArgs.ConfigCategory;
				if (configCategory == null)
				{
					return false;
				}
				Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "Width", ref width);
				Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "Height", ref height);
				Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "TextHeight", ref textHeight);
				Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "TextStepKelvin", ref textStepKelvin);
				int cnt = (int)textCntStepFlow;
				Utils.PsiThermUtils.GetConfigValueInt(configCategory, "TextCntStepFlow", ref cnt);
				textCntStepFlow = cnt;
				return true;
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception.StackTrace, LoggingType.Error);
				return false;
			}
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			try
			{
				CyConfigCategory configCategory = eventArgs.ConfigCategory;
				if (configCategory == null)
				{
					return false;
				}
				Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "Width", width);
				Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "Height", height);
				Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "TextHeight", textHeight);
				Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "TextStepKelvin", textStepKelvin);
				Utils.PsiThermUtils.SetConfigValueInt(configCategory, "TextCntStepFlow", (int)textCntStepFlow);
				return true;
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception.StackTrace, LoggingType.Error);
				return false;
			}
		}

		#endregion ICyDialogDefaultsProvider Member
	}
}
