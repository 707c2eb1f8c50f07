/*
 * Page form of the fill-properties editor: a CyUserDialogPage that hosts one FillPropertiesCtrl
 * and is fed from the page's Data. The OnlyColor switch must be set before the page loads its
 * data. It limits the editor to a solid colour by rewriting the data's fill style and locking the
 * style choice.
 */
using System.Resources;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;


namespace Brivelin.CyGUI.Drawing
{
	public class FillPropertiesPage : CyUserDialogPage
	{
		FillPropertiesCtrl fillPropertiesCtrl;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Backs OnlyColor and is read only when data is loaded into the control.
		/// </summary>
		private bool onlyColor;
		
		public FillPropertiesPage() 
		{
			InitializeComponent();
		}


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

        #region Windows Form Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FillPropertiesPage));
            this.fillPropertiesCtrl = new Brivelin.CyGUI.Base.FillPropertiesCtrl();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
			// 
			// fillPropertiesCtrl
			// 
			resources.ApplyResources(this.fillPropertiesCtrl, "fillPropertiesCtrl");
			this.fillPropertiesCtrl.Name = "fillPropertiesCtrl";
            
            // 
			// FillPropertiesPage
			// 
			this.Controls.Add(this.fillPropertiesCtrl);
			this.Name = "CyFillPropertiesPage";
			resources.ApplyResources(this, "$this");
			
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
		}
		#endregion

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if(updatingDialogData) return UpdateDialogDataResult.NoOperation;

			FillProperties fillProps = Data as FillProperties;
			if(fillProps == null) return UpdateDialogDataResult.DataTypeInvalid;
			
			updatingDialogData = true;
			UpdateDialogDataResult retResult;
			if(updateDialogData)
			{
			    retResult = UpdateDialogDataResult.DataValidated;
			}
			else
			{
				// With OnlyColor set, the FillProperties object held in Data is changed to Solid
				// itself, and the style combo is disabled. Both happen before the control reads
				// the values, so the control shows Solid.
				if(onlyColor)
                {
                  fillProps.FillStyle = FillStyle.Solid;
				  fillPropertiesCtrl.enableFillStyleCB = false;
                }
				fillPropertiesCtrl.SetFillProperties(fillProps);
			    retResult = UpdateDialogDataResult.DialogUpdated;
			}
			updatingDialogData = false;
			return retResult;
		}

		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout(e);
		}
		
		public bool OnlyColor
		{
			set {onlyColor = value;}
			get {return onlyColor;}
		}
    }
}
