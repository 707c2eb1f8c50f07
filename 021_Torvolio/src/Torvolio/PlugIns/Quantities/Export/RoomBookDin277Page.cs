/*
 * Dialog page for the DIN 277 room book that lets the user pick rooms in a three-level checkbox
 * tree of buildings, stories and rooms, and set the ShowArea and ShowVolume switches.
 * OnInitDialogPage drops the GUIDs of rooms no longer in the document, then builds the tree from
 * the active environment with rooms in RoomGuids checked. Checking a node cascades down through
 * SetCheckState, which keeps RoomGuids in step for room nodes. SelectionCheckOrientNode then
 * recomputes the checked, unchecked or indeterminate state of each ancestor, while the
 * initializingTree flag keeps these changes from re-entering OnAfterCheck. UpdateDialogData moves
 * the two switches between the check boxes and the settings in either direction.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio;
using Torvolio.CyCore;
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Linq;

using Infragistics.Win.UltraWinTree;
using UltraTree = Infragistics.Win.UltraWinTree.UltraTree;


namespace Torvolio.PlugIns.Quantities.Export
{
    public partial class RoomBookDin277Page : QuantitiesDialogPage
    {
        private UltraTree projectTree;
        private CyCore.Export.ReportDataControl reportDataControl1;
        private Button btnSelectNothing;
        private Button btnSelectAll;
        private Infragistics.Win.Misc.UltraGroupBox grpRooms;
        private IContainer components;
        private CheckBox cbShowArea;
        private CheckBox cbShowVolume;
        /// <summary>
        /// True while the code itself changes check states; OnAfterCheck ignores events raised
        /// during that time.
        /// </summary>
        private bool initializingTree = false;

        /// <summary>
        /// The default constructor builds all controls at once.
        /// </summary>
        public RoomBookDin277Page() : this(false) { }
        /// <summary>
        /// With preInitialize set, only size and caption are read from resources and building the
        /// controls waits for PostInitialize. These resources are looked up under this page type.
        /// </summary>
        public RoomBookDin277Page(bool preInitialize)
        {
            if (preInitialize)
            {
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RoomBookDin277Page));
                this.preInitialized = true;
                this.preInitSize = (System.Drawing.Size)resources.GetObject("$this.Size");
                this.preInitText = resources.GetString("$this.Text");
            }
            else
            {
                InitializeComponent();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoomBookDin277Page));
            this.projectTree = new Infragistics.Win.UltraWinTree.UltraTree();
            this.btnSelectNothing = new System.Windows.Forms.Button();
            this.btnSelectAll = new System.Windows.Forms.Button();
            this.grpRooms = new Infragistics.Win.Misc.UltraGroupBox();
            this.cbShowArea = new System.Windows.Forms.CheckBox();
            this.cbShowVolume = new System.Windows.Forms.CheckBox();
            this.reportDataControl1 = new CyCore.Export.ReportDataControl();
            ((System.ComponentModel.ISupportInitialize)(this.projectTree)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpRooms)).BeginInit();
            this.grpRooms.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // projectTree
            // 
            resources.ApplyResources(this.projectTree, "projectTree");
            this.projectTree.Name = "projectTree";
            this.projectTree.AfterCheck += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(this.OnAfterCheck);
            // 
            // btnSelectNothing
            // 
            resources.ApplyResources(this.btnSelectNothing, "btnSelectNothing");
            this.btnSelectNothing.Name = "btnSelectNothing";
            this.btnSelectNothing.Click += new System.EventHandler(this.OnSelectAllOrNothing);
            // 
            // btnSelectAll
            // 
            resources.ApplyResources(this.btnSelectAll, "btnSelectAll");
            this.btnSelectAll.Name = "btnSelectAll";
            this.btnSelectAll.Click += new System.EventHandler(this.OnSelectAllOrNothing);
            // 
            // grpRooms
            // 
            this.grpRooms.Controls.Add(this.cbShowArea);
            this.grpRooms.Controls.Add(this.cbShowVolume);
            this.grpRooms.Controls.Add(this.projectTree);
            resources.ApplyResources(this.grpRooms, "grpRooms");
            this.grpRooms.Name = "grpRooms";
            // 
            // cbShowArea
            // 
            resources.ApplyResources(this.cbShowArea, "cbShowArea");
            this.cbShowArea.Name = "cbShowArea";
            this.cbShowArea.UseVisualStyleBackColor = true;
            // 
            // cbShowVolume
            // 
            resources.ApplyResources(this.cbShowVolume, "cbShowVolume");
            this.cbShowVolume.Name = "cbShowVolume";
            this.cbShowVolume.UseVisualStyleBackColor = true;
            // 
            // reportDataControl1
            // 
            resources.ApplyResources(this.reportDataControl1, "reportDataControl1");
            this.reportDataControl1.MinimumSize = new System.Drawing.Size(272, 121);
            this.reportDataControl1.Name = "reportDataControl1";
            // 
            // RoomBookDin277Page
            // 
            this.Controls.Add(this.grpRooms);
            this.Controls.Add(this.btnSelectNothing);
            this.Controls.Add(this.btnSelectAll);
            this.Controls.Add(this.reportDataControl1);
            this.Name = "RoomBookDin277Page";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.projectTree)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpRooms)).EndInit();
            this.grpRooms.ResumeLayout(false);
            this.grpRooms.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // The report data control edits the same settings object as this page.
            reportDataControl1.ReportSettings = Data as Torvolio.CyCore.Export.ReportData;

            RoomBookExportData rbxd = Data as RoomBookExportData;
            if (rbxd != null)
            {
                // Removing at i and then decrementing i re-examines the same index, which now
                // holds the next GUID; for A, B, C with B missing, C is checked next at index 1.
                for (int i = 0; i < rbxd.RoomGuids.Count; i++)
                {
                    IBaseObject roomObj = Torvolio.CyCore.Application.ActiveDocument.FindBaseObjectByGuid(rbxd.RoomGuids[i]);
                    if (roomObj == null)
                        rbxd.RoomGuids.Remove(rbxd.RoomGuids[i--]);
                }
                // The tree is built after the cleanup, so it shows only rooms that still exist.
                UpdateTree();
            }
            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // A re-entrant call returns Unknown without touching data or controls.
            if (updatingDialogData) return UpdateDialogDataResult.Unknown;
            updatingDialogData = true;
            RoomBookDIN277ExportData rbd = Data as RoomBookDIN277ExportData;
            // Settings of another type give NoProps, and the guard is cleared before returning.
            if (rbd == null)
            {
                updatingDialogData = false;
                return UpdateDialogDataResult.NoProps;
            }



            UpdateDialogDataResult result;
            // With true the check boxes are copied into the settings; with false the settings are
            // copied into the check boxes and the result is UpdatedDefaults.
            if (updateDialogData)
            {
                result = UpdateDialogDataResult.OK;
                rbd.ShowArea = cbShowArea.Checked;
                rbd.ShowVolume = cbShowVolume.Checked;
            }
            else
            {
                result = UpdateDialogDataResult.UpdatedDefaults;
                cbShowArea.Checked = rbd.ShowArea;
                cbShowVolume.Checked = rbd.ShowVolume;


            }
            updatingDialogData = false;
            return result;
        }

        /// <summary>
        /// Builds the controls that the preInitialize constructor deferred; the default constructor
        /// has already built them itself.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();
            InitializeComponent();
        }

        private void UpdateTree()
        {
            RoomBookDIN277ExportData rbd = Data as RoomBookDIN277ExportData;
            if (rbd == null) return;

            BEnvironment environment = AECManager.GetEnvironment(CyCore.Application.ActiveDocument);
            // The tree is rebuilt from scratch, and node keys are object GUID strings.
            projectTree.Nodes.Clear();

            foreach (BBuilding building in environment.Buildings)
            {
                UltraTreeNode buildungNode;

                Guid buildingGuid = building.ObjectGuid;
                buildungNode = new UltraTreeNode(buildingGuid.ToString(), building.Props.ObjectName);




                // Building and story nodes carry no Tag, so checking them changes RoomGuids only
                // through the room nodes below.
                buildungNode.Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.CheckBox;
                projectTree.Nodes.Add(buildungNode);
                foreach (BStory story in building.Stories)
                {
                    Guid storyGuid = story.ObjectGuid;
                    UltraTreeNode storyNode = new UltraTreeNode(storyGuid.ToString(), story.Props.ObjectName);
                    storyNode.Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.CheckBox;
                    foreach (BRoom room in story.Rooms)
                    {
                        BFoilAEC fr = room.Foil as BFoilAEC;
                        // Rooms on a foil flagged IgnoreQuantities get no node and cannot be
                        // selected; for other foils the foil name is added in brackets to the room
                        // label.
                        if (fr != null && fr.Props.IgnoreQuantities)
                            continue;
                        string foilInfo = fr != null ? " (" + fr.Props.ObjectName + ")" : String.Empty;
                        Guid roomGuid = room.ObjectGuid;
                        UltraTreeNode roomNode = new UltraTreeNode(roomGuid.ToString(), room.Props.ObjectName + foilInfo);
                        roomNode.Override.NodeStyle = Infragistics.Win.UltraWinTree.NodeStyle.CheckBox;
                        // The Tag lets SetCheckState find the room whose GUID it adds or removes.
                        roomNode.Tag = room;
                        if (rbd.RoomGuids.Contains(room.ObjectGuid))
                            roomNode.CheckedState = System.Windows.Forms.CheckState.Checked;
                        storyNode.Nodes.Add(roomNode);
                        // The story node is not in the tree yet, so the upward pass stops at the
                        // story; the building state is set once the story has been added.
                        SelectionCheckOrientNode(roomNode);
                    }
                    buildungNode.Nodes.Add(storyNode);
                    SelectionCheckOrientNode(storyNode);
                }

                buildungNode.ExpandAll();
            }
        }

        private void OnAfterCheck(object sender, NodeEventArgs e)
        {

            // Events raised while the code itself sets check states are ignored.
            if (!initializingTree)
            {
                initializingTree = true;
                // Any state other than Checked, including Indeterminate, counts as unchecked and
                // clears the whole subtree.
                SetCheckState(e.TreeNode, e.TreeNode.CheckedState == System.Windows.Forms.CheckState.Checked);
                SelectionCheckOrientNode(e.TreeNode);
                initializingTree = false;
                // Notifies the dialog once per user change, after the tree is consistent again.
                base.OnDialogPageChanged(sender, e);
            }
        }

        /// <summary>
        /// Select all / Select none tick or untick every node and its room.
        /// </summary>
        private void OnSelectAllOrNothing(object sender, EventArgs e)
        {
            initializingTree = true;
            for (int i = 0; i < projectTree.Nodes.Count; i++)
                SetCheckState(projectTree.Nodes[i], sender == btnSelectAll);
            initializingTree = false;
            base.OnDialogPageChanged(sender, e);
        }

        private void SelectionCheckOrientNode(UltraTreeNode uTreeNode)
        {
            initializingTree = true;
            // A top-level node has no parent and ends the recursion.
            if (uTreeNode.Parent == null) return;
            bool anyItemIsChecked = false;
            bool anyItemisNotChecked = false;
            // The scan stops once both a checked and an unchecked state have been seen; an
            // indeterminate sibling counts as both.
            for (int i = 0; i < uTreeNode.Parent.Nodes.Count; i++)
            {
                UltraTreeNode siblingNode = uTreeNode.Parent.Nodes[i];

                if (siblingNode.CheckedState == System.Windows.Forms.CheckState.Indeterminate)
                {
                    anyItemIsChecked = true;
                    anyItemisNotChecked = true;
                }

                if (siblingNode.CheckedState == System.Windows.Forms.CheckState.Checked)
                    anyItemIsChecked = true;

                if (siblingNode.CheckedState == System.Windows.Forms.CheckState.Unchecked)
                    anyItemisNotChecked = true;

                if (anyItemIsChecked && anyItemisNotChecked)
                    break;
            }

            // Example: siblings Checked and Unchecked make the parent Indeterminate, all Checked
            // make it Checked, and all Unchecked make it Unchecked.
            if (anyItemIsChecked && anyItemisNotChecked)
                uTreeNode.Parent.CheckedState = System.Windows.Forms.CheckState.Indeterminate;
            else if (anyItemIsChecked)
                uTreeNode.Parent.CheckedState = System.Windows.Forms.CheckState.Checked;
            else
                uTreeNode.Parent.CheckedState = System.Windows.Forms.CheckState.Unchecked;

            // Moves one level up so the grandparent reflects the new parent state.
            SelectionCheckOrientNode(uTreeNode.Parent);
            initializingTree = false;
        }

        private void SetCheckState(UltraTreeNode uTreeNode, bool isChecked)
        {

            // Sets the node itself first, then its descendants.
            uTreeNode.CheckedState = isChecked ? System.Windows.Forms.CheckState.Checked : System.Windows.Forms.CheckState.Unchecked;
            RoomBookExportData rbd = Data as RoomBookExportData;
            BRoom room = uTreeNode.Tag as BRoom;
            // Only room nodes update RoomGuids, and a GUID is added only when absent, so checking
            // twice leaves one entry.
            if (rbd != null && room != null)
            {

                if (uTreeNode.CheckedState != System.Windows.Forms.CheckState.Checked)
                    rbd.RoomGuids.Remove(room.ObjectGuid);
                else if (!rbd.RoomGuids.Contains(room.ObjectGuid))
                    rbd.RoomGuids.Add(room.ObjectGuid);
            }

            // Every child gets the same state, down to the rooms.
            for (int i = 0; i < uTreeNode.Nodes.Count; i++)
                SetCheckState(uTreeNode.Nodes[i], isChecked);
        }
    }
}
