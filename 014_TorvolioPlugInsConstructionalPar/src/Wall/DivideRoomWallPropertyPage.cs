/*
 * Dialog page for editing the first wall-face line style of a BaseWallProperties object through a
 * line-properties preview control. OnInitDialogPage loads the style into the preview, and
 * UpdateDialogData copies it in either direction.
 */
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;


namespace Torvolio.PlugIns.ConstructionalParts.Wall
{
    public class DivideRoomWallPropertyPage : CyUserDialogPage
    {
        private Label lblColor;
        private LinePropertiesPreview prvLineProps;
        private Container components;

        public DivideRoomWallPropertyPage()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The designer container is disposed only on explicit disposal.
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // With any other data, the page returns before the base initialization runs.
            if (!(Data is BaseWallProperties Props))
            {
                return;
            }

            // Only the first entry of WallFaceLineProps is shown and edited.
            prvLineProps.LineProperties = Props.WallFaceLineProps[0];
            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // The flag blocks re-entry while a copy is in progress, reporting Ok without touching
            // the data.
            if (updatingDialogData)
            {
                return UpdateDialogDataResult.Ok;
            }

            if (!(Data is BaseWallProperties Props))
            {
                return UpdateDialogDataResult.Error;
            }

            updatingDialogData = true;

            UpdateDialogDataResult okresult;
            // true copies the preview's values into the properties and reports Update. false
            // copies the properties into the preview and reports Refresh. Values are copied into
            // existing objects, so neither side's reference changes.
            if (updateDialogData)
            {
                Props.WallFaceLineProps[0].CopyValuesFrom(prvLineProps.LineProperties);
                okresult = UpdateDialogDataResult.Update;
            }
            else
            {
                prvLineProps.LineProperties.CopyValuesFrom(Props.WallFaceLineProps[0]);
                okresult = UpdateDialogDataResult.Refresh;
            }

            updatingDialogData = false;

            return okresult;
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DivideRoomWallPropertyPage));
            this.lblColor = new System.Windows.Forms.Label();
            this.prvLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // lblColor
            // 
            resources.ApplyResources(this.lblColor, "lblColor");
            this.lblColor.Name = "lblColor";
            // 
            // prvLineProps
            // 
            this.prvLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
            resources.ApplyResources(this.prvLineProps, "prvLineProps");
            this.prvLineProps.Name = "prvLineProps";
            this.prvLineProps.TabStop = false;
            // 
            // DivideRoomWallPropertyPage
            // 
            this.Controls.Add(this.prvLineProps);
            this.Controls.Add(this.lblColor);
            this.Name = "DivideRoomWallPropertyPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
