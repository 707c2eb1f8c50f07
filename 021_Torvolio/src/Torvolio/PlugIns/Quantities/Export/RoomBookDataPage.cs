/*
 * Shows a checkable tree of the active document's buildings, apartments, stories and rooms, and
 * keeps the page data's RoomGuids list in step with the checked room nodes. Beside the tree sits a
 * ReportDataControl bound to the same data object as its report settings. On init, stored guids
 * that no longer resolve in the document are dropped and the tree is rebuilt, checking rooms whose
 * guid is listed. Every check change, from the user or from the select-all and select-nothing
 * buttons, pushes the state down to descendants, writes room guids straight into the data,
 * recomputes ancestor states and then raises the page-changed notification. The updatingTreeCheck
 * flag is shared state that stops AfterCheck from re-entering that work while the code itself sets
 * check states.
 */
using System;
using System.Collections.Generic;

using System.Text;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Quantities;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.PrilaZo;

using Infragistics.Win.UltraWinTree;
using Infragistics.Win.Misc;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI;

namespace Torvolio.PlugIns.Quantities.Export
{
    public class RoomBookDataPage: QuantitiesDialogPage
    {
        private Infragistics.Win.UltraWinTree.UltraTree projectTree;
        private ReportDataControl reportDataControl1;
        private System.Windows.Forms.Button btnSelectNothing;
        private System.Windows.Forms.Button btnSelectAll;
        private UltraGroupBox grpRooms;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// While true, projectTree_AfterCheck does nothing, so check states set by this class are
        /// not handled as user clicks.
        /// </summary>
        private bool updatingTreeCheck;

        public RoomBookDataPage()
            : this(false)
        {
        }

        /// <summary>
        /// With preInitialize true, only the size and text are read from resources and no controls
        /// are created; PostInitialize then calls InitializeComponent to build them.
        /// </summary>
        public RoomBookDataPage(bool preInitialize)
        {
            if (preInitialize)
            {
                preInitialized = true;
                System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(RoomBookDataPage));
                preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
                preInitText = resources.GetString("$this.Text");
                return;
            }
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            InitializeComponentLayout();
        }

        private void InitializeComponentLayout()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoomBookDataPage));

            this.projectTree = new Infragistics.Win.UltraWinTree.UltraTree();
            this.btnSelectNothing = new System.Windows.Forms.Button();
            this.btnSelectAll = new System.Windows.Forms.Button();
            this.grpRooms = new Infragistics.Win.Misc.UltraGroupBox();
            this.reportDataControl1 = new Torvolio.CyCore.Export.ReportDataControl();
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
            // The handler ignores changes that occur while updatingTreeCheck is set.
            this.projectTree.AfterCheck += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(this.projectTree_AfterCheck);
            // 
            // btnSelectNothing
            // 
            resources.ApplyResources(this.btnSelectNothing, "btnSelectNothing");
            this.btnSelectNothing.Name = "btnSelectNothing";
            this.btnSelectNothing.Click += new System.EventHandler(this.btnSelectNothing_Click);
            // 
            // btnSelectAll
            // 
            resources.ApplyResources(this.btnSelectAll, "btnSelectAll");
            this.btnSelectAll.Name = "btnSelectAll";
            this.btnSelectAll.Click += new System.EventHandler(this.btnSelectAll_Click);
            // 
            // grpRooms
            // 
            this.grpRooms.Controls.Add(this.projectTree);
            resources.ApplyResources(this.grpRooms, "grpRooms");
            this.grpRooms.Name = "grpRooms";
            // 
            // reportDataControl1
            // 
            resources.ApplyResources(this.reportDataControl1, "reportDataControl1");
            this.reportDataControl1.MinimumSize = new System.Drawing.Size(272, 121);
            this.reportDataControl1.Name = "reportDataControl1";
            // 
            // RoomBookDataPage
            // 
            this.Controls.Add(this.grpRooms);
            this.Controls.Add(this.btnSelectNothing);
            this.Controls.Add(this.btnSelectAll);
            this.Controls.Add(this.reportDataControl1);
            this.Name = "RoomBookDataPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.projectTree)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpRooms)).EndInit();
            this.grpRooms.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // Data may be of either type: the report control receives it only as ReportData and
            // the room list only as RoomBookExportData, so a failed cast gives null here or skips
            // the room block below.
            this.reportDataControl1.ReportSettings = this.Data as ReportData;

            RoomBookExportData data = this.Data as RoomBookExportData;
            if (data != null)
            {
                for (int i = 0; i < data.RoomGuids.Count; i++)
                {
                    if (Torvolio.CyCore.Application.ActiveDocument.FindBaseObjectByGuid(data.RoomGuids[i]) == null)
                    {
                        // Decrementing i after a removal keeps the index on the element that moved
                        // into the freed slot. For guids [a, b, c] with b missing, b is removed at
                        // i = 1, i drops to 0, and the loop's increment brings it back to 1, which
                        // now holds c.
                        data.RoomGuids.Remove(data.RoomGuids[i--]); // Remove not existing Rooms
                    }
                }

                // The tree is rebuilt after the purge, so only the surviving guids produce checked
                // nodes.
                RefreshTree();
            }
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// No values move between controls and data here, because TreeNodeCheckChildren already
        /// writes RoomGuids on every check change. The method returns Failed when Data is not
        /// RoomBookExportData, Success when asked to update the data, and Initialized otherwise.
        /// updatingDialogData must be cleared on every exit path, as the early Failed return does,
        /// or later calls would return Undefined.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // avoid reentrance
            if (this.updatingDialogData)
                return UpdateDialogDataResult.Undefined;
            this.updatingDialogData = true;

            RoomBookExportData data = this.Data as RoomBookExportData;
            if (data == null)
            {
                this.updatingDialogData = false;
                return UpdateDialogDataResult.Failed;
            }
            
            // nothing to do here, data is handled directly          

            UpdateDialogDataResult result;
            if (updateDialogData)
            {
                result = UpdateDialogDataResult.Success;
            }
            else
            {
                result = UpdateDialogDataResult.Initialized;
            }

            this.updatingDialogData = false;
            return result;
        }

        /// <summary>
        /// Completes a page built with preInitialize true by creating its controls after the base
        /// post-initialisation.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();

            this.InitializeComponent();
        }

        /// <summary>
        /// Clears and rebuilds the whole tree from the environment of the active document. Under
        /// each building, apartments list their rooms first; then each story lists only the rooms
        /// not already shown under an apartment of that building. Rooms whose foil is a BFoilAEC
        /// with IgnoreQuantities set are left out in both places.
        /// </summary>
        private void RefreshTree()
        {
            RoomBookExportData data = this.Data as RoomBookExportData;
            BEnvironment env = AECManager.GetEnvironment(CyCore.Application.ActiveDocument);
            this.projectTree.Nodes.Clear();

            foreach (BBuilding building in env.Buildings)
            {
                UltraTreeNode buildingNode = new UltraTreeNode(building.ObjectGuid.ToString(), building.Props.ObjectName);
                buildingNode.Override.NodeStyle = NodeStyle.CheckBox;
                this.projectTree.Nodes.Add(buildingNode);
                foreach (BApartment apartment in building.Apartments)
                {
                    // Apartment nodes are added even when all their rooms are skipped, unlike
                    // story nodes, which are added only when they hold at least one room.
                    UltraTreeNode apartmentNode = new UltraTreeNode(null, apartment.Props.ObjectName);
                    apartmentNode.Override.NodeStyle = NodeStyle.CheckBox;

                    foreach (BRoom room in apartment.Props.Rooms)
                    {
                        var foil = room.Foil as BFoilAEC;
                        if (foil != null && foil.Props.IgnoreQuantities)
                            continue;

                        // A room on a BFoilAEC gets the foil name in parentheses after its own
                        // name, so a room "Kitchen" on foil "Ground" shows as "Kitchen (Ground)".
                        string foilText = foil != null ? " (" + foil.Props.ObjectName + ")" : string.Empty;
                        UltraTreeNode roomNode = new UltraTreeNode(null, room.Props.ObjectName + foilText);
                        roomNode.Override.NodeStyle = NodeStyle.CheckBox;
                        // Only room nodes get a Tag, and TreeNodeCheckChildren reads it to decide
                        // whether a node changes RoomGuids.
                        roomNode.Tag = room;

                        // A room starts checked only when its guid is already in RoomGuids;
                        // otherwise the node keeps its default state.
                        if ((data != null) && (data.RoomGuids.Contains(room.ObjectGuid)))
                        {
                            roomNode.CheckedState = CheckState.Checked;
                        }

                        apartmentNode.Nodes.Add(roomNode);
                        // Called after each room is added, so the apartment's state reflects its
                        // children so far. The apartment is not yet under the building, so the
                        // walk upward stops at the apartment.
                        InitParentCheckState(roomNode);
                    }

                    buildingNode.Nodes.Add(apartmentNode);
                    // Once the apartment is attached, its state is carried up to the building
                    // node.
                    InitParentCheckState(apartmentNode);
                }

                foreach (BStory story in building.Stories)
                {
                    // The key joins the story guid with a suffix, so it differs from the building
                    // and room keys, which use bare guids.
                    UltraTreeNode storyNode = new UltraTreeNode(story.ObjectGuid.ToString() + "NotAssigned", story.Props.ObjectName);
                    storyNode.Override.NodeStyle = NodeStyle.CheckBox;

                    foreach (BRoom room in story.Rooms)
                    {
                        // Rooms belonging to an apartment of this building were already listed
                        // under that apartment and are skipped here.
                        if (room.Props.Apartment != null &&
                            building.Apartments.Contains(room.Props.Apartment))
                            continue;

                        var foil = room.Foil as BFoilAEC;
                        if (foil != null && foil.Props.IgnoreQuantities)
                            continue;

                        string foilText = foil != null ? " (" + foil.Props.ObjectName + ")" : string.Empty;
                        UltraTreeNode roomNode = new UltraTreeNode(room.ObjectGuid.ToString(), room.Props.ObjectName + foilText);
                        roomNode.Override.NodeStyle = NodeStyle.CheckBox;
                        roomNode.Tag = room;

                        if ((data != null) && (data.RoomGuids.Contains(room.ObjectGuid)))
                        {
                            roomNode.CheckedState = CheckState.Checked;
                        }

                        storyNode.Nodes.Add(roomNode);
                        InitParentCheckState(roomNode);
                    }

                    if (storyNode.Nodes.Count > 0)
                    {
                        // This check only writes a debug log entry; the story node is added either
                        // way.
                        if (buildingNode.Nodes.Contains(storyNode))
                        {
                            Logging.Log(this, "Entry " + storyNode.Text + " already exists", LoggingType.Debug);
                        }

                        buildingNode.Nodes.Add(storyNode);
                        InitParentCheckState(storyNode);
                    }
                }

                buildingNode.ExpandAll();
            }
        }

        /// <summary>
        /// Pushes the new state of the changed node to all its descendants, recomputes every
        /// ancestor, and notifies the dialog once. An Indeterminate node counts as not checked, so
        /// its whole subtree is unchecked.
        /// </summary>
        private void projectTree_AfterCheck(object sender, NodeEventArgs e)
        {
            if (!this.updatingTreeCheck)
            {
                this.updatingTreeCheck = true;

                this.TreeNodeCheckChildren(e.TreeNode, e.TreeNode.CheckedState == CheckState.Checked);
                this.InitParentCheckState(e.TreeNode);

                this.updatingTreeCheck = false;

                this.OnDialogPageChanged(sender, e);
            }
        }

        /// <summary>
        /// CheckAllNodes sets every node directly, so ancestor states need no recomputation before
        /// the change is reported.
        /// </summary>
        private void btnSelectAll_Click(object sender, EventArgs e)
        {
            this.CheckAllNodes(true);
            this.OnDialogPageChanged(sender, e);
        }

        private void btnSelectNothing_Click(object sender, EventArgs e)
        {
            this.CheckAllNodes(false);
            this.OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Walks every root with the flag raised, so AfterCheck does no work while every node in
        /// the tree is set.
        /// </summary>
        private void CheckAllNodes(bool checkContent)
        {
            this.updatingTreeCheck = true;
            for (int i = 0; i < this.projectTree.Nodes.Count; i++)
            {
                this.TreeNodeCheckChildren(this.projectTree.Nodes[i], checkContent);
            }
            this.updatingTreeCheck = false;
        }

        /// <summary>
        /// Derives the parent's state from all children of that parent, node included. Any
        /// Indeterminate child, or a mix of Checked and Unchecked, makes the parent Indeterminate;
        /// all Checked makes it Checked; anything else makes it Unchecked. It then recurses on the
        /// parent, so every ancestor up to the root is updated. For an apartment whose rooms are
        /// checked, checked and unchecked, the apartment and then its building become
        /// Indeterminate.
        /// </summary>
        private void InitParentCheckState(UltraTreeNode node)
        {
            this.updatingTreeCheck = true;
            if (node.Parent != null)
            {
                bool foundUnchecked = false;
                bool foundChecked = false;
                for (int i = 0; i < node.Parent.Nodes.Count; i++)
                {
                    UltraTreeNode child = node.Parent.Nodes[i];
                    if (child.CheckedState == CheckState.Indeterminate)
                    {
                        foundChecked = true;
                        foundUnchecked = true;
                        // An Indeterminate child already decides the result, so the scan stops.
                        break;
                    }
                    if (child.CheckedState == CheckState.Checked)
                    {
                        foundChecked = true;
                    }
                    else if (child.CheckedState == CheckState.Unchecked)
                    {
                        foundUnchecked = true;
                    }
                    if (foundChecked && foundUnchecked)
                    {
                        break;
                    }
                }

                if (foundChecked && foundUnchecked)
                {
                    node.Parent.CheckedState = CheckState.Indeterminate;
                }
                else if (foundChecked)
                {
                    node.Parent.CheckedState = CheckState.Checked;
                }
                else
                {
                    node.Parent.CheckedState = CheckState.Unchecked;
                }
                this.InitParentCheckState(node.Parent);
            }

            // The flag is cleared here even when this call is nested inside
            // projectTree_AfterCheck, which clears it again afterwards.
            this.updatingTreeCheck = false;
        }

        /// <summary>
        /// Sets node and, depth-first, all its descendants to Checked or Unchecked. For room nodes
        /// it adds the room guid to RoomGuids when checked, skipping one already present, and
        /// removes it otherwise. It does not touch updatingTreeCheck, so callers raise the flag
        /// first.
        /// </summary>
        private void TreeNodeCheckChildren(UltraTreeNode node, bool checkContent)
        {
            RoomBookExportData data = this.Data as RoomBookExportData;

            node.CheckedState = checkContent ? CheckState.Checked : CheckState.Unchecked;
            // uids for buildings and stories are not saved by this export plugin
            BRoom room = (node.Tag as BRoom);
            if (data != null && room != null)
            {
                if (node.CheckedState != CheckState.Checked)
                {
                    data.RoomGuids.Remove(room.ObjectGuid);
                }
                else if (!data.RoomGuids.Contains(room.ObjectGuid))
                {
                    data.RoomGuids.Add(room.ObjectGuid);
                }
            }

            for (int i = 0; i < node.Nodes.Count; i++)
            {
                this.TreeNodeCheckChildren(node.Nodes[i], checkContent);
            }
        }
    }
}
