using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Elements.Wall

{
    /// <summary>
    /// Tool options control
    /// </summary>
    public class ToolExtendWallControl : ToolOptionsControl
    {
        #region components

        private System.Windows.Forms.Label lblLength;
        private CyGUI.Controls.NumericEditor edtLength;
        private System.Windows.Forms.Button btnOk;

        #endregion

        #region construction

        /// <summary>
        /// Constructor for "dragging out a window"
        /// </summary>
        public ToolExtendWallControl()
            : this(null)
        {
        }
        
        /// <summary>
        /// Constructor with the parent extend wall tool
        /// </summary>
        public ToolExtendWallControl(ExtendWallTool parentTool)
            : base(parentTool)
        {
            this.InitializeComponent();
        }

        #endregion

        #region methods

        /// <summary>
        /// Performs an action if value changes (while editing in editor).
        /// </summary>
        /// <param name="sender">Reference to the origin of the event</param>
        /// <param name="e">Event arguments</param>
        private void edtLength_ValueChanging(object sender, EventArgs e)
        {
            // write current length into tool
            if (this.ExtendWallTool != null)
            {
                // While the start point is null, as after a reshape, this throws.
                this.ExtendWallTool.WallPoint2 = this.ExtendWallTool.WallStartPoint + 
                                                    this.edtLength.Value * this.ExtendWallTool.ExtendDirection;
            }
        }

        /// <summary>
        /// Performs an action if the value has changed.
        /// </summary>
        /// <param name="sender">Reference to the origin of the event</param>
        /// <param name="e">Event arguments</param>
        private void edtLength_ValueChanged(object sender, EventArgs e)
        {
            // write current length into tool
            if (this.ExtendWallTool != null)
            {
                this.ExtendWallTool.WallPoint2 = this.ExtendWallTool.WallStartPoint +
                                                    this.edtLength.Value * this.ExtendWallTool.ExtendDirection;
            }
        }     
        
        private void btnOk_Click(object sender, EventArgs e)
        {
            if (this.ExtendWallTool == null)
            {
                return;
            }

            // cmd will finish tool with drawing end at current mouse position
            Tool.Result result = this.ExtendWallTool.Finish(false);

            ToolStack toolStack = this.ParentTool.Document.ToolStack;
            // A Standard result means the tool keeps running, so it stays on the stack.
            if (toolStack != null && ToolStack.Kind(result) != ToolStack.Kind(Tool.Result.Standard))
            {
                toolStack.Pop(result);
            }
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolExtendWallControl));
            this.lblLength = new System.Windows.Forms.Label();
            this.edtLength = new Torvolio.CyGUI.Controls.NumericEditor();
            this.btnOk = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.edtLength)).BeginInit();
            this.SuspendLayout();
            // 
            // lblLength
            // 
            resources.ApplyResources(this.lblLength, "lblLength");
            this.lblLength.Name = "lblLength";
            // 
            // edtLength
            // 
            this.edtLength.BackColor = System.Drawing.Color.Transparent;
            this.edtLength.LabelVisibility = Torvolio.CyGUI.Controls.LabelVisibility.Label;
            resources.ApplyResources(this.edtLength, "edtLength");
            this.edtLength.Name = "edtLength";
            this.edtLength.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            this.edtLength.ValueChanging += new System.EventHandler(this.edtLength_ValueChanging);
            this.edtLength.ValueChanged += new System.EventHandler(this.edtLength_ValueChanged);
            // 
            // btnOk
            // 
            resources.ApplyResources(this.btnOk, "btnOk");
            this.btnOk.Name = "btnOk";
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // ToolExtendWallControl
            // 
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.edtLength);
            this.Controls.Add(this.lblLength);
            this.Name = "ToolExtendWallControl";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.edtLength)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        #region properties

        /// <summary>
        /// Sets the length value
        /// </summary>
        public double CurrentLength
        {
            // There is no getter. The edited value reaches the tool only through the change
            // events.
            set { this.edtLength.Value = value; }
        }

        /// <summary>
        /// Gets the ExtendWallTool.
        /// </summary>
        private ExtendWallTool ExtendWallTool
        {
            get { return this.ParentTool as ExtendWallTool; }
        }

        #endregion
    }
}
