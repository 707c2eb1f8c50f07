/*
 * Edits one stair property, the minimum distance to the next landing, through a numeric editor
 * placed in a group box with a picture and labels. Construction either builds the controls at once
 * or, when pre-initialised, only reads the page size and title from resources; in that case
 * PostInitialize builds the controls later. UpdateDialogData moves the value between the editor
 * and the BaseStairProperties in Data, in the direction chosen by its flag.
 */
#region Using Directives

using System;
using System.Text;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements.Stair;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;

#endregion

namespace Torvolio.PlugIns.StairConstruction
{
    public partial class StairLandingPage : CyUserDialogPage
    {
        #region Class-Members (Private, Protected)

        /// <summary>
        /// Group box that contains the editor, the picture and both labels, all placed and sized
        /// from resources.
        /// </summary>
        private Infragistics.Win.Misc.UltraGroupBox gBoxStairAperture;
        private PictureBox pictureBox1;
        private Label label1;
        private Label lblMinLength;
        /// <summary>
        /// Shows MinDistanceToNextLanding as a meter value while the page is open.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numMinLength;
        private System.ComponentModel.Container components = null;
        #endregion

        #region Construktors / Destruktor

        /// <summary>
        /// Default construction builds the full layout immediately.
        /// </summary>
        public StairLandingPage() : this(false)
        {
        }

        /// <summary>
        /// With preInitialize true, no child control is created; only size and title are stored, so
        /// PostInitialize must run before the controls are used. Otherwise the layout is built
        /// here.
        /// </summary>
        public StairLandingPage(bool preInitialize)
        {
			if (preInitialize)
			{
				this.preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(StairLandingPage));
				this.preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
				this.preInitText = resources.GetString("$this.Text");
			}
			else
			{
				this.InitializeLayout();
			}
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose (disposing);
        }

        #endregion // Destruktor / Construktors

        #region Eigenschaften (Public)

        #endregion // Eigenschaften (Public)

        #region Methoden(Protected)

        /// <summary>
        /// With false, loads the stored minimum distance into the editor and reports Updated; with
        /// true, writes the editor value back and reports DataChanged. Data that is not
        /// BaseStairProperties gives Failed without touching the editor.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A call made while an update is already in progress returns None instead of
            // transferring the value again.
            if (this.updatingDialogData)
                return UpdateDialogDataResult.None;

            BaseStairProperties baseStair = this.Data as BaseStairProperties;
            if (baseStair == null)
                return UpdateDialogDataResult.Failed;

            this.updatingDialogData = true;
            UpdateDialogDataResult ret;

            if (updateDialogData == false)
            {
                this.numMinLength.Value = baseStair.MinDistanceToNextLanding;
                ret = UpdateDialogDataResult.Updated;
            }
            else
            {
                baseStair.MinDistanceToNextLanding = this.numMinLength.Value;
                ret = UpdateDialogDataResult.DataChanged;
            }

            this.updatingDialogData = false;

            return ret;
        }

        /// <summary>
        /// Creates the controls and applies their localized layout from the resources keyed by this
        /// type. Each BeginInit/SuspendLayout is paired with EndInit/ResumeLayout, so all
        /// properties are applied as one batch.
        /// </summary>
        private void InitializeLayout()
        {   
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager (typeof(StairLandingPage));
            this.gBoxStairAperture = new Infragistics.Win.Misc.UltraGroupBox();
            this.numMinLength = new Torvolio.CyGUI.Controls.NumericEditor();
            this.label1 = new System.Windows.Forms.Label();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.lblMinLength = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.gBoxStairAperture)).BeginInit();
            this.gBoxStairAperture.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numMinLength)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // gBoxStairAperture
            // 
            this.gBoxStairAperture.Controls.Add(this.numMinLength);
            this.gBoxStairAperture.Controls.Add(this.label1);
            this.gBoxStairAperture.Controls.Add(this.pictureBox1);
            this.gBoxStairAperture.Controls.Add(this.lblMinLength);
            resources.ApplyResources(this.gBoxStairAperture, "gBoxStairAperture");
            this.gBoxStairAperture.Name = "gBoxStairAperture";
            // 
            // numMinLength
            // 
            this.numMinLength.BackColor = System.Drawing.Color.Transparent;
            this.numMinLength.DecimalPlaces = -4;
            resources.ApplyResources(this.numMinLength, "numMinLength");
            // The editor starts at 1 with an upper limit of 99; UpdateDialogData(false) overwrites
            // the start value with the stored one.
            this.numMinLength.MaxValue = 99D;
            this.numMinLength.Name = "numMinLength";
            this.numMinLength.Value = 1D;
            this.numMinLength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Meter;
            // 
            // label1
            // 
            this.label1.BackColor = System.Drawing.Color.White;
            resources.ApplyResources(this.label1, "label1");
            this.label1.ForeColor = System.Drawing.Color.Red;
            this.label1.Name = "label1";
            // 
            // pictureBox1
            // 
            resources.ApplyResources(this.pictureBox1, "pictureBox1");
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.TabStop = false;
            // 
            // lblMinLength
            // 
            resources.ApplyResources(this.lblMinLength, "lblMinLength");
            this.lblMinLength.Name = "lblMinLength";
            // 
            // StairLandingPage
            // 
            this.Controls.Add(this.gBoxStairAperture);
            this.Name = "StairLandingPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.gBoxStairAperture)).EndInit();
            this.gBoxStairAperture.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numMinLength)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }

		/// <summary>
		/// Completes a page built with preInitialize true by creating its controls after the base
		/// post-initialisation.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize ();

			this.InitializeLayout();
		}

        #endregion // Methoden (Private)
    }
}
