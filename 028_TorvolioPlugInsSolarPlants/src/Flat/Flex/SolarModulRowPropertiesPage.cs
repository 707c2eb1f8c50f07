/*
 * Edits the distance from a module row to the next row on a dialog page. The value is either typed
 * as a number or picked from a named distance list taken from a sibling page's flexible grid.
 * OnInitDialogPage copies that list into the row properties and fills the combo box.
 * UpdateDialogData moves the value between controls and data in either direction, and enables the
 * numeric editor only when the free-value entry is selected. The updatingDialogData flag is shared
 * by the handlers so that control changes made from code do not write back into the data.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Flat.Flex
{
	public class SolarModulRowPropertiesPage : CyUserDialogPage
	{
        public SolarModulRowPropertiesPage() : this(false)
        {
        }

        /// <summary>
        /// With preInitialize set, only the page size and title are read from resources and no
        /// controls are created. InitializeComponent then runs in PostInitialize, so the controls
        /// are null until that call.
        /// </summary>
        public SolarModulRowPropertiesPage(bool preInitialize)
        {
            if (preInitialize)
            {
                this.preInitialized = true;
                var resources = new System.Resources.ResourceManager(typeof(SolarModulRowPropertiesPage));
                this.preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
                this.preInitText = resources.GetString("$this.Text");
            }
            else
            {
                this.InitializeComponent();
            }
        }        
		
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
            // The previous flag value is restored in the finally block. While the flag is set, the
            // combo box handler ignores the selection changes made below.
            var updating = this.updatingDialogData;
            try
            {
                this.updatingDialogData = true;

                var properties = this.Data as SolarModulRowProperties;
                if (properties == null)
                    return;

                // Uses the first other page whose data is area properties with a flexible grid; if
                // there is none, DialogDistanceList keeps its current content.
                foreach (CyPageNode node in this.PageNode.DialogPageContainer.PageNodes)
                    if (this != node.DialogPage && node.DialogPage.Data is SolarAreaProperties areaProperties)
                        if (areaProperties.Grid is GridFlex layout)
                        {
                            properties.DialogDistanceList = layout.GetDialogDistanceList();
                            break;
                        }

                // An empty list leaves only the free-value entry in the combo box. A single entry
                // sets just the numeric value and leaves the combo items untouched. A longer list
                // puts every key in the combo box in list order, so combo index and list position
                // match.
                if (properties.DialogDistanceList.Count < 1)
                {
                    this.cboSelDistance.Items.Clear();
                    this.cboSelDistance.Items.Add(Strings.strRowDistanceFreeValue);
                    this.cboSelDistance.SelectedIndex = 0;
                    this.numRowDistance.Value = properties.DistanceToNext;
                }
                else if (properties.DialogDistanceList.Count == 1)
                    this.numRowDistance.Value = properties.DistanceToNext;
                else
                {
                    this.cboSelDistance.Items.Clear();
                    for (var n = 0; n < properties.DialogDistanceList.Count; n++)
                    {
                        var kv = properties.DialogDistanceList.ElementAt(n);
                        this.cboSelDistance.Items.Add(kv.Key);
                    }

                    var selIndex = -1;
                    var freeString = Strings.strRowDistanceFreeValue;

                    // Picks the first non-free entry within 0.0001 of the current distance. With
                    // values 2.0, free and 3.0, a distance of 3.0 gives index 2. A distance of 2.5
                    // matches nothing and falls back to the free entry at index 1, or to index 0
                    // if the list has no free entry.
                    for (var n = 0; n < properties.DialogDistanceList.Count; n++)
                    {
                        var kv = properties.DialogDistanceList.ElementAt(n);
                        if (Math.Abs(properties.DistanceToNext - kv.Value) < 0.0001 &&
                            string.Compare(freeString, kv.Key) != 0)
                        {
                            selIndex = n;
                            break;
                        }
                    }

                    if (selIndex < 0)
                    {
                        for (var n = 0; n < properties.DialogDistanceList.Count; n++)
                        {
                            var kv = properties.DialogDistanceList.ElementAt(n);
                            if (string.Compare(freeString, kv.Key) != 0) continue;
                            selIndex = n;
                            break;
                        }

                        if (selIndex < 0)
                            selIndex = 0;
                    }
                    this.cboSelDistance.SelectedIndex = selIndex;
                }
            }
            finally
            {
                this.updatingDialogData = updating;
				base.OnInitDialogPage(sender, e);
			}
		}

		/// <summary>
		/// With updateDialogData true the control values are written into the row properties;
		/// otherwise the properties are shown in the controls. In both cases the numeric editor is
		/// then enabled only if the selected combo entry is the free value or the list is empty.
		/// Returns Idle when called during another update.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (this.updatingDialogData)
                return UpdateDialogDataResult.Idle;

            var properties = this.Data as SolarModulRowProperties;
            if (properties == null)
                return UpdateDialogDataResult.NoProperties;

            var result = UpdateDialogDataResult.Failed;

            this.updatingDialogData = true;

            try
            {
                if (updateDialogData)
                {
                    properties.DistanceToNext = this.numRowDistance.Value;
                    properties.UseCommonRowDistance = this.chkDistanceForAll.Checked;
                    this.setShadowDistAutoState();
                    result = UpdateDialogDataResult.DialogPageChanged;
                }
                else
                {
                    this.numRowDistance.Value = properties.DistanceToNext;
                    this.chkDistanceForAll.Checked = properties.UseCommonRowDistance;
                    result = UpdateDialogDataResult.DataUpdated_WOActualizingDialogData;
                }

                var selIndex = this.cboSelDistance.SelectedIndex;
                var freeOption = Strings.strRowDistanceFreeValue;
                var isFreeOption = false;

                // A selected index outside the list, such as -1 when nothing is selected, makes
                // ElementAt throw. The catch then selects the first combo entry and treats it as
                // free.
                try
                {
                    if (properties.DialogDistanceList.Count > 0)
                    {
                        var kv = properties.DialogDistanceList.ElementAt(selIndex);
                        if (string.Compare(freeOption, kv.Key, true) == 0)
                            isFreeOption = true;
                    }
                    else 
                        isFreeOption = true;
                }
                catch
                {
                    this.cboSelDistance.SelectedIndex = 0;
                    isFreeOption = true;
                }

                this.numRowDistance.Enabled = isFreeOption;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                this.updatingDialogData = false;
            }

            return result;
        }

        /// <summary>
        /// Compares the row distance with three times the module projection height. If they differ
        /// by more than 0.00001, or the distance is not shared by all rows, ShadowDistAuto is
        /// switched off. For a projection height of 0.5 the expected distance is 1.5, so a distance
        /// of 1.6 clears the flag. A row inside a flat element updates its parent area's
        /// properties; otherwise every generic flat properties object among its dialog data objects
        /// is checked.
        /// </summary>
        private void setShadowDistAutoState()
        {
            if (!(this.Data is SolarModulRowProperties rowProp))
                return;

            if (rowProp.Parent is GenericFlatStandard.GenericFlatElement element)
            {
                var areaProp = element.ParentAreaElement.IPlantProperties as GenericFlatStandard.GenericFlatProperties;

                if (Math.Abs(rowProp.DistanceToNext - areaProp.ModulProjectionHeight * 3d) > 0.00001 ||
                    !rowProp.UseCommonRowDistance)
                    areaProp.ShadowDistAuto = false;
            }
            else
                foreach (var prop in rowProp.DialogDataObjects)
                    if (prop is GenericFlatStandard.GenericFlatProperties genericProp)
                        if (Math.Abs(rowProp.DistanceToNext - genericProp.ModulProjectionHeight * 3d) > 0.00001 ||
                            !rowProp.UseCommonRowDistance) 
                            genericProp.ShadowDistAuto = false;
        }

        protected override void OnFinishedDialogPage(object sender, CyFinishDialogEventArgs e)
        {
            base.OnFinishedDialogPage(sender, e);
            SolarModulRowProperties.RowDistanceChanged -= this._rowDistanceChanged;
        }

        /// <summary>
        /// Takes the sender as the new distance. A double that differs from the current value by
        /// more than 0.00001 is stored, marked as common to all rows and shown in the controls; any
        /// other sender is ignored.
        /// </summary>
        private void _rowDistanceChanged(object a, EventArgs b)
        {
            var updatingState = this.updatingDialogData;
            try
            {
                if (this.updatingDialogData)
                    return;

                if (!(this.Data is SolarModulRowProperties properties))
                    return;

                if (a is double newSaveList && Math.Abs((double)newSaveList - properties.DistanceToNext) > 0.00001)
                {
                    properties.DistanceToNext = (double)newSaveList;
                    properties.UseCommonRowDistance = true;
                    this.UpdateDialogData(false);
                }
            }
            finally
            {
                this.updatingDialogData = updatingState;
            }
        }

        /// <summary>
        /// A non-free entry copies its value into DistanceToNext, while the free entry keeps the
        /// current value. UpdateDialogData(false) then shows the value and sets whether the numeric
        /// editor is enabled, before the page reports itself changed.
        /// </summary>
        private void cboSelDistance_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.updatingDialogData)
                return;

            if (!(this.Data is SolarModulRowProperties properties))
                return;

            if (properties.DialogDistanceList.Count > 0)
            {
                var freeOption = Strings.strRowDistanceFreeValue;
                var kv = properties.DialogDistanceList.ElementAt(this.cboSelDistance.SelectedIndex);
                if (string.Compare(freeOption, kv.Key, true) != 0)
                    properties.DistanceToNext = kv.Value;
            }
            this.UpdateDialogData(false);
            this.OnDialogPageChanged(this, null);
        }

        public override void PostInitialize()
        {
            base.PostInitialize();
            this.InitializeComponent();
        }

		protected override void Dispose(bool disposing)
		{
			if ( disposing && (this.components != null)) 
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(SolarModulRowPropertiesPage));
            this.numRowDistance = new CyGUI.Controls.NumericEditor();
            this.lbRowDistance = new System.Windows.Forms.Label();
            this.chkDistanceForAll = new System.Windows.Forms.CheckBox();
            this.boxDistance = new System.Windows.Forms.GroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.cboSelDistance = new CyGUI.Controls.UniqueStringObjectComboBox();
            ((System.ComponentModel.ISupportInitialize)(this.numRowDistance)).BeginInit();
            this.boxDistance.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // numRowDistance
            // 
            this.numRowDistance.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numRowDistance, "numRowDistance");
            this.numRowDistance.MaxValue = 10000;
            this.numRowDistance.Name = "numRowDistance";
            this.numRowDistance.ValueType = CyGUI.Controls.NumericValueType.Double;
            // 
            // lbRowDistance
            // 
            resources.ApplyResources(this.lbRowDistance, "lbRowDistance");
            this.lbRowDistance.Name = "lbRowDistance";
            // 
            // chkDistanceForAll
            // 
            resources.ApplyResources(this.chkDistanceForAll, "chkDistanceForAll");
            this.chkDistanceForAll.Name = "chkDistanceForAll";
            this.chkDistanceForAll.UseVisualStyleBackColor = true;
            // 
            // boxDistance
            // 
            resources.ApplyResources(this.boxDistance, "boxDistance");
            this.boxDistance.Controls.Add(this.label1);
            this.boxDistance.Controls.Add(this.chkDistanceForAll);
            this.boxDistance.Controls.Add(this.numRowDistance);
            this.boxDistance.Controls.Add(this.cboSelDistance);
            this.boxDistance.Controls.Add(this.lbRowDistance);
            this.boxDistance.Name = "boxDistance";
            this.boxDistance.TabStop = false;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // cboSelDistance
            // 
            resources.ApplyResources(this.cboSelDistance, "cboSelDistance");
            this.cboSelDistance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSelDistance.FormattingEnabled = true;
            this.cboSelDistance.Items.AddRange(new object[] {
            resources.GetString("cboSelDistance.Items"),
            resources.GetString("cboSelDistance.Items1"),
            resources.GetString("cboSelDistance.Items2"),
            resources.GetString("cboSelDistance.Items3"),
            resources.GetString("cboSelDistance.Items4"),
            resources.GetString("cboSelDistance.Items5")});
            this.cboSelDistance.Name = "cboSelDistance";
            // 
            // SolarModulRowPropertiesPage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.boxDistance);
            this.Name = "SolarModulRowPropertiesPage";
            ((System.ComponentModel.ISupportInitialize)(this.numRowDistance)).EndInit();
            this.boxDistance.ResumeLayout(false);
            this.boxDistance.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
		}
		private System.ComponentModel.IContainer components;
		private NumericEditor numRowDistance;
		private System.Windows.Forms.Label lbRowDistance;
		private CheckBox chkDistanceForAll;
		private GroupBox boxDistance;
		private UniqueStringObjectComboBox cboSelDistance;
		private Label label1;
	}
}
