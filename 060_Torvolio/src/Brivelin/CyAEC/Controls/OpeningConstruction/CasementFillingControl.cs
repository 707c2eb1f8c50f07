/*
 * Edits the filling of one casement in a small panel with a filling type option set, a depth
 * editor and inside and outside material lists. InitializeContent fills both material lists from
 * the construction properties. InitializeUI then copies the assigned Casement's filling into the
 * controls, so Casement must be set first; without it InitializeUI does nothing. Each change
 * handler writes its new value straight into the casement's filling and raises FillingChanged. A
 * shared _bInitializing flag makes those handlers return while code is setting control values, so
 * loading the panel never writes back to the casement.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Infragistics.Win.UltraWinTabControl;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.Misc;
using Brivelin.CyAEC.Elements.OpeningConstruction;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Materials;
using Brivelin.CyCore.Collections;
using Brivelin.CyGUI.Controls;
using Brivelin.PrilaZo;

namespace Brivelin.CyAEC.Controls.OpeningConstruction
{
	public class CasementFillingControl : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Casement being edited; the handlers change its Filling in place, so every edit takes
		/// effect without a separate commit step.
		/// </summary>
		private Brivelin.CyAEC.Elements.OpeningConstruction.Casement _casement = null;
		/// <summary>
		/// True while code sets control values; every change handler returns early on it so
		/// programmatic updates are not taken as user edits.
		/// </summary>
		private bool _bInitializing = false;
		private System.EventHandler _eventFillingChanged = null;
		private System.Windows.Forms.Label label2;
		private Brivelin.CyGUI.Controls.NumericEditor fillingDepthEditor;
		private System.Windows.Forms.Label label3;
		private Infragistics.Win.UltraWinEditors.UltraOptionSet fillingTypeOptionSet;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.ComboBox insideMaterialComboBox;
		private System.Windows.Forms.ComboBox outsideMaterialComboBox;

		public CasementFillingControl()
		{
			InitializeComponent();
		}

		#region Events
		[Description("Occurs when the user changed one of the filling parameters.")]
		public event System.EventHandler FillingChanged
		{
			add { _eventFillingChanged += value; }
			remove { _eventFillingChanged -= value; }
		}

		#endregion

		#region Startup

		/// <summary>
		/// Refills both material lists with the names from constructionProperties.Materials in
		/// enumeration order, so a list index equals the material's position; the casement's
		/// material indices are read and written as such positions. With null the lists are
		/// disabled but keep their old items.
		/// </summary>
		public void InitializeContent(Brivelin.CyAEC.Elements.OpeningConstruction.OpeningConstructionProperties constructionProperties)
		{
			try
			{
				// Clearing the lists can change SelectedIndex; the flag keeps the material
				// handlers from writing that change into the casement.
				_bInitializing = true;
				
				if (null != constructionProperties)
				{
					this.insideMaterialComboBox.Enabled  = true;
					this.outsideMaterialComboBox.Enabled = true;

					// add material names
					this.insideMaterialComboBox.Items.Clear();
					this.outsideMaterialComboBox.Items.Clear();

					// build material list

					IAECMaterialEnumerator oEnumerator = constructionProperties.Materials.GetEnumerator() as IAECMaterialEnumerator;

					try
					{
						while (oEnumerator.MoveNext())
						{
							IAECMaterial oAECMaterial = oEnumerator.Current as IAECMaterial;
							this.insideMaterialComboBox.Items.Add(oAECMaterial.Name);
							this.outsideMaterialComboBox.Items.Add(oAECMaterial.Name);
						}
					}
					finally
					{
						// The enumerator is disposed only when it implements IDisposable.
						if (oEnumerator is IDisposable)
							((IDisposable)oEnumerator).Dispose();
					}
				}
				else
				{
					this.insideMaterialComboBox.Enabled  = false;
					this.outsideMaterialComboBox.Enabled = false;
				}
			}
			finally
			{
				_bInitializing = false;
			}
		}

		#endregion
		
		#region Signs

		/// <summary>
		/// Setting the casement does not refresh the controls; InitializeUI must be called
		/// afterwards.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden),
		Browsable(false)]
		public Brivelin.CyAEC.Elements.OpeningConstruction.Casement Casement
		{
			get
			{
				return _casement;
			}
			set
			{
				_casement = value;
			}
		}

		#endregion

		#region Methods

		/// <summary>
		/// Copies the casement's filling into the controls. Without a casement the controls stay
		/// as they are.
		/// </summary>
		internal void InitializeUI()
		{
			if (null == _casement)
				return;

			try
			{
				_bInitializing = true;

				// Any non-null filling, FillingSolid or not, selects the Solid option.
				if (null == _casement.Filling)
					fillingTypeOptionSet.Value = (int)CasementFillingPresentation.None;
				else if (_casement.Filling is Brivelin.CyAEC.Elements.OpeningConstruction.FillingSolid)
					fillingTypeOptionSet.Value = (int)CasementFillingPresentation.Solid;
				else
					fillingTypeOptionSet.Value = (int)CasementFillingPresentation.Solid;
				
				if (null != _casement.Filling)
				{
					this.fillingDepthEditor.Value = _casement.Filling.Depth;

					// A selection is set only when the list is enabled and filled; the stored
					// index must lie within the item count, since SelectedIndex throws for
					// out-of-range values other than -1.
					if (this.insideMaterialComboBox.Enabled)
						if (this.insideMaterialComboBox.Items.Count > 0)
							this.insideMaterialComboBox.SelectedIndex = _casement.Filling.MaterialIndexInside;
					if (this.outsideMaterialComboBox.Enabled)
						if (this.outsideMaterialComboBox.Items.Count > 0)
							this.outsideMaterialComboBox.SelectedIndex = _casement.Filling.MaterialIndexOutside;
				}
			}
			finally
			{
				_bInitializing = false;
			}
		}

		/// <summary>
		/// Raised only after a user edit reaches the casement; InitializeContent and InitializeUI
		/// never raise it because of the flag.
		/// </summary>
		protected virtual void FireFillingChanged()
		{
			if (null != _eventFillingChanged)
				_eventFillingChanged(this, System.EventArgs.Empty);
		}

		#endregion

		#region Event Handling

		private void fillingTypeOptionSet_ValueChanged(object sender, System.EventArgs e)
		{
			if (_bInitializing)
				return;

			if (null == _casement)
				return;

			// None removes the filling; every other item, whether Solid, Glass or Textile, goes to
			// the default branch and ends up with a FillingSolid.
			switch ((int)fillingTypeOptionSet.Value)
			{
				case (int)CasementFillingPresentation.None:
					if (null != _casement.Filling)
						_casement.Filling = null;
					break;
					
				default:
					// An existing FillingSolid is kept unchanged, so switching between the
					// non-None options does not reset depth or materials.
					if (!(_casement.Filling is Brivelin.CyAEC.Elements.OpeningConstruction.FillingSolid))
					{
						_casement.Filling = new Brivelin.CyAEC.Elements.OpeningConstruction.FillingSolid(_casement);
						try
						{
							// Shows the new filling's defaults; the flag stops the depth and
							// material handlers from writing them back and firing extra events, so
							// only the single FillingChanged below follows.
							_bInitializing = true;
							this.fillingDepthEditor.Value = _casement.Filling.Depth;
							if (this.insideMaterialComboBox.Enabled && this.insideMaterialComboBox.Items.Count > 0)
								this.insideMaterialComboBox.SelectedIndex = _casement.Filling.MaterialIndexInside;
							if (this.outsideMaterialComboBox.Enabled && this.outsideMaterialComboBox.Items.Count > 0)
								this.outsideMaterialComboBox.SelectedIndex = _casement.Filling.MaterialIndexOutside;
						}
						finally
						{
							_bInitializing = false;
						}
					}
					break;
			}

			// Fires even when the None case found no filling to remove.
			FireFillingChanged();
		}

		private void fillingDepthEditor_ValueChanged(object sender, System.EventArgs e)
		{
			if (_bInitializing)
				return;

			if (null == _casement)
				return;

			// Without a filling, as when None is selected, depth changes are not stored.
			if (null == _casement.Filling)
				return;

			_casement.Filling.Depth = fillingDepthEditor.Value;

			FireFillingChanged();
		}

		private void insideMaterialComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (_bInitializing)
				return;

			if (null == _casement)
				return;

			if (null == _casement.Filling)
				return;

			// The list position is stored as the inside material index, matching the enumeration
			// order used in InitializeContent.
			_casement.Filling.MaterialIndexInside = insideMaterialComboBox.SelectedIndex;

			FireFillingChanged();
		}

		private void outsideMaterialComboBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (_bInitializing)
				return;

			if (null == _casement)
				return;

			if (null == _casement.Filling)
				return;

			_casement.Filling.MaterialIndexOutside = outsideMaterialComboBox.SelectedIndex;
			
			FireFillingChanged();
		}

		#endregion

		#region InitializeComponent

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Each option item's DataValue, 0 to 3, is what fillingTypeOptionSet.Value returns and
		/// what the type handler casts to int.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Brivelin.CyAEC.Controls.OpeningConstruction.CasementFillingControl));
			Infragistics.Win.ValueListItem valueListItem1 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem2 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem3 = new Infragistics.Win.ValueListItem();
			Infragistics.Win.ValueListItem valueListItem4 = new Infragistics.Win.ValueListItem();
			this.label2 = new System.Windows.Forms.Label();
			this.fillingDepthEditor = new Brivelin.CyGUI.Controls.NumericEditor();
			this.label3 = new System.Windows.Forms.Label();
			this.fillingTypeOptionSet = new Infragistics.Win.UltraWinEditors.UltraOptionSet();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.insideMaterialComboBox = new System.Windows.Forms.ComboBox();
			this.outsideMaterialComboBox = new System.Windows.Forms.ComboBox();
			((System.ComponentModel.ISupportInitialize)(this.fillingDepthEditor)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.fillingTypeOptionSet)).BeginInit();
			this.SuspendLayout();
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// fillingDepthEditor
			// 
			this.fillingDepthEditor.BackColor = System.Drawing.Color.Transparent;
			this.fillingDepthEditor.LabelWidth = 24;
			resources.ApplyResources(this.fillingDepthEditor, "fillingDepthEditor");
			this.fillingDepthEditor.MaxValue = 1;
			this.fillingDepthEditor.Name = "fillingDepthEditor";
			this.fillingDepthEditor.Value = 1;
			this.fillingDepthEditor.ValueType = Brivelin.CyGUI.Controls.NumericValueType.MeasurementPlanar;
			this.fillingDepthEditor.ValueChanged += new System.EventHandler(this.fillingDepthEditor_ValueChanged);
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// fillingTypeOptionSet
			// 
			this.fillingTypeOptionSet.BackColor = System.Drawing.Color.Transparent;
			this.fillingTypeOptionSet.BackColorInternal = System.Drawing.Color.Transparent;
			this.fillingTypeOptionSet.BorderStyle = Infragistics.Win.UIElementBorderStyle.None;
			valueListItem1.DataValue = 0;
			resources.ApplyResources(valueListItem1, "fillingTypeOptionSetItem_None");
			valueListItem2.DataValue = 1;
			resources.ApplyResources(valueListItem2, "fillingTypeOptionSetItem_Solid");
			valueListItem3.DataValue = 2;
			resources.ApplyResources(valueListItem3, "fillingTypeOptionSetItem_Glass");
			valueListItem4.DataValue = 3;
			resources.ApplyResources(valueListItem4, "fillingTypeOptionSetItem_Textile");
			this.fillingTypeOptionSet.Items.AddRange(new Infragistics.Win.ValueListItem[] {
            valueListItem1,
            valueListItem2,
            valueListItem3,
            valueListItem4});
			this.fillingTypeOptionSet.ItemSpacingHorizontal = 2;
			this.fillingTypeOptionSet.ItemSpacingVertical = 2;
			resources.ApplyResources(this.fillingTypeOptionSet, "fillingTypeOptionSet");
			this.fillingTypeOptionSet.Name = "fillingTypeOptionSet";
			this.fillingTypeOptionSet.TextIndentation = 2;
			this.fillingTypeOptionSet.ValueChanged += new System.EventHandler(this.fillingTypeOptionSet_ValueChanged);
			// 
			// label4
			// 
			resources.ApplyResources(this.label4, "label4");
			this.label4.Name = "label4";
			// 
			// label5
			// 
			resources.ApplyResources(this.label5, "label5");
			this.label5.Name = "label5";
			// 
			// insideMaterialComboBox
			// 
			this.insideMaterialComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.insideMaterialComboBox.FormattingEnabled = true;
			resources.ApplyResources(this.insideMaterialComboBox, "insideMaterialComboBox");
			this.insideMaterialComboBox.Name = "insideMaterialComboBox";
			this.insideMaterialComboBox.SelectedIndexChanged += new System.EventHandler(this.insideMaterialComboBox_SelectedIndexChanged);
			// 
			// outsideMaterialComboBox
			// 
			this.outsideMaterialComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.outsideMaterialComboBox.FormattingEnabled = true;
			resources.ApplyResources(this.outsideMaterialComboBox, "outsideMaterialComboBox");
			this.outsideMaterialComboBox.Name = "outsideMaterialComboBox";
			this.outsideMaterialComboBox.SelectedIndexChanged += new System.EventHandler(this.outsideMaterialComboBox_SelectedIndexChanged);
			// 
			// CasementFillingControl
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.outsideMaterialComboBox);
			this.Controls.Add(this.insideMaterialComboBox);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.fillingDepthEditor);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.fillingTypeOptionSet);
			this.Name = "CasementFillingControl";
			((System.ComponentModel.ISupportInitialize)(this.fillingDepthEditor)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.fillingTypeOptionSet)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
