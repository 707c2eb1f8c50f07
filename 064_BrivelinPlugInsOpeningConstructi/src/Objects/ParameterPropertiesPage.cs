/*
 * Property page that edits the name, length and distance of the Parameter inside the
 * ParameterProperties passed as Data, and shows whether it is a raster or frame parameter. Its
 * controls are created either in the constructor or, when pre-initialized, later in
 * PostInitialize. UpdateDialogData copies values in either direction under a reentrancy flag.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Settings;
using Torvolio.CyCore.V2D;

using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;

using Torvolio.CyMath;

using Torvolio.PrilaZo;

namespace Brivelin.PlugIns.OpeningConstruction.Objects
{
	public partial class ParameterPropertiesPage : CyUserDialogPage
	{
		private System.Windows.Forms.TextBox txtParameterName;
        private System.Windows.Forms.Label lblParameterName;
        private System.Windows.Forms.Label lblParameterTypeValue;
        private System.Windows.Forms.Label lblParameterType;
        private System.Windows.Forms.Label lblParameterLength;
        private Torvolio.CyGUI.Controls.NumericEditor numParameterDistance;
        private Torvolio.CyGUI.Controls.NumericEditor numParameterLength;
        private System.Windows.Forms.Label lblParameterDistance;
		
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		
		public ParameterPropertiesPage() : this(false)
		{
		}
					
		public ParameterPropertiesPage(bool preInitialize) 
		{		
			// Pre-initialized pages load only size and caption from resources; the controls are
			// created when PostInitialize runs.
			if (preInitialize)
			{
				this.preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(ParameterPropertiesPage));
				this.preInitSize = (System.Drawing.Size)(resources.GetObject("$this.Size"));
				this.preInitText = resources.GetString("$this.Text");
			}
			else
			{
				this.InitializeComponent();
			}
		}
		
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if ( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}
		
		public override void PostInitialize()
		{
			base.PostInitialize();
			this.InitializeComponent();
		}
		
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			base.OnInitDialogPage (sender, e);
			
			// Only the type label is set here. Subtype 0 reads as raster and every other subtype
			// as frame.
			ParameterProperties theParameterProperties = this.Data as ParameterProperties;

			if (theParameterProperties != null)
			{
				if (theParameterProperties.BaseObjectSubType == 0)
					this.lblParameterTypeValue.Text = ResourceHelper.GetString("strParameterRaster");
				else
					this.lblParameterTypeValue.Text = ResourceHelper.GetString("strParameterFrame");
			}
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// A nested call arriving while values are being transferred returns OK without
			// touching data or controls.
			if (this.updatingDialogData)
				return UpdateDialogDataResult.OK;

			ParameterProperties data = this.Data as ParameterProperties;
			if (data == null)
				return UpdateDialogDataResult.Failed;

			this.updatingDialogData = true;
			try
			{
				// True moves control values into the Parameter; false fills the controls from it.
				if (updateDialogData)
				{					
					data.Parameter.Name = txtParameterName.Text;
					data.Parameter.Length = numParameterLength.Value;
					data.Parameter.Distance = numParameterDistance.Value;
					return UpdateDialogDataResult.DataUpdated;
				}
				else
				{
					txtParameterName.Text = data.Parameter.Name;
					numParameterLength.Value = data.Parameter.Length;
					numParameterDistance.Value = data.Parameter.Distance;
					return UpdateDialogDataResult.DialogUpdated;
				}
			}
			finally
			{				
				// Cleared in finally so an exception during the transfer does not leave every
				// later call short-circuited.
				this.updatingDialogData = false;
			}
		}

		/// <summary>
		/// Both numeric editors are limited to -10..10 with an initial value of 1, in length units.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ParameterPropertiesPage));
			this.txtParameterName = new System.Windows.Forms.TextBox();
			this.lblParameterName = new System.Windows.Forms.Label();
			this.lblParameterTypeValue = new System.Windows.Forms.Label();
			this.lblParameterType = new System.Windows.Forms.Label();
			this.lblParameterLength = new System.Windows.Forms.Label();
			this.numParameterDistance = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numParameterLength = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblParameterDistance = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.numParameterDistance)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numParameterLength)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// txtParameterName
			// 
			resources.ApplyResources(this.txtParameterName, "txtParameterName");
			this.txtParameterName.Name = "txtParameterName";
			// 
			// lblParameterName
			// 
			resources.ApplyResources(this.lblParameterName, "lblParameterName");
			this.lblParameterName.Name = "lblParameterName";
			// 
			// lblParameterTypeValue
			// 
			resources.ApplyResources(this.lblParameterTypeValue, "lblParameterTypeValue");
			this.lblParameterTypeValue.Name = "lblParameterTypeValue";
			// 
			// lblParameterType
			// 
			resources.ApplyResources(this.lblParameterType, "lblParameterType");
			this.lblParameterType.Name = "lblParameterType";
			// 
			// lblParameterLength
			// 
			resources.ApplyResources(this.lblParameterLength, "lblParameterLength");
			this.lblParameterLength.Name = "lblParameterLength";
			// 
			// numParameterDistance
			// 
			this.numParameterDistance.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numParameterDistance, "numParameterDistance");
			this.numParameterDistance.MaxValue = 10D;
			this.numParameterDistance.MinValue = -10D;
			this.numParameterDistance.Name = "numParameterDistance";
			this.numParameterDistance.Value = 1D;
			this.numParameterDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// numParameterLength
			// 
			this.numParameterLength.BackColor = System.Drawing.Color.Transparent;
			resources.ApplyResources(this.numParameterLength, "numParameterLength");
			this.numParameterLength.MaxValue = 10D;
			this.numParameterLength.MinValue = -10D;
			this.numParameterLength.Name = "numParameterLength";
			this.numParameterLength.Value = 1D;
			this.numParameterLength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
			// 
			// lblParameterDistance
			// 
			resources.ApplyResources(this.lblParameterDistance, "lblParameterDistance");
			this.lblParameterDistance.Name = "lblParameterDistance";
			// 
			// ParameterPropertiesPage
			// 
			this.Controls.Add(this.txtParameterName);
			this.Controls.Add(this.lblParameterName);
			this.Controls.Add(this.lblParameterTypeValue);
			this.Controls.Add(this.lblParameterType);
			this.Controls.Add(this.lblParameterLength);
			this.Controls.Add(this.numParameterDistance);
			this.Controls.Add(this.numParameterLength);
			this.Controls.Add(this.lblParameterDistance);
			this.Name = "ParameterPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.numParameterDistance)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numParameterLength)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
