/*
 * Edits the four tiered levels and four power boundaries of a SolarReimbursementData and keeps the
 * object and the numeric editors in sync. OnInitDialog stores the object and pushes its values
 * into the editors. After that, every editor's ValueChanged runs valueChanged, which copies all
 * eight editor values back into the same object. Boundaries are shown in kW and stored in MW, so
 * they are multiplied or divided by 1000 on the way. The _updating flag is shared by both
 * directions, and each completed transfer raises SolarReimbursementChanged.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolarPlants.Local 
{
	/// <summary>
	/// The host reaches it through ISolarParamsControl, and TheControl hands over the control
	/// itself.
	/// </summary>
	public class SolarParams : System.Windows.Forms.UserControl, ISolarParamsControl
	{
        /// <summary>
        /// True only while UpdateDialogData runs, so a nested call returns Failed at once. This
        /// swallows the ValueChanged events fired while the editors are being filled, so they don't
        /// read back as edits.
        /// </summary>
        bool _updating = false;
        /// <summary>
        /// Null until OnInitDialog receives a non-null argument; replaced by every UpdateDialogData
        /// call that passes the guards.
        /// </summary>
        SolarReimbursementData _reimbursementData;
        private System.ComponentModel.IContainer components;
		private NumericEditor numBoundary2;
		private NumericEditor numBoundary1;
		private NumericEditor numBoundary3;
		private Label lblLevel2;
		private Label lblLevel3;
		private Label lblLevel1;
		private NumericEditor numLevel1;
		private NumericEditor numLevel2;
		private NumericEditor numLevel3;
		private Label lblLevel4;
		private NumericEditor numBoundary4;
		private NumericEditor numLevel4;
		private Label lblBoundary1;
		private Label lblBoundary2;
		private Label lblBoundary3;
		private Label lblBoundary4;

		//Properties ---------------------------------------------
        /// <summary>
        /// gets the form control
        /// </summary>
        public Control TheControl
        {
            get { return this; }
        }

        #region Public Events

        /// <summary>
        /// Occurs on any changes inside the params control that have an impact on the solar reimbursement.
        /// </summary>
        [Description("Occurs on any changes inside the params control that have an impact on the solar reimbursement.")]
        public event EventHandler SolarReimbursementChanged;

        #endregion Public Events

        //Construction -------------------------------------------
        public SolarParams()
		{
			InitializeComponent();
		}

        //Methods ------------------------------------------------
		/// <summary>
		/// This method initializes the dialog.
		/// </summary>
		/// <param name="solarReimbursementData"></param>
        public void OnInitDialog(SolarReimbursementData solarReimbursementData)
        {
            // A null argument leaves both the stored data and the editors unchanged.
            if (solarReimbursementData == null) return;

            _reimbursementData = solarReimbursementData;
            UpdateDialogData(false, _reimbursementData);
        }

        /// <summary>
        /// True copies editors into the data and false copies data into the editors. Levels and
        /// Boundaries each need at least four entries. A shorter list throws inside the try, is
        /// logged and leaves SetDataFailed as the result, possibly after some entries were already
        /// copied. Example: an editor showing 40000 kW stores 40 in Boundaries[1].
        /// </summary>
        public UpdateDialogDataResult UpdateDialogData(bool updateDialogData, SolarReimbursementData solarReimbursementData)
        {
            if (_updating) return UpdateDialogDataResult.Failed;
            if (solarReimbursementData == null) return UpdateDialogDataResult.InvalidInput;

            UpdateDialogDataResult result = UpdateDialogDataResult.SetDataFailed;

            _updating = true;
            _reimbursementData = solarReimbursementData;
            try
            {
                if (updateDialogData)
                {
                    solarReimbursementData.Levels[0] = numLevel1.Value;
                    solarReimbursementData.Levels[1] = numLevel2.Value;
                    solarReimbursementData.Levels[2] = numLevel3.Value;
					solarReimbursementData.Levels[3] = numLevel4.Value;
					
					solarReimbursementData.Boundaries[0] = numBoundary1.Value / 1000; //Scale unit from kW to MW;
                    solarReimbursementData.Boundaries[1] = numBoundary2.Value / 1000; // Scale unit from kW to MW;
                    solarReimbursementData.Boundaries[2] = numBoundary3.Value / 1000; // Scale unit from kW to MW;
					solarReimbursementData.Boundaries[3] = numBoundary4.Value / 1000; // Scale unit from kW to MW;
					result = UpdateDialogDataResult.GetDataSucceeded;
                }
                else
                {
                    numLevel1.Value = solarReimbursementData.Levels[0];
                    numLevel2.Value = solarReimbursementData.Levels[1];
                    numLevel3.Value = solarReimbursementData.Levels[2];
					numLevel4.Value = solarReimbursementData.Levels[3];

					numBoundary1.Value = solarReimbursementData.Boundaries[0] * 1000; //Scale unit from MW to kW;
					numBoundary2.Value = solarReimbursementData.Boundaries[1] * 1000; // Scale unit from MW to kW;
					numBoundary3.Value = solarReimbursementData.Boundaries[2] * 1000; // Scale unit from MW to kW;
					numBoundary4.Value = solarReimbursementData.Boundaries[3] * 1000; // Scale unit from MW to kW;
					result = UpdateDialogDataResult.SetDataSucceeded;
                }

                // Raised after either direction with null sender and null arguments, so handlers
                // can't rely on them.
                if (this.SolarReimbursementChanged != null)
                {
                    SolarReimbursementChanged(null, null);
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                // Reset in finally so a logged exception doesn't leave the control ignoring every
                // later edit.
                _updating = false;
            }
            return result;
        }

		private void valueChanged(object sender, EventArgs e)
		{
            // Before OnInitDialog this passes null and gets InvalidInput, so edits made then
            // change no data.
            UpdateDialogData(true, _reimbursementData);
		}


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		#region Vom Windows Form-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SolarParams));
			this.numBoundary2 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numBoundary1 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numBoundary3 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblLevel2 = new System.Windows.Forms.Label();
			this.lblLevel3 = new System.Windows.Forms.Label();
			this.lblLevel1 = new System.Windows.Forms.Label();
			this.numLevel1 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numLevel2 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numLevel3 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblLevel4 = new System.Windows.Forms.Label();
			this.numBoundary4 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.numLevel4 = new Torvolio.CyGUI.Controls.NumericEditor();
			this.lblBoundary1 = new System.Windows.Forms.Label();
			this.lblBoundary2 = new System.Windows.Forms.Label();
			this.lblBoundary3 = new System.Windows.Forms.Label();
			this.lblBoundary4 = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.numBoundary2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numBoundary1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numBoundary3)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numLevel1)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numLevel2)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numLevel3)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numBoundary4)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.numLevel4)).BeginInit();
			this.SuspendLayout();
			// 
			// numBoundary2
			// 
			this.numBoundary2.BackColor = System.Drawing.Color.Transparent;
			this.numBoundary2.DecimalPlaces = 1;
			resources.ApplyResources(this.numBoundary2, "numBoundary2");
			this.numBoundary2.MaxValue = 10000000D;
			this.numBoundary2.Name = "numBoundary2";
			this.numBoundary2.Value = ((double)(40000));
			this.numBoundary2.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Power;
			this.numBoundary2.ValueChanged += new System.EventHandler(this.valueChanged);
			// 
			// numBoundary1
			// 
			this.numBoundary1.BackColor = System.Drawing.Color.Transparent;
			this.numBoundary1.DecimalPlaces = 1;
			resources.ApplyResources(this.numBoundary1, "numBoundary1");
			this.numBoundary1.MaxValue = 10000000D;
			this.numBoundary1.Name = "numBoundary1";
			this.numBoundary1.Value = ((double)(10000));
			this.numBoundary1.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Power;
			this.numBoundary1.ValueChanged += new System.EventHandler(this.valueChanged);
			// 
			// numBoundary3
			// 
			this.numBoundary3.BackColor = System.Drawing.Color.Transparent;
			this.numBoundary3.DecimalPlaces = 1;
			resources.ApplyResources(this.numBoundary3, "numBoundary3");
			this.numBoundary3.MaxValue = 10000000D;
			this.numBoundary3.Name = "numBoundary3";
			this.numBoundary3.Value = ((double)(1000000));
			this.numBoundary3.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Power;
			this.numBoundary3.ValueChanged += new System.EventHandler(this.valueChanged);
			// 
			// lblLevel2
			// 
			resources.ApplyResources(this.lblLevel2, "lblLevel2");
			this.lblLevel2.Name = "lblLevel2";
			// 
			// lblLevel3
			// 
			resources.ApplyResources(this.lblLevel3, "lblLevel3");
			this.lblLevel3.Name = "lblLevel3";
			// 
			// lblLevel1
			// 
			resources.ApplyResources(this.lblLevel1, "lblLevel1");
			this.lblLevel1.Name = "lblLevel1";
			// 
			// numLevel1
			// 
			this.numLevel1.BackColor = System.Drawing.Color.Transparent;
			this.numLevel1.DecimalPlaces = 4;
			resources.ApplyResources(this.numLevel1, "numLevel1");
			this.numLevel1.Name = "numLevel1";
			this.numLevel1.Value = ((double)(0.127));
			this.numLevel1.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CurrencyValue;
			this.numLevel1.ValueChanged += new System.EventHandler(this.valueChanged);
			// 
			// numLevel2
			// 
			this.numLevel2.BackColor = System.Drawing.Color.Transparent;
			this.numLevel2.DecimalPlaces = 4;
			resources.ApplyResources(this.numLevel2, "numLevel2");
			this.numLevel2.Name = "numLevel2";
			this.numLevel2.Value = ((double)(0.1236));
			this.numLevel2.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CurrencyValue;
			this.numLevel2.ValueChanged += new System.EventHandler(this.valueChanged);
			// 
			// numLevel3
			// 
			this.numLevel3.BackColor = System.Drawing.Color.Transparent;
			this.numLevel3.DecimalPlaces = 4;
			resources.ApplyResources(this.numLevel3, "numLevel3");
			this.numLevel3.Name = "numLevel3";
			this.numLevel3.Value = ((double)(0.1109));
			this.numLevel3.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CurrencyValue;
			this.numLevel3.ValueChanged += new System.EventHandler(this.valueChanged);
			// 
			// lblLevel4
			// 
			resources.ApplyResources(this.lblLevel4, "lblLevel4");
			this.lblLevel4.Name = "lblLevel4";
			// 
			// numBoundary4
			// 
			this.numBoundary4.BackColor = System.Drawing.Color.Transparent;
			this.numBoundary4.DecimalPlaces = 1;
			resources.ApplyResources(this.numBoundary4, "numBoundary4");
			this.numBoundary4.MaxValue = 10000000D;
			this.numBoundary4.Name = "numBoundary4";
			this.numBoundary4.Value = ((double)(10000000));
			this.numBoundary4.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Power;
			this.numBoundary4.ValueChanged += new System.EventHandler(this.valueChanged);
			// 
			// numLevel4
			// 
			this.numLevel4.BackColor = System.Drawing.Color.Transparent;
			this.numLevel4.DecimalPlaces = 4;
			resources.ApplyResources(this.numLevel4, "numLevel4");
			this.numLevel4.Name = "numLevel4";
			this.numLevel4.Value = ((double)(0.0891));
			this.numLevel4.ValueType = Torvolio.CyGUI.Controls.NumericValueType.CurrencyValue;
			this.numLevel4.ValueChanged += new System.EventHandler(this.valueChanged);
			// 
			// lblBoundary1
			// 
			resources.ApplyResources(this.lblBoundary1, "lblBoundary1");
			this.lblBoundary1.Name = "lblBoundary1";
			// 
			// lblBoundary2
			// 
			resources.ApplyResources(this.lblBoundary2, "lblBoundary2");
			this.lblBoundary2.Name = "lblBoundary2";
			// 
			// lblBoundary3
			// 
			resources.ApplyResources(this.lblBoundary3, "lblBoundary3");
			this.lblBoundary3.Name = "lblBoundary3";
			// 
			// lblBoundary4
			// 
			resources.ApplyResources(this.lblBoundary4, "lblBoundary4");
			this.lblBoundary4.Name = "lblBoundary4";
			// 
			// SolarParams
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.lblLevel4);
			this.Controls.Add(this.numLevel1);
			this.Controls.Add(this.numBoundary1);
			this.Controls.Add(this.numLevel2);
			this.Controls.Add(this.numBoundary2);
			this.Controls.Add(this.numLevel3);
			this.Controls.Add(this.numBoundary3);
			this.Controls.Add(this.numLevel4);
			this.Controls.Add(this.numBoundary4);
			this.Controls.Add(this.lblLevel2);
			this.Controls.Add(this.lblLevel3);
			this.Controls.Add(this.lblLevel1);
			this.Controls.Add(this.lblBoundary1);
			this.Controls.Add(this.lblBoundary2);
			this.Controls.Add(this.lblBoundary3);
			this.Controls.Add(this.lblBoundary4);
			this.Name = "SolarParams";
			((System.ComponentModel.ISupportInitialize)(this.numBoundary2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numBoundary1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numBoundary3)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numLevel1)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numLevel2)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numLevel3)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numBoundary4)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.numLevel4)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
        }
        #endregion

    }
}
