/*
 * Edits the filling of one casement: no filling or a solid one, the filling depth, and inside and
 * outside materials picked by index from the construction's material list. InitializeContent loads
 * the material names. UpdateFromCasement pushes the casement's current filling into the controls,
 * and the change handlers write user edits straight into that filling and raise FillingChanged.
 * The updatingContent flag is set around every programmatic change to the controls, so the
 * handlers ignore the events those changes cause. Materials can only be selected once
 * InitializeContent has filled the lists.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Materials;

namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
	/// <summary>
	/// Summary description for CasementFillingControl.
	/// </summary>
	public class CasementFillingControl : System.Windows.Forms.UserControl
	{
		private Torvolio.CaltaRa.Elements.OpeningConstruction.Casement casement;
		/// <summary>
		/// True while the code itself changes control values; every change handler returns early
		/// while it is set.
		/// </summary>
		private bool					updatingContent = false;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label lblDepth;
		private Torvolio.CyGUI.Controls.NumericEditor numDepth;
		private System.Windows.Forms.Label lblFillingType;
		private Infragistics.Win.UltraWinEditors.UltraOptionSet optFillingType;
		private System.Windows.Forms.Label lblMatInside;
		private System.Windows.Forms.Label lblMatOutside;
		private System.Windows.Forms.ComboBox cboMatInside;
		private System.Windows.Forms.ComboBox cboMatOutside;

		public CasementFillingControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		[Description ("Occurs when the user changed one of the filling parameters.")]
		public event EventHandler FillingChanged;

		public void InitializeContent(
			Torvolio.CaltaRa.Elements.OpeningConstruction.OpeningConstructionProperties constructionProperties)
		{
			this.updatingContent = true;

			try
			{
				if (constructionProperties != null)
				{
					this.cboMatInside.Enabled = true;
					this.cboMatOutside.Enabled = true;
                    this.cboMatInside.Items.Clear();
                    this.cboMatOutside.Items.Clear();
					// Both lists get the same names in the same order, so a combo index equals the
					// position in Materials and is stored directly as the filling's material
					// index.
					foreach (IAECMaterial mat in constructionProperties.Materials)
					{
						this.cboMatInside.Items.Add (mat.Name);
						this.cboMatOutside.Items.Add (mat.Name);
					}
				}
				else
				{
					// Without construction properties the combos are only disabled; their existing
					// items stay.
					this.cboMatInside.Enabled = false;
					this.cboMatOutside.Enabled = false;
				}
			}
			finally
			{
				this.updatingContent = false;
			}
		}

		/// <summary>
		/// Gets or sets the casement that has to fit/not to fit a filling.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable (false)]
		public Casement Casement
		{
			get { return this.casement; }
			set { this.casement = value; }
        }

        internal void UpdateFromCasement()
        {
			if (this.casement == null)
				return;

			this.updatingContent = true;
			try
			{
				if (this.casement.Filling == null)
				{
					// Option value 0 stands for no filling; every non-null filling, solid or not,
					// maps to option 1.
					this.optFillingType.Value = 0;
				}
				else if (this.casement.Filling is Torvolio.CaltaRa.Elements.OpeningConstruction.FillingSolid)
				{
					this.optFillingType.Value = 1;
				}
				else
				{
					this.optFillingType.Value = 1;
				}

                if (this.casement.Filling != null)
                {
					this.numDepth.Value = this.casement.Filling.Depth;
					// A material index is applied only when the list is enabled and has items;
					// without loaded materials the combo keeps its previous selection.
					if (cboMatInside.Enabled && cboMatInside.Items.Count > 0)
					{
						cboMatInside.SelectedIndex = casement.Filling.MaterialIndexInside;
					}
					if (cboMatOutside.Enabled && cboMatOutside.Items.Count > 0)
					{
						cboMatOutside.SelectedIndex = casement.Filling.MaterialIndexOutside;
					}
				}
			}
			finally
			{
				this.updatingContent = false;
			}
		}

		protected virtual void FireFillingChanged()
		{
			if (FillingChanged != null)
			{
				FillingChanged (this, EventArgs.Empty);
			}
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();

			base.Dispose(disposing);
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CasementFillingControl));
			Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
			this.lblDepth = new System.Windows.Forms.Label();
			this.numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblFillingType = new System.Windows.Forms.Label();
			this.optFillingType = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.lblMatInside = new System.Windows.Forms.Label();
			this.lblMatOutside = new System.Windows.Forms.Label();
			this.cboMatInside = new System.Windows.Forms.ComboBox();
			this.cboMatOutside = new System.Windows.Forms.ComboBox();
			((System.ComponentModel.ISupportInitialize)(this.numDepth)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.optFillingType)).BeginInit();
			this.SuspendLayout();
			// 
			// lblDepth
			// 
			resources.ApplyResources(this.lblDepth, "lblDepth");
			this.lblDepth.Name = "lblDepth";
			// 
			// numDepth
			// 
			this.numDepth.BackColor = System.Drawing.Color.Transparent;
			this.numDepth.LabelWidth = 24;
			resources.ApplyResources(this.numDepth, "numDepth");
			this.numDepth.MaxValue = 1D;
			this.numDepth.Name = "numDepth";
			this.numDepth.Value = 1D;
			this.numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.WallLength;
			this.numDepth.ValueChanged += new System.EventHandler(this.OnValueChanged);
			// 
			// lblFillingType
			// 
			resources.ApplyResources(this.lblFillingType, "lblFillingType");
			this.lblFillingType.Name = "lblFillingType";
			// 
			// optFillingType
			// 
			this.optFillingType.BackColor = System.Drawing.Color.Transparent;
			this.optFillingType.BackColorInternal = System.Drawing.Color.Transparent;
			this.optFillingType.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem1.DataValue = 0;     // None filling
			resources.ApplyResources(valueListItem1, "valueListItem1");
			valueListItem2.DataValue = 1;	// Solid filling
			resources.ApplyResources(valueListItem2, "valueListItem2");
			valueListItem3.DataValue = 2;
			resources.ApplyResources(valueListItem3, "valueListItem3");
			valueListItem4.DataValue = 3;
			resources.ApplyResources(valueListItem4, "valueListItem4");
			this.optFillingType.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2,
            valueListItem3,
            valueListItem4});
			this.optFillingType.ItemSpacingHorizontal = 2;
			this.optFillingType.ItemSpacingVertical = 2;
			resources.ApplyResources(this.optFillingType, "optFillingType");
			this.optFillingType.Name = "optFillingType";
			this.optFillingType.TextIndentation = 2;
			this.optFillingType.ValueChanged += new System.EventHandler(this.OnFillingTypeValueChanged);
			// 
			// lblMatInside
			// 
			resources.ApplyResources(this.lblMatInside, "lblMatInside");
			this.lblMatInside.Name = "lblMatInside";
			// 
			// lblMatOutside
			// 
			resources.ApplyResources(this.lblMatOutside, "lblMatOutside");
			this.lblMatOutside.Name = "lblMatOutside";
			// 
			// cboMatInside
			// 
			this.cboMatInside.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboMatInside.FormattingEnabled = true;
			resources.ApplyResources(this.cboMatInside, "cboMatInside");
			this.cboMatInside.Name = "cboMatInside";
			this.cboMatInside.SelectedIndexChanged += new System.EventHandler(this.OnMatInsideSelectedIndexChanged);
			// 
			// cboMatOutside
			// 
			this.cboMatOutside.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboMatOutside.FormattingEnabled = true;
			resources.ApplyResources(this.cboMatOutside, "cboMatOutside");
			this.cboMatOutside.Name = "cboMatOutside";
			this.cboMatOutside.SelectedIndexChanged += new System.EventHandler(this.OnMatOutsideSelectedIndexChanged);
			// 
			// CasementFillingControl
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.cboMatOutside);
			this.Controls.Add(this.cboMatInside);
			this.Controls.Add(this.lblMatOutside);
			this.Controls.Add(this.lblMatInside);
			this.Controls.Add(this.lblDepth);
			this.Controls.Add(this.numDepth);
			this.Controls.Add(this.lblFillingType);
			this.Controls.Add(this.optFillingType);
			this.Name = "CasementFillingControl";
			((System.ComponentModel.ISupportInitialize)(this.numDepth)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.optFillingType)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		private void OnFillingTypeValueChanged(object sender, EventArgs e)
		{
			if (updatingContent || casement == null)
				return;

			// Value 0 removes the filling. Value 1 and any other value (the option set also holds
			// 2 and 3) give a solid filling, and a new FillingSolid is created only when the
			// current filling is not already one, so choosing solid again keeps its depth and
			// materials.
			switch ((int)optFillingType.Value)
			{
				case 0:
					if (casement.Filling != null)
					{
						casement.Filling = null;
					}
					break;
				case 1:
				default:
					if (!(casement.Filling is Torvolio.CaltaRa.Elements.OpeningConstruction.FillingSolid))
					{
						casement.Filling = new Torvolio.CaltaRa.Elements.OpeningConstruction.FillingSolid(casement);
						// The controls show the new filling's depth and materials.
						this.updatingContent = true;
						try
						{
							this.numDepth.Value = casement.Filling.Depth;
							if (cboMatInside.Enabled && cboMatInside.Items.Count > 0)
							{
								cboMatInside.SelectedIndex = casement.Filling.MaterialIndexInside;
							}
							if (cboMatOutside.Enabled && cboMatOutside.Items.Count > 0)
							{
								cboMatOutside.SelectedIndex = casement.Filling.MaterialIndexOutside;
							}
						}
						finally
						{
							this.updatingContent = false;
						}
					}
					break;
			}

			// Raised after every option change, including one that left the casement's filling as
			// it was.
			FireFillingChanged();
		}
		private void OnValueChanged(object sender, EventArgs e)
		{
			// Depth and materials apply only to an existing filling; with none, the edit is
			// ignored.
			if (updatingContent || casement == null || casement.Filling == null)
				return;

			casement.Filling.Depth = this.numDepth.Value;

			FireFillingChanged();
		}

		private void OnMatInsideSelectedIndexChanged(object sender, EventArgs e)
		{
			if (updatingContent || casement == null || casement.Filling == null)
				return;

			// The combo index is stored as is; it matches the Materials position because
			// InitializeContent fills both lists in that order.
			casement.Filling.MaterialIndexInside = this.cboMatInside.SelectedIndex;

			FireFillingChanged();
		}

		private void OnMatOutsideSelectedIndexChanged(object sender, EventArgs e)
		{
			if (updatingContent || casement == null || casement.Filling == null)
				return;

			casement.Filling.MaterialIndexOutside = this.cboMatOutside.SelectedIndex;

			FireFillingChanged();
		}
	}
}
