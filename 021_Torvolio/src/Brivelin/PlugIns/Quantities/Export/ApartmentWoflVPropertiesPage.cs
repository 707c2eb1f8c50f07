/*
 * Shows one checkbox bound to the IsEnclosed flag of the ApartmentWoflVProperties object held in
 * Data. Each UpdateDialogData call copies that flag in one direction: from the checkbox into the
 * object, or from the object into the checkbox. The updatingDialogData flag, shared with the base
 * page, makes a call that arrives while an update is running do nothing.
 */
#region Using Directives

using System;
using System.ComponentModel;
using System.Windows.Forms;

using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinDataSource;
using Infragistics.Win.UltraWinEditors;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyCore;
using Torvolio.CyCore.Quantities;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;

#endregion

namespace Torvolio.PlugIns.Quantities.Export
{
	/// <summary>
	/// Property page that shows and edits the IsEnclosed flag of an ApartmentWoflVProperties object
	/// with one checkbox.
	/// </summary>
	public class ApartmentWoflVPropertiesPage: QuantitiesDialogPage
    {
        #region fields

        private System.Windows.Forms.CheckBox chkIsEnclosed;
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Cleanup etc.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion fields

        #region Konstruktor/Designer

        public ApartmentWoflVPropertiesPage()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Designer method 
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ApartmentWoflVPropertiesPage));
            this.chkIsEnclosed = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // chkIsEnclosed
            // 
            resources.ApplyResources(this.chkIsEnclosed, "chkIsEnclosed");
            this.chkIsEnclosed.Name = "chkIsEnclosed";
            this.chkIsEnclosed.UseVisualStyleBackColor = true;
            // 
            // ApartmentWoflVPropertiesPage
            // 
            this.Controls.Add(this.chkIsEnclosed);
            this.Name = "ApartmentWoflVPropertiesPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion Konstruktor/Designer

        #region Update methods

        /// <summary>
        /// When updateDialogData is true, the checkbox state is written into p and the call reports
        /// InData. When it is false, p is written into the checkbox and the call reports
        /// InControls.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Prevent recursive calls
            if (updatingDialogData)
                return UpdateDialogDataResult.NoChange;

            // Get and check Property-Object
            ApartmentWoflVProperties p = Data as ApartmentWoflVProperties;

            // When Data is not this property type, the method returns Error before the guard flag
            // is set, so the flag is never left raised on this path.
            if (p == null)
                return UpdateDialogDataResult.Error;

            updatingDialogData = true;

            UpdateDialogDataResult updateResult;

            // Update Data object with information from page
            if (updateDialogData)
            {
                p.IsEnclosed = chkIsEnclosed.Checked;

                updateResult = UpdateDialogDataResult.InData;
            }
            // Update page with data from Data object
            else
            {
                chkIsEnclosed.Checked = p.IsEnclosed;
                updateResult = UpdateDialogDataResult.InControls;
            }

            // The flag is cleared before returning, so the next call is not taken for a nested one
            // and answered with NoChange.
            updatingDialogData = false;

            return updateResult;
        }

        #endregion Update methods
    }
}
