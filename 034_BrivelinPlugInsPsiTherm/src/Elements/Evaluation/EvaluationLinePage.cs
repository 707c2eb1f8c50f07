/*
 * A property page that shows and edits an EvaluationLineProperties object held in Data.
 * UpdateDialogData moves values in both directions: called with false, it fills the controls from
 * the object; called with true, it writes the controls back to the object. The updatingDialogData
 * flag blocks re-entry during either pass. The two transparency sliders also write their factor
 * straight to the object when the mouse is released, outside that pass. InitializeComponent builds
 * the layout and wires those slider handlers.
 */
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.PrilaZo;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinToolTip;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Brivelin.PlugIns.PsiTherm.Elements.Evaluation
{
	public class EvaluationLinePage : CyUserDialogPage
	{
		private System.ComponentModel.IContainer components;

		private UltraGroupBox utaSection;

		/// <summary>
		/// Holds TextHeight1; numericEditor7 and numericEditor5 hold TextHeight2 and TextHeight3.
		/// </summary>
		private NumericEditor numericEditor8;

		private UltraLabel lblMaxAmplitudeheight;

		private UltraLabel lblSectionNumber;

		private UltraTextEditor textEditSectionText;

		private UltraGroupBox uGroupBox2;

		private UltraLabel lblfhoehemaxhoRl;

		private UltraLabel lblfhoehemaxhoRr;

		private NumericEditor numericEditor7;

		private UltraGroupBox uGroupBox3;

		private UltraCheckEditor chkBoxSquare;

		private UltraCheckEditor chkBoxTrapez;

		private UltraCheckEditor chkBoxCurve;

		private UltraGroupBox uGroupBox4;

		private UltraLabel lblInvertingLeft;

		/// <summary>
		/// Holds MaxAmplitudeHeight; numericEditor2, numericEditor3 and numericEditor4 hold
		/// StepKelvin, StepFlow and MaxSymAmplitudeHeight.
		/// </summary>
		private NumericEditor numericEditor1;

		private UltraToolTipManager ultraToolTipManager1;

		private UltraGroupBox uGroupBox1;

		private UltraRadioButton radioBtnMono;

		private UltraRadioButton radioBtnColored;

		/// <summary>
		/// Slider value is a percentage, limited to 10 to 100 by its designer settings; the stored
		/// FillTransparentFactor is this value divided by 100.
		/// </summary>
		private UltraTrackBar trackBarFillColor;

		private UltraLabel lblTransparent;

		private NumericEditor numericEditor2;

		private UltraLabel lblFullAmplitude;

		private UltraLabel lblShowAreaShow;

		private UltraLabel lblHoehedesdasbild2;

		private ColorSelector colorSelectorFill;

		private UltraTextEditor textEditSectionNumber;

		private UltraGroupBox ultraGroupBox1;

		private UltraLabel lblHoehedesdasbild;

		private NumericEditor numericEditor4;

		private UltraGroupBox uGroupBox5;

		private UltraTrackBar ultraTrackBarSymFillColor;

		private UltraLabel ultraLabel1;

		private ColorSelector colorSelectorSymFill;

		private UltraLabel lblMaHegde;

		private UltraLabel ultraLabel2;

		private NumericEditor numericEditor5;

		private UltraGroupBox uGroupBox7;

		private NumericEditor numericEditor3;

		private UltraLabel lblTransparent2;

		private UltraLabel ultraLabel4;

		/// <summary>
		/// updates the data with the dialog data
		/// </summary>
		/// <param name="updateDialogData">true if dialog data is to be updated</param>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			try
			{
				// A call that arrives while a pass is running returns None without touching the
				// controls or the data.
				if (updatingDialogData)
				{
					return UpdateDialogDataResult.None;
				}

				EvaluationLineProperties evaluationLineProperties = Data as EvaluationLineProperties;
				// Without an EvaluationLineProperties in Data there is nothing to bind, and this
				// is reported as NothingChanged.
				if (null == evaluationLineProperties)
				{
					return UpdateDialogDataResult.NothingChanged;
				}

				UpdateDialogDataResult result = UpdateDialogDataResult.None;

				// Set before any control or data member is touched, so the slider MouseUp handlers
				// skip their writes; it is reset on both the normal path and the exception path.
				updatingDialogData = true;
				if (!updateDialogData)
				{
					// Load direction, object to controls. The check boxes read three separate Has
					// flags, while the save branch writes them back as one combined SequenceTyp.
					chkBoxCurve.Checked = evaluationLineProperties.HasCurve;
					chkBoxTrapez.Checked = evaluationLineProperties.HasTrapez;
					chkBoxSquare.Checked = evaluationLineProperties.HasRectangle;
					numericEditor1.Value = evaluationLineProperties.MaxAmplitudeHeight;
					numericEditor2.Value = evaluationLineProperties.StepKelvin;
					numericEditor3.Value = evaluationLineProperties.StepFlow;
					numericEditor4.Value = evaluationLineProperties.MaxSymAmplitudeHeight;
					// If DepictionType matches neither value, both radio buttons end up unchecked.
					radioBtnMono.Checked = evaluationLineProperties.DepictionType == EvaluationLineProperties.eDepictionTyp.Mono;
					radioBtnColored.Checked = evaluationLineProperties.DepictionType == EvaluationLineProperties.eDepictionTyp.Colorred;

					// A stored colour of 0 is treated as unset and replaced in the data object
					// itself, so loading can change the data: Coral for the main fill, LightCyan
					// for the sign-change fill.
					if (evaluationLineProperties.FillColorAsInt == 0)
					{
						evaluationLineProperties.FillColorAsInt = Color.Coral.ToArgb();
					}
					if (evaluationLineProperties.FillSymColorAsInt == 0)
					{
						evaluationLineProperties.FillSymColorAsInt = Color.LightCyan.ToArgb();
					}

					colorSelectorFill.Color = Color.FromArgb(evaluationLineProperties.FillColorAsInt);

					try
					{
						// A factor of 0.35 becomes 35. If the assignment throws, the catch resets
						// both the data and the slider to MaxValue; with 100 that gives a factor
						// of 1.0.
						trackBarFillColor.Value = (int)(evaluationLineProperties.FillTransparentFactor * 100);
					}
					catch
					{
						evaluationLineProperties.FillTransparentFactor = trackBarFillColor.MaxValue / 100.0;
						trackBarFillColor.Value = trackBarFillColor.MaxValue;
					}

					colorSelectorSymFill.Color = Color.FromArgb(evaluationLineProperties.FillSymColorAsInt);

					try
					{
						// Same conversion and fallback as above, applied to the sign-change fill
						// slider.
						ultraTrackBarSymFillColor.Value = (int)(evaluationLineProperties.FillSymTransparentFactor * 100);
					}
					catch
					{
						evaluationLineProperties.FillSymTransparentFactor = ultraTrackBarSymFillColor.MaxValue / 100.0;
						ultraTrackBarSymFillColor.Value = ultraTrackBarSymFillColor.MaxValue;
					}

					textEditSectionText.Text = evaluationLineProperties.SectionCaption;
					textEditSectionNumber.Text = evaluationLineProperties.SectionNumber;

					numericEditor8.Value = evaluationLineProperties.TextHeight1;
					numericEditor7.Value = evaluationLineProperties.TextHeight2;
					numericEditor5.Value = evaluationLineProperties.TextHeight3;

					// Only the controls were refreshed, so the caller is told the data is
					// unchanged.
					result = UpdateDialogDataResult.DialogOnlyChanged;
				}
				else
				{
					// Save direction: start from None and OR in one flag per checked box. For
					// example, Curve and Square checked gives Curvce | Rectangle, and no box
					// checked leaves None.
					evaluationLineProperties.SequenceTyp = EvaluationLineProperties.eSequenceTyp.None;
					if (chkBoxCurve.Checked) evaluationLineProperties.SequenceTyp |= EvaluationLineProperties.eSequenceTyp.Curvce;
					if (chkBoxTrapez.Checked) evaluationLineProperties.SequenceTyp |= EvaluationLineProperties.eSequenceTyp.Trapez;
					if (chkBoxSquare.Checked) evaluationLineProperties.SequenceTyp |= EvaluationLineProperties.eSequenceTyp.Rectangle;


					evaluationLineProperties.MaxAmplitudeHeight = numericEditor1.Value;
					evaluationLineProperties.StepKelvin = numericEditor2.Value;
					evaluationLineProperties.StepFlow = numericEditor3.Value;
					evaluationLineProperties.MaxSymAmplitudeHeight = numericEditor4.Value;

					// Any state other than Mono checked, including neither radio button set, saves
					// Colorred.
					if (radioBtnMono.Checked)
					{
						evaluationLineProperties.DepictionType = EvaluationLineProperties.eDepictionTyp.Mono;
					}
					else
					{
						evaluationLineProperties.DepictionType = EvaluationLineProperties.eDepictionTyp.Colorred;
					}

					evaluationLineProperties.FillColorAsInt = colorSelectorFill.Color.ToArgb();
					// A slider value of 50 stores 0.5; because the slider holds integers, the
					// factor always moves in steps of 0.01.
					evaluationLineProperties.FillTransparentFactor = trackBarFillColor.Value / 100.0;
					evaluationLineProperties.FillSymColorAsInt = colorSelectorSymFill.Color.ToArgb();
					evaluationLineProperties.FillSymTransparentFactor = ultraTrackBarSymFillColor.Value / 100.0;
					evaluationLineProperties.SectionCaption = textEditSectionText.Text;
					evaluationLineProperties.SectionNumber = textEditSectionNumber.Text;
					evaluationLineProperties.TextHeight1 = numericEditor8.Value;
					evaluationLineProperties.TextHeight2 = numericEditor7.Value;
					evaluationLineProperties.TextHeight3 = numericEditor5.Value;


					result = UpdateDialogDataResult.DataChanged;
				}


				updatingDialogData = false;

				return result;
			}
			catch (Exception ex)
			{
				// The flag must be cleared here as well, or every later call would stop at the
				// guard and return None. Only the stack trace is logged, and any changes already
				// applied before the exception stay in place.
				updatingDialogData = false;
				Logging.Log(this, ex.StackTrace, LoggingType.System);
				return UpdateDialogDataResult.None;
			}
		}


		/// <summary>
		/// Writes the fill transparency as soon as the slider is released, so Data reflects it
		/// before the next save pass; the write is skipped while a pass is running.
		/// </summary>
		private void trackBarFillColor_MouseUp(object sender, MouseEventArgs e)
		{
			if (!updatingDialogData)
			{
				EvaluationLineProperties evaluationLineProperties = Data as EvaluationLineProperties;
				if (null == evaluationLineProperties)
				{
					return;
				}

				evaluationLineProperties.FillTransparentFactor = trackBarFillColor.Value / 100.0;
			}
		}

		/// <summary>
		/// Same immediate write for the sign-change fill slider, into FillSymTransparentFactor.
		/// </summary>
		private void ultraTrackBarSymFillColor_MouseUp(object sender, MouseEventArgs e)
		{
			if (!updatingDialogData)
			{
				EvaluationLineProperties evaluationLineProperties = Data as EvaluationLineProperties;
				if (null == evaluationLineProperties)
				{
					return;
				}

				evaluationLineProperties.FillSymTransparentFactor = ultraTrackBarSymFillColor.Value / 100.0;
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				// components owns ultraToolTipManager1, which InitializeComponent creates with it
				// as its container.
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			global::Infragistics.Win.Appearance appearance4 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.Appearance appearance5 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.Appearance appearance6 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.Appearance appearance7 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.Appearance appearance3 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.UltraWinToolTip.UltraToolTipInfo ultraToolTipInfo3 = new global::Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Curve", Infragistics.Win.ToolTipImage.Default, null, Infragistics.Win.DefaultableBoolean.Default);
			global::Infragistics.Win.UltraWinToolTip.UltraToolTipInfo ultraToolTipInfo4 = new global::Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Trapez", Infragistics.Win.ToolTipImage.Default, null, Infragistics.Win.DefaultableBoolean.Default);
			global::Infragistics.Win.UltraWinToolTip.UltraToolTipInfo ultraToolTipInfo5 = new global::Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Rechteck", Infragistics.Win.ToolTipImage.Default, null, Infragistics.Win.DefaultableBoolean.Default);
			global::Infragistics.Win.Appearance appearance14 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.UltraWinToolTip.UltraToolTipInfo ultraToolTipInfo7 = new global::Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Flächenfarbe", Infragistics.Win.ToolTipImage.Default, null, Infragistics.Win.DefaultableBoolean.Default);
			global::Infragistics.Win.Appearance appearance15 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.Appearance appearance16 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.Appearance appearance17 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.UltraWinToolTip.UltraToolTipInfo ultraToolTipInfo8 = new global::Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Flächenfarbe", Infragistics.Win.ToolTipImage.Default, null, Infragistics.Win.DefaultableBoolean.Default);
			global::Infragistics.Win.Appearance appearance18 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.Appearance appearance20 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.Appearance appearance21 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.Appearance appearance22 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.Appearance appearance24 = new global::Infragistics.Win.Appearance();
			global::Infragistics.Win.Appearance appearance25 = new global::Infragistics.Win.Appearance();
			this.utaSection = new Infragistics.Win.Misc.UltraGroupBox();
			this.textEditSectionNumber = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
			this.uGroupBox2 = new Infragistics.Win.Misc.UltraGroupBox();
			this.ultraLabel2 = new Infragistics.Win.Misc.UltraLabel();
			this.numericEditor5 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblfhoehemaxhoRr = new Infragistics.Win.Misc.UltraLabel();
			this.numericEditor7 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblfhoehemaxhoRl = new Infragistics.Win.Misc.UltraLabel();
			this.numericEditor8 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.textEditSectionText = new Infragistics.Win.UltraWinEditors.UltraTextEditor();
			this.lblSectionNumber = new Infragistics.Win.Misc.UltraLabel();
			this.lblMaxAmplitudeheight = new Infragistics.Win.Misc.UltraLabel();
			this.uGroupBox3 = new Infragistics.Win.Misc.UltraGroupBox();
			this.chkBoxSquare = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.chkBoxTrapez = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.chkBoxCurve = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.uGroupBox4 = new Infragistics.Win.Misc.UltraGroupBox();
			this.numericEditor2 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblInvertingLeft = new Infragistics.Win.Misc.UltraLabel();
			this.lblFullAmplitude = new Infragistics.Win.Misc.UltraLabel();
			this.lblShowAreaShow = new Infragistics.Win.Misc.UltraLabel();
			this.numericEditor1 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.ultraToolTipManager1 = new Infragistics.Win.UltraWinToolTip.UltraToolTipManager(this.components);
			this.lblHoehedesdasbild = new Infragistics.Win.Misc.UltraLabel();
			this.uGroupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
			this.colorSelectorFill = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
			this.lblHoehedesdasbild2 = new Infragistics.Win.Misc.UltraLabel();
			this.trackBarFillColor = new Infragistics.Win.UltraWinEditors.UltraTrackBar();
			this.lblTransparent = new Infragistics.Win.Misc.UltraLabel();
			this.radioBtnColored = new Infragistics.Win.UltraWinEditors.UltraRadioButton();
			this.radioBtnMono = new Infragistics.Win.UltraWinEditors.UltraRadioButton();
			this.ultraGroupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
			this.ultraTrackBarSymFillColor = new Infragistics.Win.UltraWinEditors.UltraTrackBar();
			this.ultraLabel1 = new Infragistics.Win.Misc.UltraLabel();
			this.colorSelectorSymFill = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
			this.lblMaHegde = new Infragistics.Win.Misc.UltraLabel();
			this.numericEditor4 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.uGroupBox5 = new Infragistics.Win.Misc.UltraGroupBox();
			this.uGroupBox7 = new Infragistics.Win.Misc.UltraGroupBox();
			this.numericEditor3 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblTransparent2 = new Infragistics.Win.Misc.UltraLabel();
			this.ultraLabel4 = new Infragistics.Win.Misc.UltraLabel();
			((System.ComponentModel.ISupportInitialize)(this.utaSection)).BeginInit();
			this.utaSection.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.textEditSectionNumber)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox2)).BeginInit();
			this.uGroupBox2.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor5)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor7)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor8)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.textEditSectionText)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox3)).BeginInit();
			this.uGroupBox3.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.chkBoxSquare)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.chkBoxTrapez)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.chkBoxCurve)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox4)).BeginInit();
			this.uGroupBox4.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox1)).BeginInit();
			this.uGroupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.trackBarFillColor)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radioBtnColored)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.radioBtnMono)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).BeginInit();
			this.ultraGroupBox1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.ultraTrackBarSymFillColor)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor4)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox5)).BeginInit();
			this.uGroupBox5.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox7)).BeginInit();
			this.uGroupBox7.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor3)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// utaSection
			// 
			this.utaSection.Controls.Add(this.textEditSectionNumber);
			this.utaSection.Controls.Add(this.uGroupBox2);
			this.utaSection.Controls.Add(this.textEditSectionText);
			this.utaSection.Controls.Add(this.lblSectionNumber);
			this.utaSection.Controls.Add(this.lblMaxAmplitudeheight);
			this.utaSection.Location = new System.Drawing.Point(14, 169);
			this.utaSection.Name = "utaSection";
			this.utaSection.Size = new System.Drawing.Size(458, 334);
			this.utaSection.TabIndex = 0;
			this.utaSection.Text = "Abschnitt";
			// 
			// textEditSectionNumber
			// 
			this.textEditSectionNumber.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.textEditSectionNumber.Location = new System.Drawing.Point(206, 30);
			this.textEditSectionNumber.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.textEditSectionNumber.Name = "textEditSectionNumber";
			this.textEditSectionNumber.Size = new System.Drawing.Size(131, 28);
			this.textEditSectionNumber.TabIndex = 31;
			// 
			// uGroupBox2
			// 
			this.uGroupBox2.Controls.Add(this.ultraLabel2);
			this.uGroupBox2.Controls.Add(this.numericEditor5);
			this.uGroupBox2.Controls.Add(this.lblfhoehemaxhoRr);
			this.uGroupBox2.Controls.Add(this.numericEditor7);
			this.uGroupBox2.Controls.Add(this.lblfhoehemaxhoRl);
			this.uGroupBox2.Controls.Add(this.numericEditor8);
			this.uGroupBox2.Location = new System.Drawing.Point(14, 118);
			this.uGroupBox2.Name = "uGroupBox2";
			this.uGroupBox2.Size = new System.Drawing.Size(409, 150);
			this.uGroupBox2.TabIndex = 2;
			this.uGroupBox2.Text = "Textausgabe im Bild";
			// 
			// ultraLabel2
			// 
			appearance4.BackColor = System.Drawing.Color.Transparent;
			appearance4.TextVAlignAsString = "Middle";
			this.ultraLabel2.Appearance = appearance4;
			this.ultraLabel2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.ultraLabel2.Location = new System.Drawing.Point(7, 106);
			this.ultraLabel2.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.ultraLabel2.Name = "ultraLabel2";
			this.ultraLabel2.Size = new System.Drawing.Size(168, 31);
			this.ultraLabel2.TabIndex = 35;
			this.ultraLabel2.Text = "Temperatur";
			// 
			// numericEditor5
			// 
			this.numericEditor5.BackColor = System.Drawing.Color.Transparent;
			this.numericEditor5.DecimalPlaces = 3;
			this.numericEditor5.LabelWidth = 75;
			this.numericEditor5.Location = new System.Drawing.Point(183, 106);
			this.numericEditor5.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.numericEditor5.MaxValue = 500;
			this.numericEditor5.Name = "numericEditor5";
			this.numericEditor5.Size = new System.Drawing.Size(177, 32);
			this.numericEditor5.TabIndex = 34;
			this.numericEditor5.Value = 1;
			this.numericEditor5.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
			// 
			// lblfhoehemaxhoRr
			// 
			appearance5.BackColor = System.Drawing.Color.Transparent;
			appearance5.TextVAlignAsString = "Middle";
			this.lblfhoehemaxhoRr.Appearance = appearance5;
			this.lblfhoehemaxhoRr.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblfhoehemaxhoRr.Location = new System.Drawing.Point(7, 69);
			this.lblfhoehemaxhoRr.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblfhoehemaxhoRr.Name = "lblfhoehemaxhoRr";
			this.lblfhoehemaxhoRr.Size = new System.Drawing.Size(168, 31);
			this.lblfhoehemaxhoRr.TabIndex = 33;
			this.lblfhoehemaxhoRr.Text = "Massenstrom";
			// 
			// numericEditor7
			// 
			this.numericEditor7.BackColor = System.Drawing.Color.Transparent;
			this.numericEditor7.DecimalPlaces = 3;
			this.numericEditor7.LabelWidth = 75;
			this.numericEditor7.Location = new System.Drawing.Point(183, 69);
			this.numericEditor7.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.numericEditor7.MaxValue = 500;
			this.numericEditor7.Name = "numericEditor7";
			this.numericEditor7.Size = new System.Drawing.Size(177, 32);
			this.numericEditor7.TabIndex = 32;
			this.numericEditor7.Value = 1;
			this.numericEditor7.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
			// 
			// lblfhoehemaxhoRl
			// 
			appearance6.BackColor = System.Drawing.Color.Transparent;
			appearance6.TextVAlignAsString = "Middle";
			this.lblfhoehemaxhoRl.Appearance = appearance6;
			this.lblfhoehemaxhoRl.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblfhoehemaxhoRl.Location = new System.Drawing.Point(7, 33);
			this.lblfhoehemaxhoRl.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblfhoehemaxhoRl.Name = "lblfhoehemaxhoRl";
			this.lblfhoehemaxhoRl.Size = new System.Drawing.Size(168, 31);
			this.lblfhoehemaxhoRl.TabIndex = 31;
			this.lblfhoehemaxhoRl.Text = "Höhe";
			// 
			// numericEditor8
			// 
			this.numericEditor8.BackColor = System.Drawing.Color.Transparent;
			this.numericEditor8.DecimalPlaces = 3;
			this.numericEditor8.LabelWidth = 75;
			this.numericEditor8.Location = new System.Drawing.Point(183, 33);
			this.numericEditor8.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.numericEditor8.MaxValue = 500;
			this.numericEditor8.Name = "numericEditor8";
			this.numericEditor8.Size = new System.Drawing.Size(177, 32);
			this.numericEditor8.TabIndex = 21;
			this.numericEditor8.Value = 1;
			this.numericEditor8.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
			// 
			// textEditSectionText
			// 
			this.textEditSectionText.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.textEditSectionText.Location = new System.Drawing.Point(206, 69);
			this.textEditSectionText.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.textEditSectionText.Name = "textEditSectionText";
			this.textEditSectionText.Size = new System.Drawing.Size(217, 28);
			this.textEditSectionText.TabIndex = 30;
			this.textEditSectionText.Text = "textEditSectionText";
			// 
			// lblSectionNumber
			// 
			appearance7.TextVAlignAsString = "Middle";
			this.lblSectionNumber.Appearance = appearance7;
			this.lblSectionNumber.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblSectionNumber.Location = new System.Drawing.Point(21, 65);
			this.lblSectionNumber.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblSectionNumber.Name = "lblSectionNumber";
			this.lblSectionNumber.Size = new System.Drawing.Size(137, 35);
			this.lblSectionNumber.TabIndex = 29;
			this.lblSectionNumber.Text = "Höhe";
			// 
			// lblMaxAmplitudeheight
			// 
			appearance3.TextVAlignAsString = "Middle";
			this.lblMaxAmplitudeheight.Appearance = appearance3;
			this.lblMaxAmplitudeheight.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblMaxAmplitudeheight.Location = new System.Drawing.Point(21, 30);
			this.lblMaxAmplitudeheight.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblMaxAmplitudeheight.Name = "lblMaxAmplitudeheight";
			this.lblMaxAmplitudeheight.Size = new System.Drawing.Size(137, 35);
			this.lblMaxAmplitudeheight.TabIndex = 28;
			this.lblMaxAmplitudeheight.Text = "Abschnittstext";
			// 
			// uGroupBox3
			// 
			this.uGroupBox3.Controls.Add(this.chkBoxSquare);
			this.uGroupBox3.Controls.Add(this.chkBoxTrapez);
			this.uGroupBox3.Controls.Add(this.chkBoxCurve);
			this.uGroupBox3.Location = new System.Drawing.Point(15, 31);
			this.uGroupBox3.Name = "uGroupBox3";
			this.uGroupBox3.Size = new System.Drawing.Size(427, 115);
			this.uGroupBox3.TabIndex = 2;
			this.uGroupBox3.Text = "Kurvenform";
			// 
			// chkBoxSquare
			// 
			this.chkBoxSquare.Location = new System.Drawing.Point(18, 83);
			this.chkBoxSquare.Name = "chkBoxSquare";
			this.chkBoxSquare.Size = new System.Drawing.Size(292, 20);
			this.chkBoxSquare.TabIndex = 6;
			this.chkBoxSquare.Text = "Rechteck";
			ultraToolTipInfo3.ToolTipText = "Curve";
            this.ultraToolTipManager1.SetUltraToolTip(this.chkBoxSquare, ultraToolTipInfo3);
			// 
			// chkBoxTrapez
			// 
			this.chkBoxTrapez.Location = new System.Drawing.Point(17, 57);
			this.chkBoxTrapez.Name = "chkBoxTrapez";
			this.chkBoxTrapez.Size = new System.Drawing.Size(292, 20);
			this.chkBoxTrapez.TabIndex = 5;
			this.chkBoxTrapez.Text = "Trapez";
			ultraToolTipInfo4.ToolTipText = "Trapez";
            this.ultraToolTipManager1.SetUltraToolTip(this.chkBoxTrapez, ultraToolTipInfo4);
			// 
			// chkBoxCurve
			// 
			this.chkBoxCurve.Location = new System.Drawing.Point(17, 31);
			this.chkBoxCurve.Name = "chkBoxCurve";
			this.chkBoxCurve.Size = new System.Drawing.Size(373, 20);
			this.chkBoxCurve.TabIndex = 4;
			this.chkBoxCurve.Text = "Kurve";
			ultraToolTipInfo5.ToolTipText = "Rechteck";
            this.ultraToolTipManager1.SetUltraToolTip(this.chkBoxCurve, ultraToolTipInfo5);
			// 
			// uGroupBox4
			// 
			this.uGroupBox4.Controls.Add(this.uGroupBox7);
			this.uGroupBox4.Controls.Add(this.lblInvertingLeft);
			this.uGroupBox4.Controls.Add(this.numericEditor1);
			this.uGroupBox4.Location = new System.Drawing.Point(15, 152);
			this.uGroupBox4.Name = "uGroupBox4";
			this.uGroupBox4.Size = new System.Drawing.Size(427, 173);
			this.uGroupBox4.TabIndex = 2;
			this.uGroupBox4.Text = "Abscissenteilung";
			// 
			// uGroupBox7
			// 
			this.uGroupBox7.Controls.Add(this.numericEditor3);
			this.uGroupBox7.Controls.Add(this.lblTransparent2);
			this.uGroupBox7.Controls.Add(this.ultraLabel4);
			this.uGroupBox7.Controls.Add(this.numericEditor2);
			this.uGroupBox7.Controls.Add(this.lblFullAmplitude);
			this.uGroupBox7.Controls.Add(this.lblShowAreaShow);
			this.uGroupBox7.Location = new System.Drawing.Point(8, 64);
			this.uGroupBox7.Name = "uGroupBox7";
			this.uGroupBox7.Size = new System.Drawing.Size(406, 96);
			this.uGroupBox7.TabIndex = 36;
			this.uGroupBox7.Text = "Beeinflusst Kurve";
			// 
			// numericEditor3
			// 
			this.numericEditor3.BackColor = System.Drawing.Color.Transparent;
			this.numericEditor3.DecimalPlaces = 2;
			this.numericEditor3.LabelWidth = 60;
			this.numericEditor3.Location = new System.Drawing.Point(207, 61);
			this.numericEditor3.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.numericEditor3.MaxValue = 1000;
			this.numericEditor3.Name = "numericEditor3";
			this.numericEditor3.Size = new System.Drawing.Size(96, 32);
			this.numericEditor3.TabIndex = 32;
			this.numericEditor3.Value = 1;
			// 
			// lblTransparent2
			// 
			appearance14.TextVAlignAsString = "Middle";
			this.lblTransparent2.Appearance = appearance14;
			this.lblTransparent2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblTransparent2.Location = new System.Drawing.Point(11, 59);
			this.lblTransparent2.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblTransparent2.Name = "lblTransparent2";
			this.lblTransparent2.Size = new System.Drawing.Size(141, 32);
			this.lblTransparent2.TabIndex = 30;
			this.lblTransparent2.Text = "Temperatur:";
			// 
			// numericEditor2
			// 
			this.numericEditor2.BackColor = System.Drawing.Color.Transparent;
			this.numericEditor2.DecimalPlaces = 2;
			this.numericEditor2.LabelWidth = 60;
			this.numericEditor2.Location = new System.Drawing.Point(207, 28);
			this.numericEditor2.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.numericEditor2.MaxValue = 1000;
			this.numericEditor2.Name = "numericEditor2";
			this.numericEditor2.Size = new System.Drawing.Size(96, 32);
			this.numericEditor2.TabIndex = 29;
			this.numericEditor2.Value = 1;
			// 
			// lblShowAreaShow
			// 
			appearance15.TextVAlignAsString = "Middle";
			this.lblShowAreaShow.Appearance = appearance15;
			this.lblShowAreaShow.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblShowAreaShow.Location = new System.Drawing.Point(311, 25);
			this.lblShowAreaShow.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblShowAreaShow.Name = "lblShowAreaShow";
			this.lblShowAreaShow.Size = new System.Drawing.Size(42, 35);
			this.lblShowAreaShow.TabIndex = 28;
			this.lblShowAreaShow.Text = "K";
			// 
			// lblInvertingLeft
			// 
			appearance16.BackColor = System.Drawing.Color.Transparent;
			appearance16.TextVAlignAsString = "Middle";
			this.lblInvertingLeft.Appearance = appearance16;
			this.lblInvertingLeft.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblInvertingLeft.Location = new System.Drawing.Point(8, 28);
			this.lblInvertingLeft.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblInvertingLeft.Name = "lblInvertingLeft";
			this.lblInvertingLeft.Size = new System.Drawing.Size(192, 31);
			this.lblInvertingLeft.TabIndex = 35;
			this.lblInvertingLeft.Text = "Flächenfüllung:";
			ultraToolTipInfo7.ToolTipText = "Flächenfarbe";
            this.ultraToolTipManager1.SetUltraToolTip(this.lblInvertingLeft, ultraToolTipInfo7);
			// 
			// numericEditor1
			// 
			this.numericEditor1.BackColor = System.Drawing.Color.Transparent;
			this.numericEditor1.DecimalPlaces = 3;
			this.numericEditor1.LabelWidth = 75;
			this.numericEditor1.Location = new System.Drawing.Point(215, 27);
			this.numericEditor1.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.numericEditor1.MaxValue = 500;
			this.numericEditor1.Name = "numericEditor1";
			this.numericEditor1.Size = new System.Drawing.Size(177, 32);
			this.numericEditor1.TabIndex = 34;
			this.numericEditor1.Value = 1;
			this.numericEditor1.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
			// 
			// ultraToolTipManager1
			// 
			this.ultraToolTipManager1.ContainingControl = this;
			// 
			// lblHoehedesdasbild
			// 
			appearance17.BackColor = System.Drawing.Color.Transparent;
			appearance17.TextVAlignAsString = "Middle";
			this.lblHoehedesdasbild.Appearance = appearance17;
			this.lblHoehedesdasbild.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblHoehedesdasbild.Location = new System.Drawing.Point(19, 28);
			this.lblHoehedesdasbild.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblHoehedesdasbild.Name = "lblHoehedesdasbild";
			this.lblHoehedesdasbild.Size = new System.Drawing.Size(192, 31);
			this.lblHoehedesdasbild.TabIndex = 37;
			this.lblHoehedesdasbild.Text = "Flächenfüllung:";
			ultraToolTipInfo8.ToolTipText = "Flächenfarbe";
            this.ultraToolTipManager1.SetUltraToolTip(this.lblHoehedesdasbild, ultraToolTipInfo8);
			// 
			// uGroupBox1
			// 
			this.uGroupBox1.Controls.Add(this.colorSelectorFill);
			this.uGroupBox1.Controls.Add(this.lblHoehedesdasbild2);
			this.uGroupBox1.Controls.Add(this.trackBarFillColor);
			this.uGroupBox1.Controls.Add(this.lblTransparent);
			this.uGroupBox1.Controls.Add(this.radioBtnColored);
			this.uGroupBox1.Controls.Add(this.radioBtnMono);
			this.uGroupBox1.Location = new System.Drawing.Point(15, 330);
			this.uGroupBox1.Name = "uGroupBox1";
			this.uGroupBox1.Size = new System.Drawing.Size(424, 160);
			this.uGroupBox1.TabIndex = 2;
			this.uGroupBox1.Text = "Wertebanddarstellung";
			// 
			// colorSelectorFill
			// 
			this.colorSelectorFill.Color = System.Drawing.Color.White;
			this.colorSelectorFill.Location = new System.Drawing.Point(224, 58);
			this.colorSelectorFill.Name = "colorSelectorFill";
			this.colorSelectorFill.Size = new System.Drawing.Size(163, 21);
			this.colorSelectorFill.TabIndex = 31;
			// 
			// lblHoehedesdasbild2
			// 
			appearance18.TextVAlignAsString = "Middle";
			this.lblHoehedesdasbild2.Appearance = appearance18;
			this.lblHoehedesdasbild2.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblHoehedesdasbild2.Location = new System.Drawing.Point(38, 53);
			this.lblHoehedesdasbild2.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblHoehedesdasbild2.Name = "lblHoehedesdasbild2";
			this.lblHoehedesdasbild2.Size = new System.Drawing.Size(162, 32);
			this.lblHoehedesdasbild2.TabIndex = 30;
			this.lblHoehedesdasbild2.Text = "Farbe:";
			// 
			// trackBarFillColor
			// 
			this.trackBarFillColor.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.trackBarFillColor.AutoSize = false;
			this.trackBarFillColor.Location = new System.Drawing.Point(217, 116);
			this.trackBarFillColor.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.trackBarFillColor.MaxValue = 100;
			this.trackBarFillColor.MinValue = 10;
			this.trackBarFillColor.Name = "trackBarFillColor";
			this.trackBarFillColor.Size = new System.Drawing.Size(179, 32);
			this.trackBarFillColor.TabIndex = 29;
			this.trackBarFillColor.Value = 10;
			this.trackBarFillColor.ValueObject = 10;
			this.trackBarFillColor.MouseUp += new System.Windows.Forms.MouseEventHandler(this.trackBarFillColor_MouseUp);
			// 
			// lblTransparent
			// 
			appearance21.TextVAlignAsString = "Middle";
			this.lblTransparent.Appearance = appearance21;
			this.lblTransparent.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblTransparent.Location = new System.Drawing.Point(13, 116);
			this.lblTransparent.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblTransparent.Name = "lblTransparent";
			this.lblTransparent.Size = new System.Drawing.Size(162, 32);
			this.lblTransparent.TabIndex = 28;
			this.lblTransparent.Text = "Transparent:";
			// 
			// radioBtnColored
			// 
			this.radioBtnColored.Location = new System.Drawing.Point(15, 93);
			this.radioBtnColored.Name = "radioBtnColored";
			this.radioBtnColored.Size = new System.Drawing.Size(286, 20);
			this.radioBtnColored.TabIndex = 1;
			this.radioBtnColored.Text = "Farbig";
			// 
			// radioBtnMono
			// 
			this.radioBtnMono.Location = new System.Drawing.Point(14, 31);
			this.radioBtnMono.Name = "radioBtnMono";
			this.radioBtnMono.Size = new System.Drawing.Size(186, 20);
			this.radioBtnMono.TabIndex = 0;
			this.radioBtnMono.Text = "Monochrom";
			// 
			// uGroupBox5
			// 
			this.uGroupBox5.Controls.Add(this.uGroupBox3);
			this.uGroupBox5.Controls.Add(this.uGroupBox4);
			this.uGroupBox5.Controls.Add(this.uGroupBox1);
			this.uGroupBox5.Location = new System.Drawing.Point(492, 13);
			this.uGroupBox5.Name = "uGroupBox5";
			this.uGroupBox5.Size = new System.Drawing.Size(458, 496);
			this.uGroupBox5.TabIndex = 4;
			this.uGroupBox5.Text = "Linienblatt";
			// 
			// ultraGroupBox1
			// 
			this.ultraGroupBox1.Controls.Add(this.ultraTrackBarSymFillColor);
			this.ultraGroupBox1.Controls.Add(this.ultraLabel1);
			this.ultraGroupBox1.Controls.Add(this.colorSelectorSymFill);
			this.ultraGroupBox1.Controls.Add(this.lblHoehedesdasbild);
			this.ultraGroupBox1.Controls.Add(this.lblMaHegde);
			this.ultraGroupBox1.Controls.Add(this.numericEditor4);
			this.ultraGroupBox1.Location = new System.Drawing.Point(14, 13);
			this.ultraGroupBox1.Name = "ultraGroupBox1";
			this.ultraGroupBox1.Size = new System.Drawing.Size(458, 150);
			this.ultraGroupBox1.TabIndex = 3;
			this.ultraGroupBox1.Text = "Wertebandflächenausgabe bei Vorzeichenwechsel";
			// 
			// ultraTrackBarSymFillColor
			// 
			this.ultraTrackBarSymFillColor.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.ultraTrackBarSymFillColor.AutoSize = false;
			this.ultraTrackBarSymFillColor.Location = new System.Drawing.Point(226, 100);
			this.ultraTrackBarSymFillColor.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.ultraTrackBarSymFillColor.MaxValue = 100;
			this.ultraTrackBarSymFillColor.MinValue = 10;
			this.ultraTrackBarSymFillColor.Name = "ultraTrackBarSymFillColor";
			this.ultraTrackBarSymFillColor.Size = new System.Drawing.Size(168, 32);
			this.ultraTrackBarSymFillColor.TabIndex = 33;
			this.ultraTrackBarSymFillColor.Value = 10;
			this.ultraTrackBarSymFillColor.ValueObject = 10;
			this.ultraTrackBarSymFillColor.MouseUp += new System.Windows.Forms.MouseEventHandler(this.ultraTrackBarSymFillColor_MouseUp);
			// 
			// ultraLabel1
			// 
			appearance20.TextVAlignAsString = "Middle";
			this.ultraLabel1.Appearance = appearance20;
			this.ultraLabel1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.ultraLabel1.Location = new System.Drawing.Point(19, 100);
			this.ultraLabel1.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.ultraLabel1.Name = "ultraLabel1";
			this.ultraLabel1.Size = new System.Drawing.Size(162, 32);
			this.ultraLabel1.TabIndex = 32;
			this.ultraLabel1.Text = "Transparent:";
			// 
			// colorSelectorSymFill
			// 
			this.colorSelectorSymFill.Color = System.Drawing.Color.White;
			this.colorSelectorSymFill.Location = new System.Drawing.Point(226, 71);
			this.colorSelectorSymFill.Name = "colorSelectorSymFill";
			this.colorSelectorSymFill.Size = new System.Drawing.Size(163, 21);
			this.colorSelectorSymFill.TabIndex = 33;
			// 
			// lblMaHegde
			// 
			appearance22.TextVAlignAsString = "Middle";
			this.lblMaHegde.Appearance = appearance22;
			this.lblMaHegde.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblMaHegde.Location = new System.Drawing.Point(19, 66);
			this.lblMaHegde.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblMaHegde.Name = "lblMaHegde";
			this.lblMaHegde.Size = new System.Drawing.Size(162, 32);
			this.lblMaHegde.TabIndex = 32;
			this.lblMaHegde.Text = "Farbe:";
			// 
			// numericEditor4
			// 
			this.numericEditor4.BackColor = System.Drawing.Color.Transparent;
			this.numericEditor4.DecimalPlaces = 3;
			this.numericEditor4.LabelWidth = 75;
			this.numericEditor4.Location = new System.Drawing.Point(226, 27);
			this.numericEditor4.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.numericEditor4.MaxValue = 500;
			this.numericEditor4.Name = "numericEditor4";
			this.numericEditor4.Size = new System.Drawing.Size(177, 32);
			this.numericEditor4.TabIndex = 36;
			this.numericEditor4.Value = 1;
			this.numericEditor4.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Double;
			// 
			// lblFullAmplitude
			// 
			appearance24.TextVAlignAsString = "Middle";
			this.lblFullAmplitude.Appearance = appearance24;
			this.lblFullAmplitude.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.lblFullAmplitude.Location = new System.Drawing.Point(11, 26);
			this.lblFullAmplitude.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.lblFullAmplitude.Name = "lblFullAmplitude";
			this.lblFullAmplitude.Size = new System.Drawing.Size(141, 32);
			this.lblFullAmplitude.TabIndex = 27;
			this.lblFullAmplitude.Text = "Max. Höhe";
			// 
			// ultraLabel4
			// 
			appearance25.TextVAlignAsString = "Middle";
			this.ultraLabel4.Appearance = appearance25;
			this.ultraLabel4.ImeMode = System.Windows.Forms.ImeMode.NoControl;
			this.ultraLabel4.Location = new System.Drawing.Point(311, 58);
			this.ultraLabel4.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
			this.ultraLabel4.Name = "ultraLabel4";
			this.ultraLabel4.Size = new System.Drawing.Size(71, 35);
			this.ultraLabel4.TabIndex = 31;
			this.ultraLabel4.Text = "%";
			// 
			// EvaluationLinePage
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.uGroupBox5);
			this.Controls.Add(this.ultraGroupBox1);
			this.Controls.Add(this.utaSection);
			this.Name = "EvaluationLinePage";
			this.Size = new System.Drawing.Size(965, 517);
			((System.ComponentModel.ISupportInitialize)(this.utaSection)).EndInit();
			this.utaSection.ResumeLayout(false);
			this.utaSection.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.textEditSectionNumber)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox2)).EndInit();
			this.uGroupBox2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericEditor5)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor7)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor8)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.textEditSectionText)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox3)).EndInit();
			this.uGroupBox3.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.chkBoxSquare)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.chkBoxTrapez)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.chkBoxCurve)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox4)).EndInit();
			this.uGroupBox4.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericEditor2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox1)).EndInit();
			this.uGroupBox1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.trackBarFillColor)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radioBtnColored)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.radioBtnMono)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).EndInit();
			this.ultraGroupBox1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.ultraTrackBarSymFillColor)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numericEditor4)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox5)).EndInit();
			this.uGroupBox5.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.uGroupBox7)).EndInit();
			this.uGroupBox7.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericEditor3)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion
	}
}
