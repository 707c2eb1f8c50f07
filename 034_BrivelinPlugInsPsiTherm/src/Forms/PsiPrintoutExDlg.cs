/*
 * Dialog whose properties read and write its controls directly: a top border value and a checkbox
 * in one group, and a pixel width and height in another, each 50 to 9999 with a default of 50. A
 * third group has a button that opens picture settings for the detail properties given to the
 * constructor.
 */
using Torvolio.CyGUI.Base;
using FenviVan.MelvaTix.Tools;
using Brivelin.PlugIns.PsiTherm.Elements;
using Infragistics.Win.Misc;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Brivelin.PlugIns.PsiTherm.Forms
{
	public class PsiPrintoutExDlg : CyDialog
	{
		/// <summary>
		/// Stays null when the parameterless constructor is used, and is handed unchanged to the
		/// picture settings controller.
		/// </summary>
		private PsiDetailProperties actDetailProperty = null;

		private IContainer components = null;

		private BatiNumericBox txtPrintBorderTop;

		private Infragistics.Win.UltraWinEditors.UltraCheckEditor checkEditor1;

		private UltraGroupBox groupPrintBorderBox;

		private UltraGroupBox groupPrintPixelBox;

		private UltraLabel labelPrintPixelWidth;

		private BatiNumericBox numericPrintPixel1Height;

		private BatiNumericBox numericPrintPixel1Width;

		private UltraLabel labelPrintPixel1Height;

		private UltraLabel labelPrintPixelHeight1;

		private UltraLabel labelPrintPixel1Width;

		private UltraButton btnPictureSettings;

		private UltraGroupBox groupPicProperties;

		public PsiPrintoutExDlg()
		{
			InitializeComponent();
		}

		public PsiPrintoutExDlg(PsiDetailProperties detailProperties)
		{
			InitializeComponent();
			this.actDetailProperty = detailProperties;
		}

		public double PrintBorderTop
		{
			get
			{
				return this.txtPrintBorderTop.Value;
			}
			set
			{
				this.txtPrintBorderTop.Value = value;
			}
		}

		public bool PrintDependedFromScale
		{
			get
			{
				return this.checkEditor1.Checked;
			}
			set
			{
				this.checkEditor1.Checked = value;
			}
		}

		/// <summary>
		/// The box holds a double, so the getter truncates toward zero: 120.7 reads as 120.
		/// PrintPixelHeight1 behaves the same way.
		/// </summary>
		public int PrintPixelWidth1
		{
			get
			{
				return (int)this.numericPrintPixel1Width.Value;
			}
			set
			{
				this.numericPrintPixel1Width.Value = (double)value;
			}
		}

		public int PrintPixelHeight1
		{
			get
			{
				return (int)this.numericPrintPixel1Height.Value;
			}
			set
			{
				this.numericPrintPixel1Height.Value = (double)value;
			}
		}

		/// <summary>
		/// Builds a new controller around actDetailProperty on every click and shows its settings
		/// dialog.
		/// </summary>
		private void buttonPictureSettings_Click(object sender, EventArgs e)
		{
			PictureSettingPropertyController pictureSettingPropertyController = new PictureSettingPropertyController(this.actDetailProperty);
			pictureSettingPropertyController.ShowSettingsDialog();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(PsiPrintoutExDlg));
			Infragistics.Win.Appearance appearance = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
			Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
			this.txtPrintBorderTop = new FenviVan.MelvaTix.Tools.BatiNumericBox();
			this.checkEditor1 = new Infragistics.Win.UltraWinEditors.UltraCheckEditor();
			this.groupPrintBorderBox = new Infragistics.Win.Misc.UltraGroupBox();
			this.groupPrintPixelBox = new Infragistics.Win.Misc.UltraGroupBox();
			this.labelPrintPixel1Width = new Infragistics.Win.Misc.UltraLabel();
			this.labelPrintPixelHeight1 = new Infragistics.Win.Misc.UltraLabel();
			this.labelPrintPixel1Height = new Infragistics.Win.Misc.UltraLabel();
			this.labelPrintPixelWidth = new Infragistics.Win.Misc.UltraLabel();
			this.numericPrintPixel1Height = new FenviVan.MelvaTix.Tools.BatiNumericBox();
			this.numericPrintPixel1Width = new FenviVan.MelvaTix.Tools.BatiNumericBox();
			this.btnPictureSettings = new Infragistics.Win.Misc.UltraButton();
			this.groupPicProperties = new Infragistics.Win.Misc.UltraGroupBox();
			((System.ComponentModel.ISupportInitialize)this.txtPrintBorderTop).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.checkEditor1).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.groupPrintBorderBox).BeginInit();
			this.groupPrintBorderBox.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.groupPrintPixelBox).BeginInit();
			this.groupPrintPixelBox.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)this.numericPrintPixel1Height).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.numericPrintPixel1Width).BeginInit();
			((System.ComponentModel.ISupportInitialize)this.groupPicProperties).BeginInit();
			this.groupPicProperties.SuspendLayout();
			base.SuspendLayout();
			// 
			// txtPrintBorderTop
			// 
			this.txtPrintBorderTop.BackColor = System.Drawing.Color.Transparent;
			this.txtPrintBorderTop.BatiValueType = FenviVan.MelvaTix.Tools.eRennotraNumericValueType.PIXEL;
			this.txtPrintBorderTop.LabelWidth = 40;
			componentResourceManager.ApplyResources(this.txtPrintBorderTop, "numericPrintBorderTop");
			this.txtPrintBorderTop.MaxValue = 9999.0;
			this.txtPrintBorderTop.Name = "numericPrintBorderTop";
			this.txtPrintBorderTop.Value = 1.0;
			this.txtPrintBorderTop.ValueType = Torvolio.CyGUI.Controls.NumericValueType.dbl;
			appearance.BackColor = System.Drawing.Color.Transparent;
			appearance.BackColor2 = System.Drawing.Color.Transparent;
			componentResourceManager.ApplyResources(appearance.FontData, "checkEditor1.Appearance.FontData");
			componentResourceManager.ApplyResources(appearance, "checkEditor1.Appearance");
			appearance.ForceApplyResources = "";
			this.checkEditor1.Appearance = appearance;
			// 
			// checkEditor1
			// 
			this.checkEditor1.BackColor = System.Drawing.Color.Transparent;
			this.checkEditor1.BackColorInternal = System.Drawing.Color.Transparent;
			componentResourceManager.ApplyResources(this.checkEditor1, "checkEditor1");
			this.checkEditor1.Name = "checkEditor1";
			// 
			// groupPrintBorderBox
			// 
			this.groupPrintBorderBox.Controls.Add(this.checkEditor1);
			this.groupPrintBorderBox.Controls.Add(this.txtPrintBorderTop);
			componentResourceManager.ApplyResources(this.groupPrintBorderBox, "groupPrintBorderBox");
			this.groupPrintBorderBox.Name = "groupPrintBorderBox";
			this.groupPrintBorderBox.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2000;
			// 
			// groupPrintPixelBox
			// 
			this.groupPrintPixelBox.Controls.Add(this.labelPrintPixel1Width);
			this.groupPrintPixelBox.Controls.Add(this.labelPrintPixelHeight1);
			this.groupPrintPixelBox.Controls.Add(this.labelPrintPixel1Height);
			this.groupPrintPixelBox.Controls.Add(this.labelPrintPixelWidth);
			this.groupPrintPixelBox.Controls.Add(this.numericPrintPixel1Height);
			this.groupPrintPixelBox.Controls.Add(this.numericPrintPixel1Width);
			componentResourceManager.ApplyResources(this.groupPrintPixelBox, "groupPrintPixelBox");
			this.groupPrintPixelBox.Name = "groupPrintPixelBox";
			this.groupPrintPixelBox.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2000;
			appearance2.BackColor = System.Drawing.Color.Transparent;
			componentResourceManager.ApplyResources(appearance2, "labelPrintPixel1Width.Appearance");
			componentResourceManager.ApplyResources(appearance2.FontData, "labelPrintPixel1Width.Appearance.FontData");
			appearance2.ForceApplyResources = "";
			this.labelPrintPixel1Width.Appearance = appearance2;
			componentResourceManager.ApplyResources(this.labelPrintPixel1Width, "labelPrintPixel1Width");
			this.labelPrintPixel1Width.Name = "labelPrintPixel1Width";
			appearance3.BackColor = System.Drawing.Color.Transparent;
			componentResourceManager.ApplyResources(appearance3, "labelPrintPixelHeight1.Appearance");
			componentResourceManager.ApplyResources(appearance3.FontData, "labelPrintPixelHeight1.Appearance.FontData");
			appearance3.ForceApplyResources = "";
			this.labelPrintPixelHeight1.Appearance = appearance3;
			componentResourceManager.ApplyResources(this.labelPrintPixelHeight1, "labelPrintPixelHeight1");
			this.labelPrintPixelHeight1.Name = "labelPrintPixelHeight1";
			appearance4.BackColor = System.Drawing.Color.Transparent;
			componentResourceManager.ApplyResources(appearance4, "labelPrintPixel1Height.Appearance");
			componentResourceManager.ApplyResources(appearance4.FontData, "labelPrintPixel1Height.Appearance.FontData");
			appearance4.ForceApplyResources = "";
			this.labelPrintPixel1Height.Appearance = appearance4;
			componentResourceManager.ApplyResources(this.labelPrintPixel1Height, "labelPrintPixel1Height");
			this.labelPrintPixel1Height.Name = "labelPrintPixel1Height";
			appearance5.BackColor = System.Drawing.Color.Transparent;
			componentResourceManager.ApplyResources(appearance5, "labelPrintPixelWidth.Appearance");
			componentResourceManager.ApplyResources(appearance5.FontData, "labelPrintPixelWidth.Appearance.FontData");
			appearance5.ForceApplyResources = "";
			this.labelPrintPixelWidth.Appearance = appearance5;
			componentResourceManager.ApplyResources(this.labelPrintPixelWidth, "labelPrintPixelWidth");
			this.labelPrintPixelWidth.Name = "labelPrintPixelWidth";
			// 
			// numericPrintPixel1Height
			// 
			this.numericPrintPixel1Height.BackColor = System.Drawing.Color.Transparent;
			this.numericPrintPixel1Height.BatiValueType = FenviVan.MelvaTix.Tools.eRennotraNumericValueType.FLAT;
			this.numericPrintPixel1Height.LabelWidth = 40;
			componentResourceManager.ApplyResources(this.numericPrintPixel1Height, "numericPrintPixel1Height");
			this.numericPrintPixel1Height.MaxValue = 9999.0;
			this.numericPrintPixel1Height.MinValue = 50.0;
			this.numericPrintPixel1Height.Name = "numericPrintPixel1Height";
			this.numericPrintPixel1Height.Value = 50.0;
			// 
			// numericPrintPixel1Width
			// 
			this.numericPrintPixel1Width.BackColor = System.Drawing.Color.Transparent;
			this.numericPrintPixel1Width.BatiValueType = FenviVan.MelvaTix.Tools.eRennotraNumericValueType.FLAT;
			this.numericPrintPixel1Width.LabelWidth = 40;
			componentResourceManager.ApplyResources(this.numericPrintPixel1Width, "numericPrintPixel1Width");
			this.numericPrintPixel1Width.MaxValue = 9999.0;
			this.numericPrintPixel1Width.MinValue = 50.0;
			this.numericPrintPixel1Width.Name = "numericPrintPixel1Width";
			this.numericPrintPixel1Width.Value = 50.0;
			componentResourceManager.ApplyResources(this.btnPictureSettings, "btnPictureSettings");
			this.btnPictureSettings.Name = "btnPictureSettings";
			this.btnPictureSettings.Click += new System.EventHandler(this.buttonPictureSettings_Click);
			// 
			// groupPicProperties
			// 
			this.groupPicProperties.Controls.Add(this.btnPictureSettings);
			componentResourceManager.ApplyResources(this.groupPicProperties, "groupPicProperties");
			this.groupPicProperties.Name = "groupPicProperties";
			this.groupPicProperties.ViewStyle = Infragistics.Win.Misc.GroupBoxViewStyle.Office2000;
			componentResourceManager.ApplyResources(this, "$this");
			base.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			base.Controls.Add(this.groupPicProperties);
			base.Controls.Add(this.groupPrintPixelBox);
			base.Controls.Add(this.groupPrintBorderBox);
			this.Name = "PsiPrintoutExDlg";
			((System.ComponentModel.ISupportInitialize)this.txtPrintBorderTop).EndInit();
			((System.ComponentModel.ISupportInitialize)this.checkEditor1).EndInit();
			((System.ComponentModel.ISupportInitialize)this.groupPrintBorderBox).EndInit();
			this.groupPrintBorderBox.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)this.groupPrintPixelBox).EndInit();
			this.groupPrintPixelBox.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)this.numericPrintPixel1Height).EndInit();
			((System.ComponentModel.ISupportInitialize)this.numericPrintPixel1Width).EndInit();
			((System.ComponentModel.ISupportInitialize)this.groupPicProperties).EndInit();
			this.groupPicProperties.ResumeLayout(false);
			base.ResumeLayout(false);
		}
	}
}
