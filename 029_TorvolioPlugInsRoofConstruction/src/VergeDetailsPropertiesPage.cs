/*
 * Presents a properties page for the verge settings of a roof style: whether purlins are always
 * visible or only up to an overhang length, the rafter distances to the verge line and to the
 * wall, and the purlin head type. UpdateDialogData moves values in either direction between these
 * controls and the DefaultVergeProps of the page's Data. The updatingDialogData flag guards that
 * transfer so control changes made while loading do not feed back. Construction either builds the
 * controls at once or, in pre-initialize mode, only reads the page size and title from resources
 * and leaves control creation to PostInitialize.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Text;
using System.Windows.Forms;

using FenviVan.MelvaTix;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.RoofConstruction
{
	/// <summary>
	/// Dialog page to set/retrieve properties used by verge components.
	/// </summary>
	public partial class VergeDetailsPropertiesPage : CyUserDialogPage, ISupportPreInitialize
	{
		private Infragistics.Win.Misc.UltraGroupBox grpVisiblePurlins;
		private Infragistics.Win.Misc.UltraGroupBox grpRafterDistance;
		private System.Windows.Forms.RadioButton optAllwaysVisible;
		private System.Windows.Forms.RadioButton optVisibleOverhang;
		private System.Windows.Forms.Label lblDistanceRafterWall;
		private System.Windows.Forms.Label lblDistanceRafterVergeLine;
		private Torvolio.CyGUI.Controls.NumericEditor numGutterOverhang;
		private Torvolio.CyGUI.Controls.NumericEditor numDistanceRafterWall;
		private Torvolio.CyGUI.Controls.NumericEditor numDistanceRafterVergeLine;
		private Infragistics.Win.Misc.UltraGroupBox grpHeadTypes;
		private System.Windows.Forms.RadioButton optDefault;
		private System.Windows.Forms.RadioButton optOneCut;
		private System.Windows.Forms.RadioButton optCircle;
		private System.Windows.Forms.PictureBox picDefault;
		private System.Windows.Forms.PictureBox picOneCut;
		private System.Windows.Forms.PictureBox picCircle;
		private System.Windows.Forms.PictureBox picCircle1;
		private System.ComponentModel.IContainer components;

		/// <summary>
		/// Creates a new instance.
		/// </summary>
		public VergeDetailsPropertiesPage()
			: this(false)
		{
		}

		/// <summary>
		/// Creates a new instance.
		/// </summary>
		/// <param name="preInitialize">Specifies if the class is in pre initialize mode.</param>
		public VergeDetailsPropertiesPage(bool preInitialize)
		{
			// In pre-initialize mode only the size and text are read from the resources, so the
			// page can exist before its controls do; PostInitialize creates them later.
			if (preInitialize)
			{
				preInitialized = true;
				ResourceManager resources = new ResourceManager(typeof(VergeDetailsPropertiesPage));
				preInitSize = (Size)resources.GetObject("$this.Size");
				preInitText = resources.GetString("$this.Text");
			}
			else
			{
				InitializeComponent();
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">True if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void RafterDistanceChanged(object sender, EventArgs e)
		{
			// Skipped while UpdateDialogData is filling the controls, so loading values never
			// fires the event below.
			if (!updatingDialogData)
			{
				RoofStyleBaseProperties rsb = Data as RoofStyleBaseProperties;
				if (rsb != null)
				{
					VergeDetailsProperties vdp = rsb.DefaultVergeProps;
					if (vdp != null)
					{
						// Only a change larger than 0.0001 in the verge-line distance fires the
						// event; for example, 0.25 against a stored 0.25 leads straight to the
						// page-changed notice.
						if (Math.Abs(numDistanceRafterVergeLine.Value - vdp.DistanceRafterVergeLine) > 0.0001)
						{
							AECEventArgs eae = new AECEventArgs(Data, eAECEventArgsDescription.READ_FLOOR_TO_FLOOR_VALUE);
							FenviVan.MelvaTix.AECEvents.FireOnInsertBaseObject("VergeDetailsPropertiesPage.RafterDistanceChanged", eae);
							string s = eae.returnedData as string;
							// A handler answering "CANCEL" makes the controls reload from the
							// unchanged data, and the page-changed notice is not raised.
							if (s != null && s == "CANCEL")
							{
								UpdateDialogData(false);
								return; // Ganze Methode verlassen.
							}
						}
					}
				}
			}
			OnDialogPageChanged(sender, e);
		}

		/// <summary>
		/// Changes dialog data.
		/// </summary>
		/// <param name="updateDialogData">Specifies if data is updated from page.</param>
		/// <returns>An appropriate value.</returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Re-entry guard, because setting Checked or Value below can raise change handlers
			// that call back into this method.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.None;
			}
			updatingDialogData = true;
			VergeDetailsProperties vdp = (Data as RoofStyleBaseProperties).DefaultVergeProps;
			if (vdp == null)
			{
				// The flag is cleared before the early return so later calls are not blocked.
				updatingDialogData = false;
				return UpdateDialogDataResult.Error;
			}
			UpdateDialogDataResult result;
			if (updateDialogData == false)
			{
				// A stored length below -0.01 marks "always visible", and saving writes -1 for it.
				// For example, -1 checks optAllwaysVisible and disables the editor, while 0.3
				// selects the overhang option and shows 0.3.
				optAllwaysVisible.Checked = vdp.VisibleLength < -0.01;
				optVisibleOverhang.Checked = !optAllwaysVisible.Checked;
				numGutterOverhang.Value = vdp.VisibleLength;
				numDistanceRafterVergeLine.Value = vdp.DistanceRafterVergeLine;
				numDistanceRafterWall.Value = vdp.DistanceRafterWall;
				switch (vdp.HeadType)
				{
					case PurlinHeadType.OneCut:
						optOneCut.Checked = true;
						break;
					case PurlinHeadType.Circle:
						optCircle.Checked = true;
						break;
					case PurlinHeadType.Default:
					// Head types not listed fall back to the default option.
					default:
						optDefault.Checked = true;
						break;
				}
				result = UpdateDialogDataResult.AllUpdated;
			}
			else
			{
				vdp.VisibleLength = optAllwaysVisible.Checked ? -1 : numGutterOverhang.Value;
				vdp.DistanceRafterVergeLine = numDistanceRafterVergeLine.Value;
				vdp.DistanceRafterWall = numDistanceRafterWall.Value;
				// The three options share one group box, so normally one is checked; if none were,
				// HeadType keeps its previous value.
				if (optDefault.Checked)
				{
					vdp.HeadType = PurlinHeadType.Default;
				}
				if (optOneCut.Checked)
				{
					vdp.HeadType = PurlinHeadType.OneCut;
				}
				if (optCircle.Checked)
				{
					vdp.HeadType = PurlinHeadType.Circle;
				}
				result = UpdateDialogDataResult.DataUpdated;
			}
			// Runs after both loading and saving, so the overhang editor is enabled only while its
			// option is selected.
			numGutterOverhang.Enabled = optVisibleOverhang.Checked;
			updatingDialogData = false;
			return result;
		}

		/// <summary>
		/// The numeric editors are limited to -1000 through 1000 and typed as lengths, and the
		/// head-type pictures get click handlers that select their options.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(VergeDetailsPropertiesPage));
			this.grpVisiblePurlins = new Infragistics.Win.Misc.UltraGroupBox();
			this.numGutterOverhang = new Torvolio.CyGUI.Controls.NumericEditor();
			this.optVisibleOverhang = new System.Windows.Forms.RadioButton();
			this.optAllwaysVisible = new System.Windows.Forms.RadioButton();
			this.grpRafterDistance = new Infragistics.Win.Misc.UltraGroupBox();
			this.numDistanceRafterVergeLine = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblDistanceRafterVergeLine = new System.Windows.Forms.Label();
			this.lblDistanceRafterWall = new System.Windows.Forms.Label();
			this.numDistanceRafterWall = new Torvolio.CyGUI.Controls.NumericEditor();
			this.grpHeadTypes = new Infragistics.Win.Misc.UltraGroupBox();
			this.picCircle1 = new System.Windows.Forms.PictureBox();
			this.picOneCut = new System.Windows.Forms.PictureBox();
			this.picDefault = new System.Windows.Forms.PictureBox();
			this.optCircle = new System.Windows.Forms.RadioButton();
			this.optOneCut = new System.Windows.Forms.RadioButton();
			this.optDefault = new System.Windows.Forms.RadioButton();
			this.picCircle = new System.Windows.Forms.PictureBox();
			((System.ComponentModel.ISupportInitialize)(this.grpVisiblePurlins)).BeginInit();
			this.grpVisiblePurlins.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numGutterOverhang)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpRafterDistance)).BeginInit();
			this.grpRafterDistance.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceRafterVergeLine)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceRafterWall)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpHeadTypes)).BeginInit();
			this.grpHeadTypes.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.picCircle1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.picOneCut)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.picDefault)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.picCircle)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			//
			// grpVisiblePurlins
			//
			this.grpVisiblePurlins.Controls.Add(this.numGutterOverhang);
			this.grpVisiblePurlins.Controls.Add(this.optVisibleOverhang);
			this.grpVisiblePurlins.Controls.Add(this.optAllwaysVisible);
			resources.ApplyResources(this.grpVisiblePurlins, "grpVisiblePurlins");
			this.grpVisiblePurlins.Name = "grpVisiblePurlins";
			//
			// numGutterOverhang
			//
			this.numGutterOverhang.BackColor = System.Drawing.Color.Transparent;
			this.numGutterOverhang.DecimalPlaces = -4;
			resources.ApplyResources(this.numGutterOverhang, "numGutterOverhang");
			this.numGutterOverhang.MaxValue = 1000;
			this.numGutterOverhang.MinValue = -1000;
			this.numGutterOverhang.Name = "numGutterOverhang";
			this.numGutterOverhang.Value = 0.1;
			this.numGutterOverhang.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			//
			// optVisibleOverhang
			//
			resources.ApplyResources(this.optVisibleOverhang, "optVisibleOverhang");
			this.optVisibleOverhang.Name = "optVisibleOverhang";
			//
			// optAllwaysVisible
			//
			resources.ApplyResources(this.optAllwaysVisible, "optAllwaysVisible");
			this.optAllwaysVisible.Name = "optAllwaysVisible";
			//
			// grpRafterDistance
			//
			this.grpRafterDistance.Controls.Add(this.numDistanceRafterVergeLine);
			this.grpRafterDistance.Controls.Add(this.lblDistanceRafterVergeLine);
			this.grpRafterDistance.Controls.Add(this.lblDistanceRafterWall);
			this.grpRafterDistance.Controls.Add(this.numDistanceRafterWall);
			resources.ApplyResources(this.grpRafterDistance, "grpRafterDistance");
			this.grpRafterDistance.Name = "grpRafterDistance";
			//
			// numDistanceRafterVergeLine
			//
			this.numDistanceRafterVergeLine.BackColor = System.Drawing.Color.Transparent;
			this.numDistanceRafterVergeLine.DecimalPlaces = -4;
			resources.ApplyResources(this.numDistanceRafterVergeLine, "numDistanceRafterVergeLine");
			this.numDistanceRafterVergeLine.MaxValue = 1000;
			this.numDistanceRafterVergeLine.MinValue = -1000;
			this.numDistanceRafterVergeLine.Name = "numDistanceRafterVergeLine";
			this.numDistanceRafterVergeLine.Value = 0.1;
			this.numDistanceRafterVergeLine.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			//
			// lblDistanceRafterVergeLine
			//
			resources.ApplyResources(this.lblDistanceRafterVergeLine, "lblDistanceRafterVergeLine");
			this.lblDistanceRafterVergeLine.Name = "lblDistanceRafterVergeLine";
			//
			// lblDistanceRafterWall
			//
			resources.ApplyResources(this.lblDistanceRafterWall, "lblDistanceRafterWall");
			this.lblDistanceRafterWall.Name = "lblDistanceRafterWall";
			//
			// numDistanceRafterWall
			//
			this.numDistanceRafterWall.BackColor = System.Drawing.Color.Transparent;
			this.numDistanceRafterWall.DecimalPlaces = -4;
			resources.ApplyResources(this.numDistanceRafterWall, "numDistanceRafterWall");
			this.numDistanceRafterWall.MaxValue = 1000;
			this.numDistanceRafterWall.MinValue = -1000;
			this.numDistanceRafterWall.Name = "numDistanceRafterWall";
			this.numDistanceRafterWall.Value = 0.1;
			this.numDistanceRafterWall.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			//
			// grpHeadTypes
			//
			this.grpHeadTypes.Controls.Add(this.picCircle1);
			this.grpHeadTypes.Controls.Add(this.picOneCut);
			this.grpHeadTypes.Controls.Add(this.picDefault);
			this.grpHeadTypes.Controls.Add(this.optCircle);
			this.grpHeadTypes.Controls.Add(this.optOneCut);
			this.grpHeadTypes.Controls.Add(this.optDefault);
			resources.ApplyResources(this.grpHeadTypes, "grpHeadTypes");
			this.grpHeadTypes.Name = "grpHeadTypes";
			//
			// picCircle1
			//
			this.picCircle1.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.picCircle1, "picCircle1");
			this.picCircle1.Name = "picCircle1";
			this.picCircle1.TabStop = false;
			this.picCircle1.Click += new System.EventHandler(this.picCircle_Click);
			//
			// picOneCut
			//
			this.picOneCut.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.picOneCut, "picOneCut");
			this.picOneCut.Name = "picOneCut";
			this.picOneCut.TabStop = false;
			this.picOneCut.Click += new System.EventHandler(this.picOneCut_Click);
			//
			// picDefault
			//
			this.picDefault.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.picDefault, "picDefault");
			this.picDefault.Name = "picDefault";
			this.picDefault.TabStop = false;
			this.picDefault.Click += new System.EventHandler(this.picDefault_Click);
			//
			// optCircle
			//
			resources.ApplyResources(this.optCircle, "optCircle");
			this.optCircle.Name = "optCircle";
			//
			// optOneCut
			//
			resources.ApplyResources(this.optOneCut, "optOneCut");
			this.optOneCut.Name = "optOneCut";
			//
			// optDefault
			//
			resources.ApplyResources(this.optDefault, "optDefault");
			this.optDefault.Name = "optDefault";
			//
			// picCircle
			//
			resources.ApplyResources(this.picCircle, "picCircle");
			this.picCircle.Name = "picCircle";
			this.picCircle.TabStop = false;
			//
			// VergeDetailsPropertiesPage
			//
			this.Controls.Add(this.grpVisiblePurlins);
			this.Controls.Add(this.grpRafterDistance);
			this.Controls.Add(this.grpHeadTypes);
			this.Name = "VergeDetailsPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.grpVisiblePurlins)).EndInit();
			this.grpVisiblePurlins.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numGutterOverhang)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpRafterDistance)).EndInit();
			this.grpRafterDistance.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numDistanceRafterVergeLine)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistanceRafterWall)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpHeadTypes)).EndInit();
			this.grpHeadTypes.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.picCircle1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.picOneCut)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.picDefault)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.picCircle)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Gets called after page is initialized.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();
			InitializeComponent();
		}

		/// <summary>
		/// Makes the picture act as a clickable label for its option, and the focus call moves
		/// keyboard input to that radio button.
		/// </summary>
		private void picDefault_Click(object sender, EventArgs e)
		{
			optDefault.Checked = true;
			optDefault.Focus();
		}

		private void picOneCut_Click(object sender, EventArgs e)
		{
			optOneCut.Checked = true;
			optOneCut.Focus();
		}

		private void picCircle_Click(object sender, EventArgs e)
		{
			optCircle.Checked = true;
			optCircle.Focus();
		}
	}
}
