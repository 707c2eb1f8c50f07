#region Using Directives

using System;
using System.ComponentModel;
using System.Windows.Forms;

using Infragistics.Win.UltraWinGrid;
using Infragistics.Win.UltraWinDataSource;
using Infragistics.Win.UltraWinEditors;

using Brivelin.CyMath;
using Brivelin.CyMath.Geometry3D;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;
using Brivelin.CyCore;
using Brivelin.CyCore.Quantities;
using Brivelin.CyCore.UndoRedo;
using Brivelin.CyCore.Visualization;
using Brivelin.CyCore.Property;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Imaging;

#endregion

namespace Brivelin.PlugIns.Quantities.Export
{
	/// <summary>
	/// Property page that shows and edits the IsEnclosed flag of an ApartmentWoFlVProperties object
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

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Prevent recursive calls
            if (updatingDialogData)
                return UpdateDialogDataResult.NoChange;

            // Get and check Property-Object
            ApartmentWoFlVProperties p = Data as ApartmentWoFlVProperties;

            // The type check comes before the guard flag is set, so an early return leaves the
            // flag false.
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

            // Reset on the success paths; nothing between setting and resetting the flag throws in
            // the shown code.
            updatingDialogData = false;

            return updateResult;
        }

        #endregion Update methods
    }
}
