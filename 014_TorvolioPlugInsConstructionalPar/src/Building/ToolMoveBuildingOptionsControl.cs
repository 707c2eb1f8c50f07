/*
 * Options panel shared by the building move and copy tools, with X and Y editors, their check
 * boxes and an OK button. Editor changes go through NumDeltaChanged into the Translation of
 * whichever of the two tool types is the parent, using 0 for x and 1 for y. Unchecking an axis
 * disables its editor and sets that component to 0. The OK button finishes the tool and pops it
 * from the document's tool stack unless the result is a cancel or an error.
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
    /// Options Panel für das <see cref="MoveBuildingTool"/>, mit dem das referenzierte
    /// Gebäude verschoben werden kann.
    /// </summary>
    public class ToolMoveBuildingOptionsControl : ToolOptionsControl
    {
        #region Felder

        /// <summary>
        /// Only X and Y editors exist here, so the constructor's disableZ argument has no effect.
        /// </summary>
        private Torvolio.CyGUI.Controls.NumericEditor numDX;
        private Torvolio.CyGUI.Controls.NumericEditor numDY;
        private System.Windows.Forms.CheckBox chkDX;
        private System.Windows.Forms.CheckBox chkDY;
        private System.Windows.Forms.Button btnOk;

        #endregion

        #region Konstruktoren

        /// <summary>
        /// Erzeugt eine Instanz der Klasse <see cref="ToolMoveBuildingOptionsControl"/>.
        /// </summary>
        public ToolMoveBuildingOptionsControl() : this(null, false, false, false)
        {
        }

        /// <summary>
        /// Erzeugt eine Instanz der Klasse <see cref="ToolMoveBuildingOptionsControl"/>.
        /// </summary>
        public ToolMoveBuildingOptionsControl(Tool parentTool, bool disableX, bool disableY, bool disableZ) : base(parentTool)
        {
            InitializeComponent();

            focusMe = false;

            // The move tool is tested before the copy tool. For any other tool type, and with the
            // parameterless constructor, the editors keep their designer value.
            if (parentTool is MoveBuildingTool)
            {
                numDX.Value = (parentTool as MoveBuildingTool).Translation.x;
                numDY.Value = (parentTool as MoveBuildingTool).Translation.y; 
            }
            else if (parentTool is CopyBuildingTool)
            {
                numDX.Value = (parentTool as CopyBuildingTool).Translation.x;
                numDY.Value = (parentTool as CopyBuildingTool).Translation.y; 
            }
            numDX.Enabled = !disableX;
            numDY.Enabled = !disableY;
            // The check handlers are run for both axes. An unchecked (disabled) axis is set to 0 in both
            // the editor and the tool's translation.
            chkDX.Checked = !disableX;
            chkDY.Checked = !disableY;
            chkDX_CheckedChanged(chkDX, EventArgs.Empty);
            chkDY_CheckedChanged(chkDY, EventArgs.Empty);
            chkDX.Enabled = !disableX;
            chkDY.Enabled = !disableY;
        }

        #endregion
        #region Eigenschaften

        /// <summary>
        /// Write-only setter of the editor value; the tool's Translation changes only if the editor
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

        #endregion

        #region Methoden

        /// <summary>
        /// Check-Box X-value überpruft
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void chkDX_CheckedChanged(object sender, EventArgs e)
        {
            // Enabled follows the box. Unchecking writes 0 into the editor and into Translation.x;
            // re-checking keeps the 0 until a new value is entered.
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
            // The same write happens on ValueChanging and on ValueChanged, so Translation.x
            // follows the editor under either event.
            NumDeltaChanged(0, numDX.Value);
        }

        /// <summary>
        /// Numeric X-value geändert
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void numDX_ValueChanged(object sender, EventArgs e) //geändert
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
        /// Checkbutton wurde gedrückt, mit Finalize wir das Tool beendet
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnOk_Click(object sender, EventArgs e)
        {
            // A result whose kind equals that of CANCEL or ERROR leaves the tool on the stack; any
            // other result is popped.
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
            // A MoveBuildingTool parent is served first and the method returns. Otherwise a
            // CopyBuildingTool parent gets the same mapping of 0, 1 and 2 to x, y and z. Any other
            // parent or index changes nothing.
            MoveBuildingTool tool = ParentTool as MoveBuildingTool;
            if (tool != null)
            {
                switch (e)
                {
                    case 0:
                        tool.Translation.x = f;
                        break;
                    case 1:
                        tool.Translation.y = f;
                        break;
                    case 2:
                        tool.Translation.z = f;
                        break;
                }
                return;
            }
            CopyBuildingTool ctool = ParentTool as CopyBuildingTool;
            if (ctool != null)
            {
                switch (e)
                {
                    case 0:
                        ctool.Translation.x = f;
                        break;
                    case 1:
                        ctool.Translation.y = f;
                        break;
                    case 2:
                        ctool.Translation.z = f;
                        break;
                }
                return;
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ToolMoveBuildingOptionsControl));
            this.numDX = new Torvolio.CyGUI.Controls.NumericEditor();
            this.btnOk = new System.Windows.Forms.Button();
            this.numDY = new Torvolio.CyGUI.Controls.NumericEditor();
            this.chkDX = new System.Windows.Forms.CheckBox();
            this.chkDY = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.numDX)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDY)).BeginInit();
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
            // ToolMoveBuildingOptionsControl
            // 
            this.Controls.Add(this.chkDY);
            this.Controls.Add(this.chkDX);
            this.Controls.Add(this.numDY);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.numDX);
            this.Name = "ToolMoveBuildingOptionsControl";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.numDX)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDY)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
