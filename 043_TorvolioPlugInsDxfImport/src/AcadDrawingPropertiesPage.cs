using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyCore.Graphics2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;


namespace Torvolio.PlugIns.DxfImport
{
	/// <summary>
	/// User dialog page to configure scaling for a <see cref="AcadDrawingProperties"/> PropertyEntity.
	/// </summary>
	public class AcadDrawingPropertiesPage : CyUserDialogPage
	{
		#region overrides of CyUserDialogPage
		/// <summary>
		///  Releases the resources used by the component / dialog page.
		/// </summary>
		/// <param name="disposing"> True to release both managed and unmanaged resources; false to release only unmanaged resources. </param>
		protected override void Dispose(bool disposing)
		{
			// Releases the designer component container together with the page.
			if (disposing && m_Components != null)
			{
                m_Components.Dispose();
            }
                        
			base.Dispose(disposing);
		}
		
		/// <summary>
		/// Called when this dialog page has been initialized and is ready to work.
		/// </summary>
		/// <param name="sender"> The sender object. </param>
		/// <param name="e">The dialogs <see cref="CyInitDialogEventArgs"/> object.</param>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// The symbol properties come from the same dialog data; listening to DimensionsChanged
			// lets a resize of the symbol recompute the scale factors.
			m_SymbolProps = Data.GetDialogDataByType(typeof(SymbolProperties)) as SymbolProperties;
			if (m_SymbolProps != null)
			{
				m_SymbolProps.DimensionsChanged += OnSymbolPropertiesChanged;
			}
			base.OnInitDialogPage(sender, e);
		}

		/// <summary>
		/// Updates the data assigned to this dialog page, or the dialog controls
		/// with the "-valueProvider" extension.
		/// 
		/// <para>
		/// When the <paramref name="updateDialogData"/> parameter is <c>true</c>,
		/// the values from the dialog controls will be read and this dialog page's
		/// data will be updated with these values.
		/// </para>
		/// 
		/// <para>
		/// When the <paramref name="updateDialogData"/> parameter is <c>false</c>,
		/// the dialog controls will be updated with the data stored in this dialog page.
		/// </para>
		/// </summary>
		/// <param name="updateDialogData">
		/// Determines whether the this dialog page's data should be updated from the dialogs,
		/// or whether the dialogs should be updated from this dialog's data.
		/// </param>
		/// <returns>
		/// An <see cref="UpdateDialogDataResult"/> enumeration member value that
		/// determines the result of the operation.
		/// </returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Nested calls are refused while an update is in progress, so an update triggered by
			// ApplyScaling or FireUpdateDialog cannot start another one.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.Cancelled;
			}
			
			AcadDrawingProperties props = Data as AcadDrawingProperties;
			if (props == null)
			{
				return UpdateDialogDataResult.Invalid;
			}

			// Set only after Data was validated, so an Invalid return never leaves the flag set.
			updatingDialogData = true;
			
            UpdateDialogDataResult result;
            if (updateDialogData)
			{
				// Control values go into the properties first, then the symbol is scaled with
				// those same values.
				props.ScaleX = m_NumScalingX.Value;
				props.ScaleY = m_NumScalingY.Value;
				if (m_SymbolProps != null)
				{
					m_SymbolProps.ApplyScaling(props.ScaleX, props.ScaleY);
				}
				result = UpdateDialogDataResult.ValueChanged;
			}
			else
			{
				// Reverse direction: the controls show the stored factors.
				m_NumScalingX.Value = props.ScaleX;
				m_NumScalingY.Value = props.ScaleY;
				result = UpdateDialogDataResult.Success;
			}
					
			updatingDialogData = false;
			return result;
		}

		/// <summary>
		/// Called when this dialog page is going to be destroyed after a
		/// call to the <see cref="OnApplyDialogPage"/> method.
		/// </summary>
		/// <param name="sender"> The sender object. </param>
		/// <param name="e">The <see cref="CyFinishDialogEventArgs"/> object.</param>
		protected override void OnFinishedDialogPage(object sender, CyFinishDialogEventArgs e)
		{
			base.OnFinishedDialogPage(sender, e);
			if (m_SymbolProps != null)
			{
				// Detaching stops SymbolProperties from keeping the closed page alive and from
				// calling it after the dialog is gone.
				m_SymbolProps.DimensionsChanged -= OnSymbolPropertiesChanged;
			}
		}
		#endregion		
		
		#region private event handlers
		/// <summary>
		///  Occurs when the background dimensions changed.
		/// </summary>
		/// <param name="sender"> The event sender. </param>
		/// <param name="e"> The event parameters. </param>
		private void OnSymbolPropertiesChanged(object sender, EventArgs e)
		{
			// Dimension changes caused by this page's own ApplyScaling must not feed back into the
			// factors just entered.
			if (updatingDialogData)
			{
				return;
			}

			AcadDrawingProperties props = Data as AcadDrawingProperties;
			if ((props != null) && (m_SymbolProps != null))
			{
				// Recomputes the factors from the symbol's new width and height.
				props.UpdateScaling(m_SymbolProps.Width, m_SymbolProps.Height);
			}
		}
		#endregion

		
		#region windows designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
		private void InitializeComponent() 
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AcadDrawingPropertiesPage));
			this.m_GrpScaling = new System.Windows.Forms.GroupBox();
			this.m_LblHint = new System.Windows.Forms.Label();
			this.m_LblScalingY = new System.Windows.Forms.Label();
			this.m_NumScalingY = new Torvolio.CyGUI.Controls.NumericEditor();
			this.m_LblScalingX = new System.Windows.Forms.Label();
			this.m_NumScalingX = new Torvolio.CyGUI.Controls.NumericEditor();
			this.m_GrpScaling.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_NumScalingY)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.m_NumScalingX)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// m_GrpScaling
			// 
			this.m_GrpScaling.Controls.Add(this.m_LblHint);
			this.m_GrpScaling.Controls.Add(this.m_LblScalingY);
			this.m_GrpScaling.Controls.Add(this.m_NumScalingY);
			this.m_GrpScaling.Controls.Add(this.m_LblScalingX);
			this.m_GrpScaling.Controls.Add(this.m_NumScalingX);
			resources.ApplyResources(this.m_GrpScaling, "grpScaling");
			this.m_GrpScaling.Name = "grpScaling";
			this.m_GrpScaling.TabStop = false;
			// 
			// m_LblHint
			// 
			this.m_LblHint.AutoEllipsis = true;
			resources.ApplyResources(this.m_LblHint, "lblHint");
			this.m_LblHint.Name = "lblHint";
			// 
			// m_LblScalingY
			// 
			resources.ApplyResources(this.m_LblScalingY, "lblScaleY");
			this.m_LblScalingY.Name = "lblScaleY";
			// 
			// m_NumScalingY
			// 
			this.m_NumScalingY.BackColor = System.Drawing.Color.Transparent;
			this.m_NumScalingY.DecimalPlaces = 6;
			this.m_NumScalingY.LabelWidth = 24;
			resources.ApplyResources(this.m_NumScalingY, "numScaleY");
			this.m_NumScalingY.Name = "numScaleY";
			this.m_NumScalingY.Value = 1;
			// 
			// m_LblScalingX
			// 
			resources.ApplyResources(this.m_LblScalingX, "lblScaleX");
			this.m_LblScalingX.Name = "lblScaleX";
			// 
			// m_NumScalingX
			// 
			this.m_NumScalingX.BackColor = System.Drawing.Color.Transparent;
			this.m_NumScalingX.DecimalPlaces = 6;
			this.m_NumScalingX.LabelWidth = 24;
			resources.ApplyResources(this.m_NumScalingX, "numScaleX");
			this.m_NumScalingX.Name = "numScaleX";
			this.m_NumScalingX.Value = 1;
			// 
			// AcadDrawingPropertiesPage
			// 
			this.Controls.Add(this.m_GrpScaling);
			this.Name = "AcadDrawingPropertiesPage";
			resources.ApplyResources(this, "$this");
			this.m_GrpScaling.ResumeLayout(false);
			this.m_GrpScaling.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_NumScalingY)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.m_NumScalingX)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);

		}
        #endregion
		
		#region Private Members

        private System.Windows.Forms.GroupBox m_GrpScaling;
        private System.ComponentModel.Container m_Components;
        private NumericEditor m_NumScalingX;
        private System.Windows.Forms.Label m_LblScalingX;
        private NumericEditor m_NumScalingY;
        private System.Windows.Forms.Label m_LblScalingY;
        private System.Windows.Forms.Label m_LblHint;

		private SymbolProperties m_SymbolProps;
		#endregion
	}
}
