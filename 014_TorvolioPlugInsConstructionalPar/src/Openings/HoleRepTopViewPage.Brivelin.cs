/*
 * Lays out the top-view representation page for holes: three line-property previews and one
 * fill-property preview, each with a label, placed and labelled from resources. Every preview's
 * PropertiesChanged event goes to OnSubPropertiesChanged, which reports a non-visual change.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
   partial class HoleRepTopViewPage
   {
      /// <summary> 
      /// Erforderliche Designervariable.
      /// </summary>
      private System.ComponentModel.IContainer components = null;

      #region Component Designer generated code

      /// <summary>
      /// Initialize the page content.
      /// </summary>
      private void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(HoleRepTopViewPage));
         this.prvOuterEdgeLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
         this.prvInnerEdgeLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
         this.lblInnerEdgeLineProps = new System.Windows.Forms.Label();
         this.lblOuterEdgeLineProps = new System.Windows.Forms.Label();
         this.prvTopViewFillProps = new Torvolio.CyCore.Graphics2D.FillPropertiesPreview();
         this.lblTopViewFillProps = new System.Windows.Forms.Label();
         this.prvTopViewLineProps = new Torvolio.CyGUI.Drawing.LinePropertiesPreview();
         this.lblTopViewLineProps = new System.Windows.Forms.Label();
         ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
         this.SuspendLayout();
         // 
         // prvOuterEdgeLineProps
         // 
         this.prvOuterEdgeLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
         resources.ApplyResources(this.prvOuterEdgeLineProps, "prvOuterEdgeLineProps");
         this.prvOuterEdgeLineProps.Name = "prvOuterEdgeLineProps";
         this.prvOuterEdgeLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.OnSubPropertiesChanged);
         // 
         // prvInnerEdgeLineProps
         // 
         this.prvInnerEdgeLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
         resources.ApplyResources(this.prvInnerEdgeLineProps, "prvInnerEdgeLineProps");
         this.prvInnerEdgeLineProps.Name = "prvInnerEdgeLineProps";
         this.prvInnerEdgeLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.OnSubPropertiesChanged);
         // 
         // lblInnerEdgeLineProps
         // 
         resources.ApplyResources(this.lblInnerEdgeLineProps, "lblInnerEdgeLineProps");
         this.lblInnerEdgeLineProps.Name = "lblInnerEdgeLineProps";
         // 
         // lblOuterEdgeLineProps
         // 
         resources.ApplyResources(this.lblOuterEdgeLineProps, "lblOuterEdgeLineProps");
         this.lblOuterEdgeLineProps.Name = "lblOuterEdgeLineProps";
         // 
         // prvTopViewFillProps
         // 
         this.prvTopViewFillProps.Cursor = System.Windows.Forms.Cursors.Hand;
         this.prvTopViewFillProps.FillProperties = null;
         resources.ApplyResources(this.prvTopViewFillProps, "prvTopViewFillProps");
         this.prvTopViewFillProps.Name = "prvTopViewFillProps";
         this.prvTopViewFillProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.OnSubPropertiesChanged);
         // 
         // lblTopViewFillProps
         // 
         resources.ApplyResources(this.lblTopViewFillProps, "lblTopViewFillProps");
         this.lblTopViewFillProps.Name = "lblTopViewFillProps";
         // 
         // prvTopViewLineProps
         // 
         this.prvTopViewLineProps.Cursor = System.Windows.Forms.Cursors.Hand;
         resources.ApplyResources(this.prvTopViewLineProps, "prvTopViewLineProps");
         this.prvTopViewLineProps.Name = "prvTopViewLineProps";
         this.prvTopViewLineProps.PropertiesChanged += new Torvolio.CyGUI.Drawing.PropertiesChangedEventHandler(this.OnSubPropertiesChanged);
         // 
         // lblTopViewLineProps
         // 
         resources.ApplyResources(this.lblTopViewLineProps, "lblTopViewLineProps");
         this.lblTopViewLineProps.Name = "lblTopViewLineProps";
         // 
         // HoleRepTopViewPage
         // 
         this.Controls.Add(this.lblTopViewLineProps);
         this.Controls.Add(this.prvTopViewLineProps);
         this.Controls.Add(this.lblTopViewFillProps);
         this.Controls.Add(this.prvTopViewFillProps);
         this.Controls.Add(this.prvOuterEdgeLineProps);
         this.Controls.Add(this.prvInnerEdgeLineProps);
         this.Controls.Add(this.lblInnerEdgeLineProps);
         this.Controls.Add(this.lblOuterEdgeLineProps);
         this.Name = "HoleRepTopViewPage";
         resources.ApplyResources(this, "$this");
         ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
         this.ResumeLayout(false);
         this.PerformLayout();

      }
      #endregion
      private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvOuterEdgeLineProps;
      private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvInnerEdgeLineProps;
      private System.Windows.Forms.Label lblInnerEdgeLineProps;
      private System.Windows.Forms.Label lblOuterEdgeLineProps;
      private Torvolio.CyGUI.Drawing.LinePropertiesPreview prvTopViewLineProps;
      private System.Windows.Forms.Label lblTopViewFillProps;
      /// <summary>
      /// Starts with no fill properties until OnInitDialogPage assigns the top-view fill from the
      /// page data.
      /// </summary>
      private Torvolio.CyCore.Graphics2D.FillPropertiesPreview prvTopViewFillProps;
      private System.Windows.Forms.Label lblTopViewLineProps;
   }
}
