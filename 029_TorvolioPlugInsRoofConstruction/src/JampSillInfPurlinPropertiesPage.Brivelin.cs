using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Sketches;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Infragistics.Win.Misc;


namespace Torvolio.PlugIns.RoofConstruction
{
	public class JampSillInfPurlinPropertiesPage : CyUserDialogPage
	{
		private RoofStyleBaseProperties roofProps;
		private JampSillInfPurlinProperties jampProps;

		private UltraGroupBox grpVariableValue;
		private RadioButton optEavesHeight;
		private RadioButton optDistance;
		private RadioButton optSupportHeight;
		private RadioButton optWood;
		private UltraGroupBox grpDimensions;
		private NumericEditor numWidth;
		private NumericEditor numSupportHeight;
		private System.Windows.Forms.Label lblSupportHeight;
		private System.Windows.Forms.Label lblWidth;
		private System.Windows.Forms.Label lblThickness;
		private NumericEditor numThickness;
		private System.Windows.Forms.Label lblRightAngledWood;
		private NumericEditor numRightAngledWood;
		private System.Windows.Forms.Label lblDistance;
		private NumericEditor numDistance;
		private System.Windows.Forms.PictureBox picInfPurlin;
		private UltraGroupBox grpDetails;
		private SketchStatic sketchStatic;
		private System.ComponentModel.IContainer components;

		public JampSillInfPurlinPropertiesPage(JampSillInfPurlinProperties jambProps, RoofStyleBaseProperties roofProps, int sectionIndex) : this(jambProps, roofProps, sectionIndex, false)
		{

		}

		private int sectionIndex = -1;

		public JampSillInfPurlinPropertiesPage(JampSillInfPurlinProperties jambProps, RoofStyleBaseProperties roofProps, int sectionIndex, bool preInitialize)
		{
			if (preInitialize)
			{
				this.preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(JampSillInfPurlinPropertiesPage));
				this.preInitSize = (Size)(resources.GetObject("$this.Size"));
				this.preInitText = resources.GetString("$this.Text");
			}
			else
			{
				this.InitializePage();
			}

			this.roofProps = roofProps;
			this.jampProps = jambProps;
			this.sectionIndex = sectionIndex;
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Implementation

		private JampSillInfPurlinProperties jampProperties
		{
			get { return ((base.Data as RoofStyleBaseProperties).RoofSections[sectionIndex].JampPurlProps); }
		}

		
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
			{
				if (updatingDialogData == true)
				{
					return UpdateDialogDataResult.Ok;
				}

				updatingDialogData = true;

				JampSillInfPurlinProperties jsip = (base.Data as RoofStyleBaseProperties).RoofSections[sectionIndex].JampPurlProps;

				if (jsip == null)
				{
					updatingDialogData = false;
					return UpdateDialogDataResult.Error;
				}

				UpdateDialogDataResult result;


				if (updateDialogData == false)
				{
					
					numDistance.Value = jsip.Distance_a;
					numRightAngledWood.Value = jsip.DistKerf_r;
					numSupportHeight.Value = jsip.SupportHeight_h = jsip.GetSupportheight();
					numThickness.Value = jsip.ParentCrease.ParentSection.InferiorPurlinHeight;
					numWidth.Value = jsip.ParentCrease.ParentSection.InferiorPurlinWidth;


					switch (jsip.VariableValue)
					{
						case JampSillVariable.SupportHeight:
							optSupportHeight.Checked = true;
							break;

						default:
						case JampSillVariable.EavesHeight:
							optEavesHeight.Checked = true;
							break;

						case JampSillVariable.Distance:
							optDistance.Checked = true;
							break;

						case JampSillVariable.Wood:
							optWood.Checked = true;
							break;
					}

					result = UpdateDialogDataResult.OkReportChange;
				}
				else
				{					
					jsip.Distance_a = numDistance.Value;
					jsip.DistKerf_r = numRightAngledWood.Value;
					jsip.SupportHeight_h = numSupportHeight.Value;
					jsip.ParentCrease.ParentSection.InferiorPurlinHeight = numThickness.Value;
					jsip.ParentCrease.ParentSection.InferiorPurlinWidth = numWidth.Value;
				

					if (optSupportHeight.Checked == true)
					{
						jsip.VariableValue = JampSillVariable.SupportHeight;
					}

					if (optEavesHeight.Checked == true)
					{
						jsip.VariableValue = JampSillVariable.EavesHeight;
					}

					if (optDistance.Checked == true)
					{
						jsip.VariableValue = JampSillVariable.Distance;
					}

					if (optWood.Checked == true)
					{
						jsip.VariableValue = JampSillVariable.Wood;
					}
					
					result = UpdateDialogDataResult.OkUpdateData;
				}

				updatingDialogData = false;

				return result;
			}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(JampSillInfPurlinPropertiesPage));
			this.grpDimensions = new Infragistics.Win.Misc.UltraGroupBox();
			this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numSupportHeight = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblSupportHeight = new System.Windows.Forms.Label();
			this.lblWidth = new System.Windows.Forms.Label();
			this.lblThickness = new System.Windows.Forms.Label();
			this.numThickness = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblRightAngledWood = new System.Windows.Forms.Label();
			this.numRightAngledWood = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblDistance = new System.Windows.Forms.Label();
			this.numDistance = new Torvolio.CyGUI.Controls.NumericEditor();
			this.grpVariableValue = new Infragistics.Win.Misc.UltraGroupBox();
			this.optWood = new System.Windows.Forms.RadioButton();
			this.optDistance = new System.Windows.Forms.RadioButton();
			this.optSupportHeight = new System.Windows.Forms.RadioButton();
			this.optEavesHeight = new System.Windows.Forms.RadioButton();
			this.grpDetails = new Infragistics.Win.Misc.UltraGroupBox();
			this.picInfPurlin = new System.Windows.Forms.PictureBox();
			this.sketchStatic = new Torvolio.CyGUI.Sketches.SketchStatic();
			((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).BeginInit();
			this.grpDimensions.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numSupportHeight)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numThickness)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numRightAngledWood)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistance)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpVariableValue)).BeginInit();
			this.grpVariableValue.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.grpDetails)).BeginInit();
			this.grpDetails.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.picInfPurlin)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpDimensions
			// 
			this.grpDimensions.Controls.Add(this.numWidth);
			this.grpDimensions.Controls.Add(this.numSupportHeight);
			this.grpDimensions.Controls.Add(this.lblSupportHeight);
			this.grpDimensions.Controls.Add(this.lblWidth);
			this.grpDimensions.Controls.Add(this.lblThickness);
			this.grpDimensions.Controls.Add(this.numThickness);
			this.grpDimensions.Controls.Add(this.lblRightAngledWood);
			this.grpDimensions.Controls.Add(this.numRightAngledWood);
			this.grpDimensions.Controls.Add(this.lblDistance);
			this.grpDimensions.Controls.Add(this.numDistance);
			resources.ApplyResources(this.grpDimensions, "grpDimensions");
			this.grpDimensions.Name = "grpDimensions";
			// 
			// numWidth
			// 
			this.numWidth.BackColor = System.Drawing.Color.Transparent;
			this.numWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numWidth, "numWidth");
			this.numWidth.MaxValue = ((double)(1000));
			this.numWidth.MinValue = ((double)(-1000));
			this.numWidth.Name = "numWidth";
			this.numWidth.Value = 0.15;
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CyDistance;
            this.numWidth.ValueChanged += new System.EventHandler(this.OnNumWidth_ValueChanged);
			// 
			// numSupportHeight
			// 
			this.numSupportHeight.BackColor = System.Drawing.Color.Transparent;
			this.numSupportHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numSupportHeight, "numSupportHeight");
			this.numSupportHeight.MaxValue = ((double)(1000));
			this.numSupportHeight.MinValue = ((double)(-1000));
			this.numSupportHeight.Name = "numSupportHeight";
			this.numSupportHeight.Value = 0.15;
            this.numSupportHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CyDistance;
            this.numSupportHeight.ValueChanged += new System.EventHandler(this.OnNumSupportHeight_ValueChanged);
			this.numSupportHeight.Leave += new System.EventHandler(this.OnNumSupportHeight_Leave);
			// 
			// lblSupportHeight
			// 
			resources.ApplyResources(this.lblSupportHeight, "lblSupportHeight");
			this.lblSupportHeight.Name = "lblSupportHeight";
			// 
			// lblWidth
			// 
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// lblThickness
			// 
			resources.ApplyResources(this.lblThickness, "lblThickness");
			this.lblThickness.Name = "lblThickness";
			// 
			// numThickness
			// 
			this.numThickness.BackColor = System.Drawing.Color.Transparent;
			this.numThickness.DecimalPlaces = -4;
			resources.ApplyResources(this.numThickness, "numThickness");
			this.numThickness.MaxValue = ((double)(1000));
			this.numThickness.MinValue = ((double)(-1000));
			this.numThickness.Name = "numThickness";
			this.numThickness.Value = 0.15;
            this.numThickness.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CyDistance;
            this.numThickness.ValueChanged += new System.EventHandler(this.OnNumThickness_ValueChanged);
			// 
			// lblRightAngledWood
			// 
			resources.ApplyResources(this.lblRightAngledWood, "lblRightAngledWood");
			this.lblRightAngledWood.Name = "lblRightAngledWood";
			// 
			// numRightAngledWood
			// 
			this.numRightAngledWood.BackColor = System.Drawing.Color.Transparent;
			this.numRightAngledWood.DecimalPlaces = -4;
			resources.ApplyResources(this.numRightAngledWood, "numRightAngledWood");
			this.numRightAngledWood.MaxValue = ((double)(1000));
			this.numRightAngledWood.MinValue = ((double)(-1000));
			this.numRightAngledWood.Name = "numRightAngledWood";
			this.numRightAngledWood.Value = 0.15;
            this.numRightAngledWood.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CyDistance;
            this.numRightAngledWood.ValueChanged += new System.EventHandler(this.OnNumRightAngledWood_ValueChanged);
			// 
			// lblDistance
			// 
			resources.ApplyResources(this.lblDistance, "lblDistance");
			this.lblDistance.Name = "lblDistance";
			// 
			// numDistance
			// 
			this.numDistance.BackColor = System.Drawing.Color.Transparent;
			this.numDistance.DecimalPlaces = -4;
			resources.ApplyResources(this.numDistance, "numDistance");
			this.numDistance.MaxValue = ((double)(1000));
			this.numDistance.MinValue = ((double)(-1000));
			this.numDistance.Name = "numDistance";
			this.numDistance.Value = 0.15;
            this.numDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CyDistance;
            this.numDistance.ValueChanged += new System.EventHandler(this.OnNumDistance_ValueChanged);
			// 
			// grpVariableValue
			// 
			this.grpVariableValue.Controls.Add(this.optWood);
			this.grpVariableValue.Controls.Add(this.optDistance);
			this.grpVariableValue.Controls.Add(this.optSupportHeight);
			this.grpVariableValue.Controls.Add(this.optEavesHeight);
			resources.ApplyResources(this.grpVariableValue, "grpVariableValue");
			this.grpVariableValue.Name = "grpVariableValue";
			// 
			// optWood
			// 
			resources.ApplyResources(this.optWood, "optWood");
			this.optWood.Name = "optWood";
			this.optWood.CheckedChanged += new System.EventHandler(this.OnOptWood_CheckedChanged);
			// 
			// optDistance
			// 
			resources.ApplyResources(this.optDistance, "optDistance");
			this.optDistance.Name = "optDistance";
			this.optDistance.CheckedChanged += new System.EventHandler(this.OnOptDistance_CheckedChanged);
			// 
			// optSupportHeight
			// 
			resources.ApplyResources(this.optSupportHeight, "optSupportHeight");
			this.optSupportHeight.Name = "optSupportHeight";
			this.optSupportHeight.CheckedChanged += new System.EventHandler(this.OnOptSupportHeight_CheckedChanged);
			// 
			// optEavesHeight
			// 
			resources.ApplyResources(this.optEavesHeight, "optEavesHeight");
			this.optEavesHeight.Name = "optEavesHeight";
			this.optEavesHeight.CheckedChanged += new System.EventHandler(this.OnOptEavesHeight_CheckedChanged);
			// 
			// grpDetails
			// 
			this.grpDetails.Controls.Add(this.picInfPurlin);
			resources.ApplyResources(this.grpDetails, "grpDetails");
			this.grpDetails.Name = "grpDetails";

			// 
			// picInfPurlin
			// 
			this.picInfPurlin.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			resources.ApplyResources(this.picInfPurlin, "picInfPurlin");
			this.picInfPurlin.Name = "picInfPurlin";
			this.picInfPurlin.TabStop = false;

			// 
			// sketchStatic
			// 
			this.sketchStatic.BackColor = System.Drawing.Color.White;
			this.sketchStatic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			resources.ApplyResources(this.sketchStatic, "sketchStatic");
			this.sketchStatic.Name = "sketchStatic";
			this.sketchStatic.TabStop = false;
			// 
			// JampSillInfPurlinPropertiesPage
			// 
			this.Controls.Add(this.sketchStatic);
			this.Controls.Add(this.grpDimensions);
			this.Controls.Add(this.grpVariableValue);
			this.Controls.Add(this.grpDetails);
			this.Name = "JampSillInfPurlinPropertiesPage";

			resources.ApplyResources(this, "$this");
			this.Load += new System.EventHandler(this.OnUserControl_Load);
			this.Layout += new System.Windows.Forms.LayoutEventHandler(this.OnJampSillInfPurlinPropertiesPage_Layout);
			((System.ComponentModel.ISupportInitialize)(this.grpDimensions)).EndInit();
			this.grpDimensions.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numSupportHeight)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numThickness)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numRightAngledWood)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numDistance)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpVariableValue)).EndInit();
			this.grpVariableValue.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.grpDetails)).EndInit();
			this.grpDetails.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.picInfPurlin)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sketchStatic)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}

		private void InitializePage()
		{
			this.InitializeComponent();
			sketchStatic.Image = new Bitmap(typeof(RoofConstruction), "Images.JampsillInfPurlin.jpg");
		}

		#region Events



		private void OnOptSupportHeight_CheckedChanged(object sender, System.EventArgs e)
		{
			this.ActivateValidators();
			numSupportHeight.Enabled = false;
			this.OnDialogPageChanged(this, e);
		}

		private void OnOptEavesHeight_CheckedChanged(object sender, System.EventArgs e)
		{
			this.ActivateValidators();
			this.OnDialogPageChanged(this, e);
		}

		private void OnOptWood_CheckedChanged(object sender, System.EventArgs e)
		{
			this.ActivateValidators();
			numRightAngledWood.Enabled = false;

			this.OnDialogPageChanged(this, e);
		}

		private void OnOptDistance_CheckedChanged(object sender, System.EventArgs e)
		{
			this.ActivateValidators();
			numDistance.Enabled = false;
			this.OnDialogPageChanged(this, e);
		}

		private void OnNumSupportHeight_ValueChanged(object sender, System.EventArgs e)
		{

			this.jampProperties.SupportHeight_h = numSupportHeight.Value;

			switch (jampProps.VariableValue)
			{
				case JampSillVariable.EavesHeight:
					jampProps.ParentCrease.SetHeight(jampProps.GetEavesHeight());
					break;

				case JampSillVariable.Distance:

					numDistance.Value = jampProps.GetDistance();
					jampProps.Distance_a = numDistance.Value;
					break;

				case JampSillVariable.Wood:
					numRightAngledWood.Value = jampProps.GetWood();
					jampProps.DistKerf_r = numRightAngledWood.Value;
					break;


				default:
				case JampSillVariable.SupportHeight:
					break;
			}

			this.OnDialogPageChanged(this, e);
		
			this.roofProps.StartFireUpdateDialog();
		}




		private void OnNumWidth_ValueChanged(object sender, System.EventArgs e)
		{

		}

		private void OnNumThickness_ValueChanged(object sender, System.EventArgs e)
		{
			this.jampProperties.ParentCrease.ParentSection.InferiorPurlinHeight = numThickness.Value;

			switch (jampProps.VariableValue)
			{
				case JampSillVariable.EavesHeight:
					jampProps.ParentCrease.SetHeight(jampProps.GetEavesHeight());
					break;

				case JampSillVariable.Distance:
					numDistance.Value = jampProps.GetDistance();
					break;

				case JampSillVariable.Wood:
					numRightAngledWood.Value = jampProps.GetWood();
					break;

				case JampSillVariable.SupportHeight:
					numSupportHeight.Value = jampProps.GetSupportheight();
					break;
			}

			this.OnDialogPageChanged(this, e);
		
			this.roofProps.StartFireUpdateDialog();
		}

		private void OnNumRightAngledWood_ValueChanged(object sender, System.EventArgs e)
		{

			this.jampProperties.DistKerf_r = numRightAngledWood.Value;

			switch (jampProps.VariableValue)
			{
				case JampSillVariable.EavesHeight:
					jampProps.ParentCrease.SetHeight(jampProps.GetEavesHeight());
					break;

				case JampSillVariable.Distance:
					numDistance.Value = jampProps.GetDistance();
					break;

				case JampSillVariable.Wood:
					break;

				case JampSillVariable.SupportHeight:
					numSupportHeight.Value = jampProps.GetSupportheight();
					break;
			}

			this.OnDialogPageChanged(this, e);

			this.roofProps.StartFireUpdateDialog();
		}

		private void OnNumDistance_ValueChanged(object sender, System.EventArgs e)
		{
			this.jampProperties.Distance_a = numDistance.Value;

			switch (jampProps.VariableValue)
			{
				case JampSillVariable.EavesHeight:
					jampProps.ParentCrease.SetHeight(jampProps.GetEavesHeight());
					break;

				case JampSillVariable.Distance:
					break;

				case JampSillVariable.Wood:
					numRightAngledWood.Value = jampProps.GetWood();
					break;

				case JampSillVariable.SupportHeight:
					numSupportHeight.Value = jampProps.GetSupportheight();
					break;
			}

			this.OnDialogPageChanged(this, e);

			this.roofProps.StartFireUpdateDialog();
		}

		#endregion


		private void ActivateValidators()
		{
			numDistance.Enabled = true;
			numRightAngledWood.Enabled = true;
			numSupportHeight.Enabled = true;
			numThickness.Enabled = true;
			numWidth.Enabled = true;
		}


		#endregion Implementation

		private void OnUserControl_Load(object sender, EventArgs e)
		{
			double factor = 6;

			this.sketchStatic.AddControl(this.numSupportHeight, new Vector2((double)289 - factor, (double)225 - factor), "h");
			this.sketchStatic.AddControl(this.numWidth, new Vector2((double)193 - factor, (double)24 - factor), "b");
			this.sketchStatic.AddControl(this.numThickness, new Vector2((double)289 - factor, (double)162 - factor), "d");

			this.sketchStatic.AddControl(this.numRightAngledWood, new Vector2((double)259 - factor, (double)55 - factor), "r");
			this.sketchStatic.AddControl(this.numDistance, new Vector2((double)148 - factor, (double)24 - factor), "a");
		}

		public override void PostInitialize()
		{
			base.PostInitialize();
			this.InitializePage();
		}

		private void OnNumSupportHeight_Leave(object sender, EventArgs e)
		{
		}



		private void OnJampSillInfPurlinPropertiesPage_Layout(object sender, LayoutEventArgs e)
		{
			try
			{
				int sectionIndex = this.sectionIndex;
				RoofStyleBaseProperties roofProperties = (base.Data as RoofStyleBaseProperties);

				if (roofProperties == null)
				{
					return;
				}

				UpdateDialogData(false);

				if (roofProperties.Preview3D == null)
				{
					return;
				}

				BaseRoof baseRoof = roofProperties.Preview3D.Tag as BaseRoof;
				if (baseRoof != null)
				{
					baseRoof.PreviewSetCurrentMaterial(sectionIndex);

					RoofSection roofSection = roofProperties.RoofSections[sectionIndex];
					((RoofStyleProperties)roofProperties).SetRoofSectionTransparent(baseRoof.GetVisualizationObject(), roofSection);
					
					roofProperties.Preview3D.Redraw();
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}
	}
}
