/*
 * Tool options panel for the railing tool, with one numeric editor for the offset distance and a
 * button that stores the current value as the default. Initialize loads the tool's distance into
 * the editor while updatingValues is set, so the change events this raises do not write the value
 * back. After that, each ValueChanging and ValueChanged event pushes the editor value into the
 * tool. The default button writes the "Distance" option of the tool's configuration category and
 * persists it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Torvolio.PlugIns.ConstructionalParts.Resources;
using Torvolio.CyCore.Tools;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.ConstructionalParts.Railings
{
   public class RailingDistanceOptionsControl : ToolOptionsControl
    {
        #region Members

        /// <summary>
        /// Set while code fills the editor, so the change handlers ignore those changes.
        /// </summary>
        private bool updatingValues;
        private Label distanceLabel;
        private NumericEditor distanceNumEd;
        private Button defaultButton;

        #endregion
        #region Initialization

        /// <summary>
        /// With no parent tool, Tool is null, so Initialize and ApplyValues change nothing.
        /// </summary>
        public RailingDistanceOptionsControl() : this( null )
	    {
            }

        public RailingDistanceOptionsControl( Tool parentTool )
            : base( parentTool )
        {
            InitializeComponent();

            Initialize();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Null when the parent is not a RailingToolPolygon; every caller checks for that.
        /// </summary>
        private RailingToolPolygon Tool
        {
            get
            {
                return ( ParentTool as RailingToolPolygon );
            }
        }

        #endregion

        #region Operations

        private void Initialize()
        {
            updatingValues = true;

            RailingToolPolygon tool = Tool;
            if (tool != null)
            { 

                distanceNumEd.Value = tool.Distance;
            }

            updatingValues = false;
        }


        private void ApplyValues()
        {
            RailingToolPolygon tool = Tool;
            if (tool != null)
            {
                tool.Distance = distanceNumEd.Value;
            }
        }


        /// <summary>
        /// Applying on ValueChanging as well updates the tool while the value is still being
        /// edited, not only once it is committed.
        /// </summary>
        private void OnValueChanging( object sender, EventArgs e )
        {
            if( updatingValues )
            {
                return;
            }
            ApplyValues();
        }

        private void OnValueChanged( object sender, EventArgs e )
        {
            if( updatingValues )
            {
                return;
            }
            ApplyValues();
        }

        private void OnDefaultButtonClick(object sender, EventArgs e)
        {
            string optionsCategory = GlobalConfig.GetCategoryName( CyConfigCategoryType.Tool, ParentTool );
            CyConfigCategory cat = GlobalConfig.Categories[ optionsCategory, true ];
	    if (cat != null)
		{
		CyConfigOption opt = cat.Options[ "Distance", true ];
		if (opt != null)
		    {
		    opt.Value = this.distanceNumEd.Value;
		    }
		// Changes are persisted whenever the category exists, even if it holds no Distance option.
		cat.Configuration.PersistChanges();
		}
        }

        #endregion

        #region Windows Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager( typeof( RailingDistanceOptionsControl ));
            this.defaultButton = new System.Windows.Forms.Button();
            this.distanceLabel = new System.Windows.Forms.Label();
            this.distanceNumEd = new Torvolio.CyGUI.Controls.NumericEditor();
            ((System.ComponentModel.ISupportInitialize)(this.distanceNumEd)).BeginInit();
            this.SuspendLayout();
            //
            // defaultButton
            //
            resources.ApplyResources( this.defaultButton, "btnDefault" );
            this.defaultButton.Name = "btnDefault";
            this.defaultButton.Click += new System.EventHandler(this.OnDefaultButtonClick);
            //
            // distanceLabel
            //
            resources.ApplyResources( this.distanceLabel, "lblDistance" );
            this.distanceLabel.Name = "lblDistance";
            //
            // distanceNumEd
            //
            this.distanceNumEd.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources( this.distanceNumEd, "numDistance" );
            this.distanceNumEd.MinValue = -100;
            this.distanceNumEd.Name = "numDistance";
            this.distanceNumEd.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Distance;
            this.distanceNumEd.ValueChanging += new System.EventHandler(this.OnValueChanging);
            this.distanceNumEd.ValueChanged += new System.EventHandler(this.OnValueChanged);
            //
            // RailingDistanceOptionsControl
            //
            this.Controls.Add(this.distanceLabel);
            this.Controls.Add(this.distanceNumEd);
            this.Controls.Add(this.defaultButton);
            this.Name = "RailingDistanceOptionsControl";
            resources.ApplyResources( this, "$this" );
            ((System.ComponentModel.ISupportInitialize)(this.distanceNumEd)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
