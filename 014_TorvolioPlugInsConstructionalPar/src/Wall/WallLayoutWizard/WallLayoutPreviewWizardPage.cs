using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyVisu;

using Infragistics.Win.UltraWinDataSource;
using Infragistics.Win.UltraWinGrid;

using View2DControl = Torvolio.CyCore.V2D.View2DControl;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
    /// <summary>
    /// Represents a wizard dialog to view the new wooden wall layout
    /// </summary>
    /// <seealso cref="Torvolio.CyGUI.Base.CyWizardPage" />
    public partial class WallLayoutPreviewWizardPage : CyWizardPage
    {
        private readonly V2DObjectList _subComponentHighlight = new V2DObjectList();
        private ViewMap2D _sourceViewMap;

        #region -  Methods  -

        /// <summary>
        /// Initializes a new instance of the <see cref="WallLayoutPreviewWizardPage"/> class.
        /// </summary>
        public WallLayoutPreviewWizardPage()
        {
            InitializeComponent();

            view2DControl.UserInteraction = true;
            view2DControl.MouseWheel += EventMouseWheel;
            view2DControl.MouseMove += EventMouseMove;
            view2DControl.KeyDown += EventKeyDown;
            view2DControl.KeyUp += EventKeyUp;
        }

        public override void OnPageActivated(CyWizard sender, CyWizardPageSelectionCancelEventArgs cea)
        {
            base.OnPageActivated(sender, cea);
            UpdatePreview();
        }

        /// <summary>
        /// Shows the section of the layout of the wall type being edited: its layers as stacked
        /// rectangles, stretched to the view's width-to-height ratio so the section fills it.
        /// </summary>
        private void UpdatePreview()
        {
            view2DControl.ClearView();
            WallLayoutData data = Data as WallLayoutData;
            if (data == null || data.CurrentIndex < 0 || data.CurrentIndex >= data.WallLayoutTypes.Count)
                return;
            var layoutProps = data.WallLayoutTypes[data.CurrentIndex].LayoutProps;
            if (layoutProps == null)
                return;
            double ratio = (double)view2DControl.Width / Math.Max(1, view2DControl.Height);
            view2DControl.Add(layoutProps.GetPreviewV2DObjects(ratio, false), true, false);
        }

        private void EventKeyDown(object sender, KeyEventArgs e)
        {
            _sourceViewMap?.OnKeyDown(sender, e);
        }

        private void EventKeyUp(object sender, KeyEventArgs e)
        {
            if (_sourceViewMap == null)
            {
                return;
            }

            _sourceViewMap.ProcessDialogKey(e.KeyData);
            _sourceViewMap.UpdateView(ViewUpdateReason.Resize, _sourceViewMap);
        }

        private void EventMouseWheel(object sender, MouseEventArgs e)
        {
            _sourceViewMap?.OnMouseWheel(sender, e);
            _sourceViewMap?.UpdateView(ViewUpdateReason.Zoom, _sourceViewMap);
        }

        private void EventMouseMove(object sender, MouseEventArgs e)
        {
            _sourceViewMap?.OnMouseMove(sender, e);
        }

        private void OnControlDocumentLoaded(object sender, EventArgs e)
        {
            if (view2DControl.Document.ViewManContainer[0].ViewMap is ViewMap2D viewMap2D)
            {
                _sourceViewMap = viewMap2D;
                _sourceViewMap.ViewForm.BackColor = Color.White;

                view2DControl.MouseWheel -= EventMouseWheel;
                view2DControl.MouseMove -= EventMouseMove;
                view2DControl.KeyDown -= EventKeyDown;
                view2DControl.KeyUp -= EventKeyUp;
                view2DControl.MouseWheel += EventMouseWheel;
                view2DControl.MouseMove += EventMouseMove;
                view2DControl.KeyDown += EventKeyDown;
                view2DControl.KeyUp += EventKeyUp;
            }
        }

        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor verändert werden.
        /// </summary>
        [GeneratedCode("System.Windows.Forms.Design", "16.0.0.0")]
        private void InitializeComponent()
        {
            var resources = new ComponentResourceManager(typeof(WallLayoutPreviewWizardPage));
            this.grpPreview2D = new System.Windows.Forms.GroupBox();
            this.view2DControl = new View2DControl();
            this.grpPreview2D.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.view2DControl)).BeginInit();
            this.SuspendLayout();
            // 
            // grpPreview2D
            // 
            this.grpPreview2D.Controls.Add(this.view2DControl);
            resources.ApplyResources(this.grpPreview2D, "grpPreview2D");
            this.grpPreview2D.Name = "grpPreview2D";
            this.grpPreview2D.TabStop = false;
            // 
            // view2DControl
            // 
            this.view2DControl.AllowZoom = false;
            resources.ApplyResources(this.view2DControl, "view2DControl");
            this.view2DControl.BackColor = System.Drawing.Color.White;
            this.view2DControl.DisablePainting = false;
            this.view2DControl.HideLineWidth = false;
            this.view2DControl.Name = "view2DControl";
            this.view2DControl.Loaded += new System.EventHandler(this.OnControlDocumentLoaded);
            // 
            // WallLayoutPreviewWizardPage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpPreview2D);
            this.Name = "WallLayoutPreviewWizardPage";
            this.grpPreview2D.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.view2DControl)).EndInit();
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;
        private System.Windows.Forms.GroupBox grpPreview2D;
        private View2DControl view2DControl;
        #endregion
    }
}
