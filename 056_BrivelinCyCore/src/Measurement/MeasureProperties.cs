using System;
using System.Drawing;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.V2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Measurement
{
	/// <summary>
	/// The properties of a measure (<see cref="BMeasure"/>): the text and its place at the
	/// dimension line, the guide lines, the marks at the ends of the dimension line and how the
	/// measured values are written (<see cref="GetFormatedText"/>).
	/// </summary>
	[Serializable]
	public class MeasureProperties : BaseProperties, ICyDialogDefaultsProvider
	{
		private MeasureType measureType;
		private TextProperties textProps;
		private TextBehavior textBehavior;
		private MarginStyle marginStyle;
		private double guideLength;
		private double marginLength;
		private double extensionLength;
		private LineProperties lineProps;
		private LineProperties guideLineProps;
		private LineProperties marginLineProps;
		private LineProperties sectionGuideLineProps;
		private FillProperties heightFillProps;
		private int decimalPlaces;
		private bool roundLastPlace05;
		private bool showMeasureUnit;
		private bool useGlobalUnit = true;
		private byte measureUnit;

		/// <summary>
		/// The changed characters of the text last written by <see cref="GetFormatedText"/> (the
		/// raised 5 of a value rounded to half a place); null when there are none.
		/// </summary>
		[NonSerialized]
		private V2DTextModifier textModifier;

		public MeasureProperties(MeasureType measureType)
			: this(typeof(BMeasure), measureType)
		{
		}

		public MeasureProperties(Type baseObjectType, MeasureType measureType)
			: base(baseObjectType, (int)measureType)
		{
			this.measureType = measureType;
			this.textProps = new TextProperties(typeof(BMeasureText), 0);
			this.textBehavior = TextBehavior.Top;
			this.marginStyle = MarginStyle.Line;
			this.guideLength = BMeasure.perpendicularLength;
			this.marginLength = BMeasure.diameter;
			this.extensionLength = BMeasure.extensionLength;
			this.lineProps = new LineProperties();
			this.guideLineProps = new LineProperties();
			this.marginLineProps = new LineProperties();
			this.sectionGuideLineProps = new LineProperties();
			this.heightFillProps = new FillProperties(FillStyle.Solid, Color.Black);
			this.decimalPlaces = 2;
			if (GlobalConfig.Units != null && GlobalConfig.Units.Length > 1)
			{
				this.measureUnit = GlobalConfig.Units[1].DefaultDescription.ID;
			}
		}

		public MeasureProperties(MeasureProperties source)
			: base(source)
		{
			source.CopyOwnValuesTo(this);
		}

		protected MeasureProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.measureType = (MeasureType)info.GetValue("MeasureType", typeof(MeasureType));
			this.textProps = (TextProperties)info.GetValue("TextProps", typeof(TextProperties));
			this.textBehavior = (TextBehavior)info.GetValue("TextBehavior", typeof(TextBehavior));
			this.marginStyle = (MarginStyle)info.GetValue("MarginStyle", typeof(MarginStyle));
			this.guideLength = info.GetDouble("GuideLength");
			this.marginLength = info.GetDouble("MarginLength");
			this.extensionLength = info.GetDouble("ExtensionLength");
			this.guideLineProps = (LineProperties)info.GetValue("GuideLineProps", typeof(LineProperties));
			this.marginLineProps = (LineProperties)info.GetValue("MarginLineProps", typeof(LineProperties));
			this.sectionGuideLineProps = (LineProperties)info.GetValue("SectionGuideLineProps", typeof(LineProperties));
			this.heightFillProps = (FillProperties)info.GetValue("HeightFillProps", typeof(FillProperties));
			this.lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
			this.decimalPlaces = info.GetInt32("DecimalPlaces");
			this.roundLastPlace05 = info.GetBoolean("RoundLastPlace05");
			this.showMeasureUnit = info.GetBoolean("ShowMeasureUnit");
			this.useGlobalUnit = info.GetBoolean("UseGlobalUnit");
			this.measureUnit = info.GetByte("MeasureUnit");
		}

		#region properties

		public MeasureType MeasureType
		{
			get { return this.measureType; }
		}

		/// <summary>
		/// The font (and, for height measures, the text) of the measure's texts.
		/// </summary>
		public TextProperties TextProps
		{
			get { return this.textProps; }
			set { this.textProps = value ?? new TextProperties(typeof(BMeasureText), 0); }
		}

		public TextBehavior TextBehavior
		{
			get { return this.textBehavior; }
			set { this.textBehavior = value; }
		}

		public MarginStyle MarginStyle
		{
			get { return this.marginStyle; }
			set { this.marginStyle = value; }
		}

		/// <summary>
		/// The length of the guide lines across the dimension line.
		/// </summary>
		public double GuideLength
		{
			get { return this.guideLength; }
			set { this.guideLength = value; }
		}

		/// <summary>
		/// The size of the marks at the ends of the dimension line.
		/// </summary>
		public double MarginLength
		{
			get { return this.marginLength; }
			set { this.marginLength = value; }
		}

		/// <summary>
		/// How far the dimension line runs past its ends.
		/// </summary>
		public double ExtensionLength
		{
			get { return this.extensionLength; }
			set { this.extensionLength = value; }
		}

		/// <summary>
		/// The dimension line itself.
		/// </summary>
		public LineProperties LineProps
		{
			get { return this.lineProps; }
			set { this.lineProps = value ?? new LineProperties(); }
		}
		public LineProperties GuideLineProps
		{
			get { return this.guideLineProps; }
			set { this.guideLineProps = value ?? new LineProperties(); }
		}

		public LineProperties MarginLineProps
		{
			get { return this.marginLineProps; }
			set { this.marginLineProps = value ?? new LineProperties(); }
		}

		/// <summary>
		/// The guide lines of height measures in sections.
		/// </summary>
		public LineProperties SectionGuideLineProps
		{
			get { return this.sectionGuideLineProps; }
			set { this.sectionGuideLineProps = value ?? new LineProperties(); }
		}

		/// <summary>
		/// The fill of the height mark of height measures.
		/// </summary>
		public FillProperties HeightFillProps
		{
			get { return this.heightFillProps; }
			set { this.heightFillProps = value ?? new FillProperties(); }
		}

		/// <summary>
		/// The number of decimal places of the written values.
		/// </summary>
		public int DecimalPlaces
		{
			get { return this.decimalPlaces; }
			set { this.decimalPlaces = Math.Max(0, value); }
		}

		/// <summary>
		/// Whether the values are rounded to half of the last place (the half written as a
		/// raised 5).
		/// </summary>
		public bool RoundLastPlace05
		{
			get { return this.roundLastPlace05; }
			set { this.roundLastPlace05 = value; }
		}

		/// <summary>
		/// Whether the unit follows the written values.
		/// </summary>
		public bool ShowMeasureUnit
		{
			get { return this.showMeasureUnit; }
			set { this.showMeasureUnit = value; }
		}

		/// <summary>
		/// Whether the values are written in the length unit of the settings; otherwise in
		/// <see cref="MeasureUnit"/>.
		/// </summary>
		public bool UseGlobalUnit
		{
			get { return this.useGlobalUnit; }
			set { this.useGlobalUnit = value; }
		}

		/// <summary>
		/// The ID of the length unit description (m, cm, mm...) the values are written in when
		/// <see cref="UseGlobalUnit"/> is off.
		/// </summary>
		public byte MeasureUnit
		{
			get { return this.measureUnit; }
			set { this.measureUnit = value; }
		}

		/// <summary>
		/// The changed characters of the text last written by <see cref="GetFormatedText"/>; null
		/// when it has none. The caller that takes it sets it to null.
		/// </summary>
		public V2DTextModifier TextModifier
		{
			get { return this.textModifier; }
			set { this.textModifier = value; }
		}

		#endregion

		/// <summary>
		/// Writes a length (world units) in the length unit of the settings, with the decimal
		/// places of the properties. Rounded to half of the last place, a half is written as a
		/// raised 5 behind the digits (<see cref="TextModifier"/> then tells which character).
		/// </summary>
		public string GetFormatedText(double value)
		{
			this.textModifier = null;

			Unit unit = null;
			if (Application.Settings != null && Application.Settings.Unit != null &&
				Application.Settings.Unit.Units != null && Application.Settings.Unit.Units.Length > 1)
			{
				unit = Application.Settings.Unit.Units[1];
			}
			if (unit != null && !this.useGlobalUnit)
			{
				unit = (Unit)unit.Clone();
				unit.SetPresentationDescription(this.measureUnit);
			}

			if (unit != null && unit.ShouldBeFormattedImperial)
			{
				return unit.FormatValue(value, this.showMeasureUnit);
			}

			double presentationValue = unit != null ? unit.GetPresentationValue(value) : value;
			string result;
			if (this.roundLastPlace05 && this.decimalPlaces > 0)
			{
				// the value is cut after the last but one place; the rest rounds to nothing, to
				// half of the last place (a raised 5) or to a whole last place
				double stepSize = Math.Pow(10, this.decimalPlaces - 1);
				double cut = Math.Truncate(presentationValue * stepSize) / stepSize;
				double rest = Math.Round(Math.Abs((presentationValue - cut) * stepSize), 2);
				bool half = false;
				if (rest >= 0.25 && rest < 0.75)
				{
					half = true;
				}
				else if (rest >= 0.75)
				{
					cut += (presentationValue < 0.0 ? -1.0 : 1.0) / stepSize;
				}
				result = string.Format(string.Format("{{0:F{0}}}", this.decimalPlaces - 1), cut);
				if (half)
				{
					result += "5";
					this.textModifier = new V2DTextModifier();
					this.textModifier.AddModification(result.Length - 1, V2DTextModificationType.Superscript);
				}
			}
			else
			{
				result = string.Format(string.Format("{{0:F{0}}}", this.decimalPlaces), Math.Round(presentationValue, this.decimalPlaces));
			}

			if (this.showMeasureUnit && unit != null && unit.PresentationDescription != null)
			{
				result += " " + unit.PresentationDescription.Token;
			}
			return result;
		}

		/// <summary>
		/// Reads the defaults of the measure (its text, marks, lengths and how values are written)
		/// from the dialog category.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			this.textProps.ReadDefaults(eventArgs);
			this.textBehavior = (TextBehavior)category.GetValue<int>("MeasureTextBehavior", (int)this.textBehavior);
			this.marginStyle = (MarginStyle)category.GetValue<int>("MeasureMarginStyle", (int)this.marginStyle);
			this.guideLength = category.GetValue<double>("MeasureGuideLength", this.guideLength);
			this.marginLength = category.GetValue<double>("MeasureMarginLength", this.marginLength);
			this.extensionLength = category.GetValue<double>("MeasureExtensionLength", this.extensionLength);
			this.DecimalPlaces = category.GetValue<int>("MeasureDecimalPlaces", this.decimalPlaces);
			this.roundLastPlace05 = category.GetValue<bool>("MeasureRoundLastPlace05", this.roundLastPlace05);
			this.showMeasureUnit = category.GetValue<bool>("MeasureShowUnit", this.showMeasureUnit);
			this.useGlobalUnit = category.GetValue<bool>("MeasureUseGlobalUnit", this.useGlobalUnit);
			this.measureUnit = category.GetValue<byte>("MeasureUnit", this.measureUnit);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			this.textProps.WriteDefaults(eventArgs);
			category.SetValue("MeasureTextBehavior", (int)this.textBehavior);
			category.SetValue("MeasureMarginStyle", (int)this.marginStyle);
			category.SetValue("MeasureGuideLength", this.guideLength);
			category.SetValue("MeasureMarginLength", this.marginLength);
			category.SetValue("MeasureExtensionLength", this.extensionLength);
			category.SetValue("MeasureDecimalPlaces", this.decimalPlaces);
			category.SetValue("MeasureRoundLastPlace05", this.roundLastPlace05);
			category.SetValue("MeasureShowUnit", this.showMeasureUnit);
			category.SetValue("MeasureUseGlobalUnit", this.useGlobalUnit);
			category.SetValue("MeasureUnit", this.measureUnit);
			return category.Configuration.PersistChanges();
		}

		private void CopyOwnValuesTo(MeasureProperties target)
		{
			target.measureType = this.measureType;
			target.textProps = new TextProperties(this.textProps);
			target.textBehavior = this.textBehavior;
			target.marginStyle = this.marginStyle;
			target.guideLength = this.guideLength;
			target.marginLength = this.marginLength;
			target.extensionLength = this.extensionLength;
			target.lineProps = new LineProperties(this.lineProps);
			target.guideLineProps = new LineProperties(this.guideLineProps);
			target.marginLineProps = new LineProperties(this.marginLineProps);
			target.sectionGuideLineProps = new LineProperties(this.sectionGuideLineProps);
			target.heightFillProps = new FillProperties(this.heightFillProps);
			target.decimalPlaces = this.decimalPlaces;
			target.roundLastPlace05 = this.roundLastPlace05;
			target.showMeasureUnit = this.showMeasureUnit;
			target.useGlobalUnit = this.useGlobalUnit;
			target.measureUnit = this.measureUnit;
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			base.CopyValuesTo(destination);
			MeasureProperties target = destination as MeasureProperties;
			if (target != null && target != this)
			{
				this.CopyOwnValuesTo(target);
			}
		}

		public override object Clone()
		{
			return new MeasureProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("MeasureType", this.measureType);
			info.AddValue("TextProps", this.textProps);
			info.AddValue("TextBehavior", this.textBehavior);
			info.AddValue("MarginStyle", this.marginStyle);
			info.AddValue("GuideLength", this.guideLength);
			info.AddValue("MarginLength", this.marginLength);
			info.AddValue("ExtensionLength", this.extensionLength);
			info.AddValue("GuideLineProps", this.guideLineProps);
			info.AddValue("MarginLineProps", this.marginLineProps);
			info.AddValue("SectionGuideLineProps", this.sectionGuideLineProps);
			info.AddValue("HeightFillProps", this.heightFillProps);
			info.AddValue("LineProps", this.lineProps);
			info.AddValue("DecimalPlaces", this.decimalPlaces);
			info.AddValue("RoundLastPlace05", this.roundLastPlace05);
			info.AddValue("ShowMeasureUnit", this.showMeasureUnit);
			info.AddValue("UseGlobalUnit", this.useGlobalUnit);
			info.AddValue("MeasureUnit", this.measureUnit);
		}
	}
}
