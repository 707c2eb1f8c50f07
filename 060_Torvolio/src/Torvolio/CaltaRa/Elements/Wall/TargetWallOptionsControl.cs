/*
 * A Windows Forms control with four check boxes in a group box, kept in two-way sync with a
 * TargetWallOptionsData object. Setting WallOptionsData copies the object's four flags into the
 * boxes. Any box change runs CheckBoxChanged, which writes all four box states back to that
 * object. The Assign* getters read the boxes directly, so they report the UI state even when no
 * data object is attached. Text and layout come from the resources applied in InitializeComponent.
 */
using System;
using System.Windows.Forms;

using Torvolio.PrilaZo.Drawing;
using Torvolio.CyGUI.Base;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;

namespace Torvolio.CaltaRa.Elements.Wall
{
    ///<summary>User control that tells the ToolView what to 
    /// demand of the TargetWallOptions.</summary>
    public class TargetWallOptionsControl : UserControl
    {

        #region data member ------------------------------------------------------

        private TargetWallOptionsData targetWallOptionsData;
        private CheckBox cbPartialOuter;
        private CheckBox cbInnerWalls;
        private CheckBox cbOuterWalls;
        private CheckBox cbCompleteInnerWalls;
        private GroupBox grpOptions;
        /// <summary>
        /// Set only while the WallOptionsData setter fills the boxes. Without it, setting
        /// cbInnerWalls would fire CheckBoxChanged, which writes all four boxes back while the
        /// other three still hold their old states, overwriting the incoming AssignPartialOuter,
        /// AssignOuterWalls and AssignCompleteInnerWalls values.
        /// </summary>
        private Boolean inAssignment;
        #endregion


        #region constructor and dispose ------------------------------------------

        public TargetWallOptionsControl()
        {
            InitializeComponent();
        }
        #endregion


        #region properties  ------------------------------------------------------

        public TargetWallOptionsData WallOptionsData {
            get { return targetWallOptionsData; }
            set {
                // Null is accepted: the boxes keep their last states, and CheckBoxChanged stops
                // writing back until a new object is set.
                targetWallOptionsData = value;
                if(targetWallOptionsData != null) {
                    this.inAssignment = true;
                    cbInnerWalls.Checked = targetWallOptionsData.AssignInnerWalls;
                    cbPartialOuter.Checked = targetWallOptionsData.AssignPartialOuter;
                    cbOuterWalls.Checked = targetWallOptionsData.AssignOuterWalls;
                    cbCompleteInnerWalls.Checked = targetWallOptionsData.AssignCompleteInnerWalls;
                    this.inAssignment = false;
                }
            }
        }

        ///<summary>Determines wheter or not inner walls should be included in
        ///the assignment or not.</summary>
        public Boolean AssignInnerWalls {
            get { return cbInnerWalls.Checked; }
        }


        ///<summary>Determines whether or not partially covered outer walls 
        ///should be included in the assignment or not.</summary>
        public Boolean AssignPartialOuter {
            get { return cbPartialOuter.Checked; }
        }


        ///<summary>Determines whether or not outer walls should be included 
        ///in the assignment or not.</summary>
        public Boolean AssignOuterWalls {
            get { return cbOuterWalls.Checked; }
        }


        ///<summary>Determines whether or not complete inner walls should be included 
        ///in the assignment or not.</summary>
        public Boolean AssignCompleteInnerWalls {
            get { return cbCompleteInnerWalls.Checked; }
        }
        #endregion



        #region overrides  -------------------------------------------------------
        #endregion


        #region handler ----------------------------------------------------------

        ///<summary>Check boxes have been checked.</summary>
        private void CheckBoxChanged(Object sender, EventArgs e)
        {
            // One handler serves all four boxes and copies every box each time, so it does not
            // matter which box raised the event.
            if(!this.inAssignment && targetWallOptionsData != null) {
                this.targetWallOptionsData.AssignInnerWalls = this.cbInnerWalls.Checked;
                this.targetWallOptionsData.AssignPartialOuter = this.cbPartialOuter.Checked;
                this.targetWallOptionsData.AssignOuterWalls = this.cbOuterWalls.Checked;
                this.targetWallOptionsData.AssignCompleteInnerWalls = this.cbCompleteInnerWalls.Checked;
            }
        }
        #endregion


        #region internals  -------------------------------------------------------

        ///<summary>Initializes the container and checkbox content.</summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TargetWallOptionsControl));
            this.grpOptions = new System.Windows.Forms.GroupBox();
            this.cbCompleteInnerWalls = new System.Windows.Forms.CheckBox();
            this.cbOuterWalls = new System.Windows.Forms.CheckBox();
            this.cbPartialOuter = new System.Windows.Forms.CheckBox();
            this.cbInnerWalls = new System.Windows.Forms.CheckBox();
            this.grpOptions.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpOptions
            // 
            this.grpOptions.Controls.Add(this.cbCompleteInnerWalls);
            this.grpOptions.Controls.Add(this.cbOuterWalls);
            this.grpOptions.Controls.Add(this.cbPartialOuter);
            this.grpOptions.Controls.Add(this.cbInnerWalls);
            resources.ApplyResources(this.grpOptions, "grpOptions");
            this.grpOptions.Name = "grpOptions";
            this.grpOptions.TabStop = false;
            // 
            // cbCompleteInnerWalls
            // 
            resources.ApplyResources(this.cbCompleteInnerWalls, "cbCompleteInnerWalls");
            this.cbCompleteInnerWalls.Name = "cbCompleteInnerWalls";
            this.cbCompleteInnerWalls.UseVisualStyleBackColor = true;
            this.cbCompleteInnerWalls.CheckedChanged += new System.EventHandler(this.CheckBoxChanged);
            // 
            // cbOuterWalls
            // 
            resources.ApplyResources(this.cbOuterWalls, "cbOuterWalls");
            this.cbOuterWalls.Name = "cbOuterWalls";
            this.cbOuterWalls.UseVisualStyleBackColor = true;
            this.cbOuterWalls.CheckedChanged += new System.EventHandler(this.CheckBoxChanged);
            // 
            // cbPartialOuter
            // 
            resources.ApplyResources(this.cbPartialOuter, "cbPartialOuter");
            this.cbPartialOuter.Name = "cbPartialOuter";
            this.cbPartialOuter.UseVisualStyleBackColor = true;
            this.cbPartialOuter.CheckedChanged += new System.EventHandler(this.CheckBoxChanged);
            // 
            // cbInnerWalls
            // 
            resources.ApplyResources(this.cbInnerWalls, "cbInnerWalls");
            this.cbInnerWalls.Name = "cbInnerWalls";
            this.cbInnerWalls.UseVisualStyleBackColor = true;
            this.cbInnerWalls.CheckedChanged += new System.EventHandler(this.CheckBoxChanged);
            // 
            // TargetWallOptionsControl
            // 
            this.Controls.Add(this.grpOptions);
            this.Name = "TargetWallOptionsControl";
            resources.ApplyResources(this, "$this");
            this.grpOptions.ResumeLayout(false);
            this.grpOptions.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion
    }
}
