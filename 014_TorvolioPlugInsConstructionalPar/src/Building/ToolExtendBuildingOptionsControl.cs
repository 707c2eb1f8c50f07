/*
 * Options panel for the building extend tool, with one numeric editor and one check box per axis
 * and an OK button. Each editor change is written straight into the matching component of the
 * tool's Translation through NumDeltaChanged, using index 0, 1 or 2 for x, y and z. Unchecking an
 * axis disables its editor and forces that component to 0. The OK button finishes the tool and
 * pops it from the document's tool stack unless the result is a cancel or an error.
 */
using System;
using System.Windows.Forms;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;
using System.Drawing;

namespace Torvolio.PlugIns.ConstructionalParts.Building
{
    /// <summary>
    /// Options Panel für das <see cref="ExtendBuildingTool"/>, mit dem das referenzierte
    /// Gebäude verschoben werden kann.
    /// </summary>
    public class ToolExtendBuildingOptionsControl : ToolOptionsControl
    {
        #region Felder

        private Torvolio.CyGUI.Controls.NumericEditor numDX;
        private Torvolio.CyGUI.Controls.NumericEditor numDY;
        private Torvolio.CyGUI.Controls.NumericEditor numDZ;
        private System.Windows.Forms.CheckBox chkDX;
        private System.Windows.Forms.CheckBox chkDY;
        private System.Windows.Forms.CheckBox chkDZ;
        private System.Windows.Forms.Button btnOk;

        #endregion

        #region Konstruktoren

        /// <summary>
        /// Erzeugt eine Instanz der Klasse <see cref="ToolExtendBuildingOptionsControl"/>.
        /// </summary>
        public ToolExtendBuildingOptionsControl() : this(null, false, false, false)
        {
        }

        /// <summary>
        /// Fills the editors from the tool's current Translation, then applies the disable flags to
        /// both the editors and the check boxes. With the parameterless constructor there is no
        /// tool, so the editors keep their designer value and no translation is written.
        /// </summary>
        public ToolExtendBuildingOptionsControl(ExtendBuildingTool parentTool, bool disableX, bool disableY, bool disableZ)
            : base(parentTool)
        {
            InitializeComponent();

            if (ParentToolAsTool != null)
            {
                numDX.Value = ParentToolAsTool.Translation.x;
                numDY.Value = ParentToolAsTool.Translation.y;
                numDZ.Value = ParentToolAsTool.Translation.z;
            }
            numDX.Enabled = !disableX;
            numDY.Enabled = !disableY;
            numDZ.Enabled = !disableZ;
            // The boxes start unchecked, so setting Checked to false raises no CheckedChanged;
            // the handlers are therefore also run directly. For a disabled axis the box ends
            // unchecked, which sets that editor and the matching Translation component to 0.
            chkDX.Checked = !disableX;
            chkDY.Checked = !disableY;
            chkDZ.Checked = !disableZ;
            chkDX_CheckedChanged(chkDX, EventArgs.Empty);
            chkDY_CheckedChanged(chkDY, EventArgs.Empty);
            chkDZ_CheckedChanged(chkDZ, EventArgs.Empty);
            chkDX.Enabled = !disableX;
            chkDY.Enabled = !disableY;
            chkDZ.Enabled = !disableZ;


            // In a top view the Z box is unchecked even when Z is allowed. Because it was checked
            // just before, this raises CheckedChanged, which disables the Z editor and sets
            // Translation.z to 0.
            if (parentTool != null && parentTool.StartViewMap != null &&
                parentTool.StartViewMap.ViewMan != null &&
                !disableZ &&
                parentTool.StartViewMap.ViewMan is ViewManTopView )
            {
                chkDZ.Checked = false;
            }
        }
        #endregion

        #region Eigenschaften

        /// <summary>
        /// Write-only: this sets only the editor value; Translation follows only if the editor
        /// raises its change events for the assignment.
        /// </summary>
        public double CurrentDX
        {
            set
            {
                numDX.Value = value;
            }
        }

        public double CurrentDY
        {
            set
            {
                numDY.Value = value;
            }
        }

        public double CurrentDZ
        {
            set
            {
                numDZ.Value = value;
            }
        }

        #region Private

        #region Von Objekt-Eigenschaften

        /// <summary>
        /// Null when no parent tool is set or when it is another tool type; NumDeltaChanged then
        /// writes nothing.
        /// </summary>
        private ExtendBuildingTool ParentToolAsTool
        {
            get
            {
                return ParentTool as ExtendBuildingTool;
            }
        }

        #endregion

        #endregion

        #endregion

        #region Methoden

        /// <summary>
        /// Check-Box X-value überpruft
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void chkDX_CheckedChanged(object sender, EventArgs e)
        {
            // Enabled follows the box. Only the unchecked case writes, setting the editor and
            // Translation.x to 0; re-checking keeps the editor at 0 until the user enters a value.
            numDX.Enabled = chkDX.Checked;
            if (!numDX.Enabled)
            {
                numDX.Value = 0;
                NumDeltaChanged(0, numDX.Value);
            }
        }

        /// <summary>
        /// Numeric X-value verschoben
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void numDX_ValueChanging(object sender, EventArgs e)
        {
            // Both ValueChanging and ValueChanged write the editor value, so Translation.x matches
            // it under either event.
            NumDeltaChanged(0, numDX.Value);
        }

        /// <summary>
        /// Numeric X-value geändert
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void numDX_ValueChanged(object sender, EventArgs e) 
        {
            NumDeltaChanged(0, numDX.Value);
        }

        /// <summary>
        /// Check-Box Y-value überpruft
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void chkDY_CheckedChanged(object sender, EventArgs e)
        {
            // Same as the X box, for the editor and Translation.y.
            numDY.Enabled = chkDY.Checked;
            if (!numDY.Enabled)
            {
                numDY.Value = 0;
                NumDeltaChanged(1, numDY.Value);
            }
        }

        /// <summary>
        /// Numeric Y-value verschoben
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void numDY_ValueChanging(object sender, EventArgs e)
        {
            NumDeltaChanged(1, numDY.Value);
        }

         /// <summary>
        /// Numeric Y-value geändert
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void numDY_ValueChanged(object sender, EventArgs e) //geändert
        {
            NumDeltaChanged(1, numDY.Value);
        }

        /// <summary>
        /// Check-Box Z-value überpruft
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void chkDZ_CheckedChanged(object sender, EventArgs e)
        {
            // Same as the X box, for Z; this is also reached through the constructor's top-view
            // rule.
            numDZ.Enabled = chkDZ.Checked;
            if (!numDZ.Enabled)
            {
                numDZ.Value = 0;
                NumDeltaChanged(2, numDZ.Value);
            }
        }

        /// <summary>
        /// Numeric Z-value verschoben
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void numDZ_ValueChanging(object sender, EventArgs e)
        {
            NumDeltaChanged(2, numDZ.Value);
        }

         /// <summary>
        /// Numeric Z-value geändert
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void numDZ_ValueChanged(object sender, EventArgs e) //geändert
        {
            NumDeltaChanged(2, numDZ.Value);
        }

        /// <summary>
        /// Checkbutton wurde gedrückt, mit Finalize wir das Tool beendet
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnOk_Click(object sender, EventArgs e)
        {
            // Finish(false) ends the tool. The tool stack is popped with its result only when the
            // result kind is neither that of CANCEL nor that of ERROR, so a cancelled or failed
            // finish leaves the tool on the stack.
            if (ParentTool != null)
            {
                Tool.Result result = ParentTool.Finish(false);
                ToolStack toolStack = ParentTool.Document.ToolStack;
                if ((toolStack != null) && (ToolStack.Kind(result) != ToolStack.Kind(Tool.Result.CANCEL)) && (ToolStack.Kind(result) != ToolStack.Kind(Tool.Result.ERROR)))
                {
                    toolStack.Pop(result);
                }
            }
        }
        #endregion

        #region SonstigeMetoden

        /// <summary>
        /// sorgt fuer Verschebung von X, Y, Z
        /// </summary>
        /// <param name="e"></param>
        /// <param name="f"></param>
        private void NumDeltaChanged(int e, double f)
        {
            // Index 0, 1 and 2 select x, y and z; any other index, or a missing tool, leaves
            // Translation unchanged.
            if (ParentToolAsTool == null) return;
            switch (e)
            { 
                case 0:
                    ParentToolAsTool.Translation.x = f;
                    break;
                case 1:
                    ParentToolAsTool.Translation.y = f;
                    break; 
                case 2:
                    ParentToolAsTool.Translation.z = f;
                    break;
            }
        }

        #endregion

        #region Windows Form-Designer generierter Code     

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolExtendBuildingOptionsControl));
            this.numDX = new Torvolio.CyGUI.Controls.NumericEditor();
            this.btnOk = new System.Windows.Forms.Button();
            this.numDY = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numDZ = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkDX = new System.Windows.Forms.CheckBox();
            this.chkDY = new System.Windows.Forms.CheckBox();
            this.chkDZ = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.numDX)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDY)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDZ)).BeginInit();
            this.SuspendLayout();
            // 
            // numDX
            // 
            this.numDX.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numDX, "numDX");
            this.numDX.MinValue = -100D;
            this.numDX.Name = "numDX";
            this.numDX.Value = 1;
            this.numDX.ValueType = Torvolio.CyGUI.Controls.NumericValueType.LengthValue;
            this.numDX.ValueChanging += new System.EventHandler(this.numDX_ValueChanging);
            this.numDX.ValueChanged += new System.EventHandler(this.numDX_ValueChanged);
            // 
            // btnOk
            // 
            resources.ApplyResources(this.btnOk, "btnOk");
            this.btnOk.Name = "btnOk";
            this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
            // 
            // numDY
            // 
            this.numDY.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numDY, "numDY");
            this.numDY.MinValue = -100D;
            this.numDY.Name = "numDY";
            this.numDY.Value = 1;
            this.numDY.ValueType = Torvolio.CyGUI.Controls.NumericValueType.LengthValue;
            this.numDY.ValueChanging += new System.EventHandler(this.numDY_ValueChanging);
            this.numDY.ValueChanged += new System.EventHandler(this.numDY_ValueChanged);
            // 
            // numDZ
            // 
            this.numDZ.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(this.numDZ, "numDZ");
            this.numDZ.MinValue = -100D;
            this.numDZ.Name = "numDZ";
            this.numDZ.Value = 1;
            this.numDZ.ValueType = Torvolio.CyGUI.Controls.NumericValueType.LengthValue;
            this.numDZ.ValueChanging += new System.EventHandler(this.numDZ_ValueChanging);
            this.numDZ.ValueChanged += new System.EventHandler(this.numDZ_ValueChanged);
            // 
            // chkDX
            // 
            resources.ApplyResources(this.chkDX, "chkDX");
            this.chkDX.Name = "chkDX";
            this.chkDX.CheckedChanged += new System.EventHandler(this.chkDX_CheckedChanged);
            // 
            // chkDY
            // 
            resources.ApplyResources(this.chkDY, "chkDY");
            this.chkDY.Name = "chkDY";
            this.chkDY.CheckedChanged += new System.EventHandler(this.chkDY_CheckedChanged);
            // 
            // chkDZ
            // 
            resources.ApplyResources(this.chkDZ, "chkDZ");
            this.chkDZ.Name = "chkDZ";
            this.chkDZ.CheckedChanged += new System.EventHandler(this.chkDZ_CheckedChanged);
            // 
            // ToolExtendBuildingOptionsControl
            // 
            this.Controls.Add(this.chkDZ);
            this.Controls.Add(this.chkDY);
            this.Controls.Add(this.chkDX);
            this.Controls.Add(this.numDZ);
            this.Controls.Add(this.numDY);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.numDX);
            this.Name = "ToolExtendBuildingOptionsControl";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.numDX)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDY)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDZ)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
