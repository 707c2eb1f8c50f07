/*
 * Holds the drawing settings for one evaluation line: which sequence shapes to draw, amplitude
 * heights, temperature and flow step sizes, fill colours and transparency, a section label, three
 * text heights and a minimum point distance. The same sixteen fields travel four ways. The copy
 * constructor and CopyValuesTo both go through Copy. GetObjectData writes the fields under string
 * keys that the deserialization constructor reads back. ReadDefaults and WriteDefaults move them
 * to and from a configuration category through the PsiThermUtils helpers. A new field therefore
 * needs matching changes in Copy, GetObjectData, the deserialization constructor and both defaults
 * methods, with identical key strings in each pair.
 */
using System;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyGUI.Base;
using System.Runtime.Serialization;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.PsiTherm.Elements.Evaluation
{
	/// <summary>
	/// EvaluationLineProperties
	/// </summary>
	[Serializable]
	public class EvaluationLineProperties : AECProperties, ICloneable, ISerializable, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region fields

		/// <summary>
		/// Treated as a set of bit flags by HasCurve, HasTrapez and HasRectangle; the default
		/// Curvce gives a curve only.
		/// </summary>
		public eSequenceTyp seqType = eSequenceTyp.Curvce;

		/// <summary>
		/// ToolEvaluationLine passes this value to GetScaleBorder as the height of the preview
		/// border.
		/// </summary>
		private double maxAmplitudeHeight = 0.5;//Meter Default

		private double maxSymAmplitudeHeight = 0.2;//Meter Default

		private double stepKelvin = 1;

		private double stepFlow = 5;

		/// <summary>
		/// Has no initializer, so it starts as Mono (0).
		/// </summary>
		private eDepictionTyp depictionType;

		/// <summary>
		/// Colour is kept as a plain int, starts at 0, and is exposed only through FillColorAsInt.
		/// </summary>
		private int fillColor;

		private double fillTransparentFactor = 1;

		private int fillSymColor;

		private double fillSymTransparentFactor = 0.5;

		/// <summary>
		/// Starts empty; ToolEvaluationLine overwrites it with "L" plus a running count when it
		/// creates an element.
		/// </summary>
		private string sectionNumber = string.Empty;
		private string sectionCaption = string.Empty;

		private double textHeight1 = 0.1;//meter Default

		private double textHeight2 = 0.075;//meter Default

		private double textHeight3 = 0.075;//meter Default

		private double minPointDistance = 0.01;

		#endregion fields

		#region enum

		/// <summary>
		/// Curvce, Trapez and Rectangle occupy separate bits (1, 2, 4), so a value such as 3 or 7
		/// can combine shapes, and None (0) makes every Has* test false.
		/// </summary>
		public enum eSequenceTyp { None = 0, Curvce = 1, Trapez = 2, Rectangle = 4 }
		/// <summary>
		/// Stored in the configuration as an int and cast back when read.
		/// </summary>
		public enum eDepictionTyp { Mono = 0, Colorred = 1 }

		#endregion enum

		#region ctor

		/// <summary>
		/// Initializes a new instance of the <see cref="EvaluationLineProperties"/> class.
		/// </summary>
		/// <param name="baseObjectType"></param>
		/// <param name="subType"></param>
		public EvaluationLineProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		/// <summary>
		/// This Constructor is needed for cloning and CloneInternal().
		/// </summary>
		/// <param name="source">The source.</param>
		public EvaluationLineProperties(EvaluationLineProperties source)
			: base(source)
		{
			// base(source) has already copied the base-class state, so only the fields declared
			// here are copied.
			Copy(source);
		}

		/// <summary>
		/// This Constructor is needed for Deserialization.
		/// </summary>
		/// <param name="info">A <see cref="SerializationInfo"/>.</param>
		/// <param name="context">The <see cref="StreamingContext"/>.</param>
		protected EvaluationLineProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// The reads run in order inside one try, so the first missing key stops the rest.
			// Fields read before it keep the stored values, and every later field keeps its
			// initializer default. For example, a stream without "SectionCaption" leaves
			// SectionNumber, the three text heights and MinPointDistance at their defaults even if
			// those keys were stored.
			try
			{
				maxSymAmplitudeHeight = (double)info.GetValue("MaxSymAmplitudeHeight", typeof(double));
				fillSymColor = (int)info.GetValue("FillSymColor", typeof(int));
				fillSymTransparentFactor = (double)info.GetValue("FillSymTransparentFactor", typeof(double));
				// Written as the enum type by GetObjectData, so it is read back with the same
				// type.
				this.seqType = (eSequenceTyp)info.GetValue("SequenceTyp", typeof(eSequenceTyp));
				maxAmplitudeHeight = (double)info.GetValue("MaxAmplitudeHeight", typeof(double));
				stepKelvin = (double)info.GetValue("StepKelvin", typeof(double));
				stepFlow = (double)info.GetValue("StepFlow", typeof(double));
				depictionType = (eDepictionTyp)info.GetValue("DepictionType", typeof(eDepictionTyp));
				fillColor = (int)info.GetValue("FillColor", typeof(int));
				fillTransparentFactor = (double)info.GetValue("FillTransparentFactor", typeof(double));

				sectionCaption = (string)info.GetValue("SectionCaption", typeof(string));
				sectionNumber = (string)info.GetValue("SectionNumber", typeof(string));

				textHeight1 = (double)info.GetValue("TextHeight1", typeof(double));
				textHeight2 = (double)info.GetValue("TextHeight2", typeof(double));
				textHeight3 = (double)info.GetValue("TextHeight3", typeof(double));
				minPointDistance = (double)info.GetValue("MinPointDistance", typeof(double));
			}
			catch
			{
				//Default is assigned if no data was stored.
			}
		}

		#endregion ctor

		#region properties

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaSequenceTypes", AssignablePropertyType.Normal)]
		public eSequenceTyp SequenceTyp
		{
			get { return this.seqType; }
			set
			{
				seqType = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaMaxAmplitudeSkale", AssignablePropertyType.Normal)]
		public double MaxAmplitudeHeight
		{
			get { return this.maxAmplitudeHeight; }
			set
			{
				maxAmplitudeHeight = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaMaxAmplitudeSym", AssignablePropertyType.Normal)]
		public double MaxSymAmplitudeHeight
		{
			get { return this.maxSymAmplitudeHeight; }
			set
			{
				maxSymAmplitudeHeight = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaStepKelvin", AssignablePropertyType.Normal)]
		public double StepKelvin
		{
			get { return this.stepKelvin; }
			set
			{
				stepKelvin = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaStepFlow", AssignablePropertyType.Normal)]
		public double StepFlow
		{
			get { return this.stepFlow; }
			set
			{
				stepFlow = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaDepictionType", AssignablePropertyType.Normal)]
		public eDepictionTyp DepictionType
		{
			get { return this.depictionType; }
			set
			{
				depictionType = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaFillColor", AssignablePropertyType.Normal)]
		public int FillColorAsInt
		{
			get { return this.fillColor; }
			set
			{
				fillColor = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaFillTransparentFactor", AssignablePropertyType.Normal)]
		public double FillTransparentFactor
		{
			get { return this.fillTransparentFactor; }
			set
			{
				fillTransparentFactor = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaFillColorSym", AssignablePropertyType.Normal)]
		public int FillSymColorAsInt
		{
			get { return this.fillSymColor; }
			set
			{
				fillSymColor = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaFillTransparentFactorSym", AssignablePropertyType.Normal)]
		public double FillSymTransparentFactor
		{
			get { return this.fillSymTransparentFactor; }
			set
			{
				fillSymTransparentFactor = value;
			}
		}

		/// <summary>
		/// Unlike most properties here it carries no AssignablePropertyAttribute; the tool sets it
		/// to the "L&lt;n&gt;" label.
		/// </summary>
		public string SectionNumber
		{
			get { return this.sectionNumber; }
			set
			{
				sectionNumber = value;
			}
		}

		public string SectionCaption
		{
			get { return this.sectionCaption; }
			set
			{
				sectionCaption = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaTextHeight1", AssignablePropertyType.Normal)]
		public double TextHeight1
		{
			get { return this.textHeight1; }
			set
			{
				textHeight1 = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaTextHeight2", AssignablePropertyType.Normal)]
		public double TextHeight2
		{
			get { return this.textHeight2; }
			set
			{
				textHeight2 = value;
			}
		}

		[AssignablePropertyAttribute(typeof(ResourceHelper), "strEvaTextHeight3", AssignablePropertyType.Normal)]
		public double TextHeight3
		{
			get { return this.textHeight3; }
			set
			{
				textHeight3 = value;
			}
		}

		/// <summary>
		/// Also has no AssignablePropertyAttribute, like SectionNumber and SectionCaption.
		/// </summary>
		public double MinPointDistance
		{
			get { return this.minPointDistance; }
			set
			{
				minPointDistance = value;
			}
		}

		public bool HasCurve
		{
			get
			{
				// Masks out the Curvce bit. With SequenceTyp = Curvce | Rectangle (5), 5 & 1 = 1
				// gives true here, while HasTrapez gives 5 & 2 = 0, which is false.
				return ((SequenceTyp & eSequenceTyp.Curvce) == eSequenceTyp.Curvce);
			}
		}

		public bool HasTrapez
		{
			get
			{
				return ((SequenceTyp & eSequenceTyp.Trapez) == eSequenceTyp.Trapez);
			}
		}

		public bool HasRectangle
		{
			get
			{
				return ((SequenceTyp & eSequenceTyp.Rectangle) == eSequenceTyp.Rectangle);
			}
		}
		
		#endregion properties

		#region methods

		/// <summary>
		/// Assigns all sixteen fields declared in this class directly from source and leaves
		/// base-class state to the callers. Both the copy constructor and CopyValuesTo use it.
		/// </summary>
		private void Copy(EvaluationLineProperties source)
		{
			maxSymAmplitudeHeight = source.maxSymAmplitudeHeight;
			this.fillSymColor = source.fillSymColor;
			this.fillSymTransparentFactor = source.fillSymTransparentFactor;

			seqType = source.seqType;
			maxAmplitudeHeight = source.maxAmplitudeHeight;
			this.stepKelvin = source.stepKelvin;
			this.stepFlow = source.stepFlow;
			this.depictionType = source.depictionType;
			this.fillColor = source.fillColor;
			this.fillTransparentFactor = source.fillTransparentFactor;
			this.sectionCaption = source.sectionCaption;
			this.sectionNumber = source.sectionNumber;
			this.textHeight1 = source.textHeight1;
			this.textHeight2 = source.textHeight2;
			this.textHeight3 = source.textHeight3;
			this.minPointDistance = source.minPointDistance;
		}

		/// <summary>
		/// Populates a specified <see cref="SerializationInfo"/> with the data needed to serialize the current object.
		/// </summary> 
		/// <param name="info">A <see cref="SerializationInfo"/> to be serialized which holds the serialization data for the current object.</param>
		/// <param name="context">The destinations for this serialization (See MSDN for an explanation of <see cref="StreamingContext"/>).</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// add the serialized base class properties, which are serialized themselves
			base.GetObjectData(info, context);
			// Each key must match the string read in the deserialization constructor exactly, or
			// that field and every field read after it fall back to defaults on load.
			info.AddValue("MaxSymAmplitudeHeight", maxSymAmplitudeHeight);
			info.AddValue("FillSymColor", this.fillSymColor);
			info.AddValue("FillSymTransparentFactor", this.fillSymTransparentFactor);
			// The enum is added as its own type, which matches the typeof(eSequenceTyp) read on
			// load.
			info.AddValue("SequenceTyp", this.seqType);
			info.AddValue("MaxAmplitudeHeight", maxAmplitudeHeight);
			info.AddValue("StepKelvin", this.stepKelvin);
			info.AddValue("StepFlow", this.stepFlow);
			info.AddValue("DepictionType", this.depictionType);
			info.AddValue("FillColor", this.fillColor);
			info.AddValue("FillTransparentFactor", this.fillTransparentFactor);
			info.AddValue("SectionCaption", this.sectionCaption);
			info.AddValue("SectionNumber", this.sectionNumber);
			info.AddValue("TextHeight1", this.textHeight1);
			info.AddValue("TextHeight2", this.textHeight2);
			info.AddValue("TextHeight3", this.textHeight3);
			info.AddValue("MinPointDistance", this.minPointDistance);
		}

		#endregion methods

		#region ICloneable Member

		/// <summary>
		/// Creates a deep copy of the current <b>EvaluationLineProperties</b>.
		/// </summary>
		/// <returns> 
		/// 	<br>   1. If LogicProperties are implemented, you must create a new instance of </br> 
		/// 	<br>      these like.</br>  
		/// 	<br>   2. Terminating call must be like return new (this). </br>  
		/// </returns> 
		public override object Clone()
		{
			// Goes through the copy constructor, so the base state is copied by base(source) and
			// this class's fields by Copy.
			return new EvaluationLineProperties(this);
		}

		#endregion ICloneable Member

		#region IValueReceiver Members and helpers
		/// <summary>
		/// Copies the current values into the given Object.
		/// </summary>
		/// <param name="destination"></param>
		public override void CopyValuesTo(CyDialogData destination)
		{
			// A null destination is rejected before anything is copied.
			if (destination == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException("destination");
			}

			// Copying an object onto itself would change nothing, so it returns early.
			if (destination == this)
			{
				return;
			}

			// A non-null destination of any other type makes this direct cast throw
			// InvalidCastException.
			EvaluationLineProperties dest = (EvaluationLineProperties)destination;

			if (dest == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentException("destination must be castable into an EvaluationLineProperties", "destination");
			}

			// Base-class values are copied first, then dest.Copy(this) pulls this class's sixteen
			// fields into the destination.
			base.CopyValuesTo(destination);

			dest.Copy(this);
		}
		#endregion

		#region ICyDialogPageProvider Member

		/// <summary>
		/// Adds no pages of its own; it raises the adding and added notifications with the same
		/// args object and always returns true.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventargs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(eventargs); //let others add their own specific pages
			FireAddedDialogPages(eventargs); //let others add their own specific pages
			return true;
		}
		#endregion ICyDialogPageProvider Member

		#region ICyDialogDefaultsProvider Member

		/// <summary>
		/// Each helper receives the field by ref and writes the configured value into it. The
		/// method returns true only when a configuration category exists. If an exception occurs,
		/// it logs the stack trace and returns false, and any fields already read keep their new
		/// values.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			try
			{
				bool retVal = false;
				CyConfigCategory configCategory = eventArgs.ConfigCategory;
				if (configCategory != null)
				{
					//MaxSymAmplitudeHeight
					Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "MaxSymAmplitudeHeight", ref maxSymAmplitudeHeight);
					Utils.PsiThermUtils.GetConfigValueInt(configCategory, "FillSymColor", ref fillSymColor);
					Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "FillSymTransparentFactor", ref fillSymTransparentFactor);
					
					// An enum field cannot be passed as a ref int, so its current value goes
					// through a temporary int that is cast back afterwards.
					int dummy1 = (int)this.seqType;
					Utils.PsiThermUtils.GetConfigValueInt(configCategory, "SequenceTyp", ref dummy1);
					this.seqType = (eSequenceTyp)dummy1;

					//MaxAmplitudeHeight
					Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "MaxAmplitudeHeight", ref maxAmplitudeHeight);

					Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "StepKelvin", ref stepKelvin);
					Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "StepFlow", ref stepFlow);
					// Unlike the sequence type, this temporary starts at 0 (Mono) rather than at
					// the current depictionType, so whatever the helper leaves in it becomes the
					// new value.
					int dummy2 = 0;
					Utils.PsiThermUtils.GetConfigValueInt(configCategory, "DepictionType", ref dummy2);
					depictionType = (eDepictionTyp)dummy2;
					Utils.PsiThermUtils.GetConfigValueInt(configCategory, "FillColor", ref fillColor);
					Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "FillTransparentFactor", ref fillTransparentFactor);

					Utils.PsiThermUtils.GetConfigValueString(configCategory, "SectionCaption", ref sectionCaption);
					Utils.PsiThermUtils.GetConfigValueString(configCategory, "SectionNumber", ref sectionNumber);

					Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "TextHeight1", ref textHeight1);
					Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "TextHeight2", ref textHeight2);
					Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "TextHeight3", ref textHeight3);
					Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "MinPointDistance", ref minPointDistance);
					retVal = true;
				}
				return retVal;
			}
			catch (Exception exception)
			{
				// Only the stack trace is logged, not the exception message.
				Logging.Log(this, exception.StackTrace, LoggingType.Error);
				return false;
			}
		}

		/// <summary>
		/// Mirrors ReadDefaults key for key and returns false when there is no configuration
		/// category or when an exception is caught and logged.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			try
			{
				CyConfigCategory configCategory = eventArgs.ConfigCategory;
				if (configCategory != null)
				{
					//MaxSymAmplitudeHeight
					Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "MaxSymAmplitudeHeight", maxSymAmplitudeHeight);
					Utils.PsiThermUtils.SetConfigValueInt(configCategory, "FillSymColor", fillSymColor);
					Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "FillSymTransparentFactor", fillSymTransparentFactor);
					// Written as an int so that ReadDefaults can read it back through
					// GetConfigValueInt.
					Utils.PsiThermUtils.SetConfigValueInt(configCategory, "SequenceTyp", (int)seqType);

					//MaxAmplitudeHeight
					Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "MaxAmplitudeHeight", maxAmplitudeHeight);

					Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "StepKelvin", this.stepKelvin);
					Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "StepFlow", this.stepFlow);
					Utils.PsiThermUtils.SetConfigValueInt(configCategory, "DepictionType", (int)this.depictionType);
					Utils.PsiThermUtils.SetConfigValueInt(configCategory, "FillColor", this.fillColor);
					Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "FillTransparentFactor", this.fillTransparentFactor);

					Utils.PsiThermUtils.SetConfigValueString(configCategory, "SectionCaption", this.sectionCaption);
					Utils.PsiThermUtils.SetConfigValueString(configCategory, "SectionNumber", this.sectionNumber);

					Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "TextHeight1", this.textHeight1);
					Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "TextHeight2", this.textHeight2);
					Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "TextHeight3", this.textHeight3);
					Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "MinPointDistance", minPointDistance);

					return true;
				}
				else
				{
					return false;
				}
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
