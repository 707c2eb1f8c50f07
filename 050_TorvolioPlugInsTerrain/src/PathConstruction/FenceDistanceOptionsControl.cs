/*
 * Shows a signed distance in a numeric editor and keeps it in sync with the Distance of the parent
 * fence polygon tool. The constructor builds the controls and then copies the tool's current
 * distance into the editor. Later edits flow the other way, from the editor's change events into
 * the tool, unless the editor is being filled from the tool. The default button saves the shown
 * value as a configuration default.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.PlugIns.Terrain.PathConstruction
{
    /// <summary>
    ///     Options Bar control for the fence distance
    /// </summary>
    public class FenceDistanceOptionsControl : ToolOptionsControl
    {
        #region Fields/Properties

        /// <summary>
        /// Null when there is no parent tool or it is of another type, and then both sync methods
        /// leave everything unchanged.
        /// </summary>
        private FenceToolPolygon FenceToolPolygon
        {
            get { return ParentTool as FenceToolPolygon; }
        }

        #endregion // Fields/Properties

        #region Constructor

        public FenceDistanceOptionsControl()
            : this(null)
        {
        }

        public FenceDistanceOptionsControl(Tool parentTool)
            : base(parentTool)
        {
            // Initialize UI

            InitializeComponent();
            SetOptionValues();
        }
        

        #endregion // Constructor

        #region Event Handling

        /// <summary>
        /// True only while SetOptionValues writes into the editor, so that the change events this
        /// raises do not write the same value back into the tool.
        /// </summary>
        bool m_changeState = false;

        private void SetOptionValues()
        {
            m_changeState = true;

            FenceToolPolygon toolPoly = FenceToolPolygon;

            if (toolPoly != null)
            {
                numDistance.Value = toolPoly.Distance;
            }


            m_changeState = false;
        }

        private void SetToolValues()
        {
            FenceToolPolygon toolPoly = FenceToolPolygon;

            if (toolPoly != null)
            {
                toolPoly.Distance = numDistance.Value;
            }
        }

        /// <summary>
        /// Handled the same way as ValueChanged, so the tool takes the value during the change as
        /// well as after it.
        /// </summary>
        private void numDistance_ValueChanging(object sender, EventArgs e)
        {
            if (true == m_changeState)
                return;

            SetToolValues();
        }

        private void numDistance_ValueChanged(object sender, EventArgs e)
        {
            if (true == m_changeState)
                return;

            SetToolValues();
        }

        /// <summary>
        /// Writes the editor value into the "Distance" option of the tool's options category and
        /// persists the configuration, which is persisted even if that option is not found.
        /// </summary>
        private void btnDefault_Click(object sender, EventArgs e)
        {
            string configCategoryFreeRoofOptions;
            configCategoryFreeRoofOptions = GlobalConfig.GetCategoryName(CyConfigCategoryType.ToolOptions, ParentTool);
            CyConfigCategory objCategory = GlobalConfig.Categories[configCategoryFreeRoofOptions, true];

            if (objCategory != null)
            {
                CyConfigOption option = objCategory.Options["Distance", true];

                if (option != null)
                {
                    option.Value = numDistance.Value;
                }
                objCategory.Configuration.PersistChanges();
            }
        }

        #endregion // Event Handling

        #region Component Designer generated code

        private void InitializeComponent()
        {
          ComponentResourceManager resources = new ComponentResourceManager(typeof(FenceDistanceOptionsControl));
          this.btnDefault = new System.Windows.Forms.Button();
          this.lblDistance = new System.Windows.Forms.Label();
          this.numDistance = new Torvolio.CyGUI.Controls.NumericEditor();
          ((System.ComponentModel.ISupportInitialize)(this.numDistance)).BeginInit();
          this.SuspendLayout();
          // 
          // btnDefault
          // 
          resources.ApplyResources(this.btnDefault, "btnDefault");
          this.btnDefault.Name = "btnDefault";
          this.btnDefault.Click += new System.EventHandler(this.btnDefault_Click);
          // 
          // lblDistance
          // 
          resources.ApplyResources(this.lblDistance, "lblDistance");
          this.lblDistance.Name = "lblDistance";
          // 
          // numDistance
          // 
          this.numDistance.BackColor = System.Drawing.Color.Transparent;
          resources.ApplyResources(this.numDistance, "numDistance");
          this.numDistance.MinValue = -100D;
          this.numDistance.Name = "numDistance";
          this.numDistance.ValueType = Torvolio.CyGUI.Controls.NumericValueType.DistanceSigned;
          this.numDistance.ValueChanging += new System.EventHandler(this.numDistance_ValueChanging);
          this.numDistance.ValueChanged += new System.EventHandler(this.numDistance_ValueChanged);
          // 
          // FenceDistanceOptionsControl
          // 
          this.Controls.Add(this.lblDistance);
          this.Controls.Add(this.numDistance);
          this.Controls.Add(this.btnDefault);
          this.Name = "RailingDistanceOptionsControl";
          resources.ApplyResources(this, "$this");
          ((System.ComponentModel.ISupportInitialize)(this.numDistance)).EndInit();
          this.ResumeLayout(false);
          this.PerformLayout();

        }

        private Button btnDefault;
        private Label lblDistance;
        /// <summary>
        /// Has a minimum of -100 and a signed distance type, so the tool's Distance may be
        /// negative.
        /// </summary>
        private CyGUI.Controls.NumericEditor numDistance;

        #endregion Component Designer generated code

    }
}
