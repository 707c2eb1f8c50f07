/*
 * Lets the user pick rooms for a room book export from a checkbox tree of the active document's
 * buildings. The chosen room guids are kept in the selectedRoomGuids list of the
 * RoomBookExportData held in Data. When the page is initialised, guids no longer found in the
 * document are dropped, and RefreshTreeView rebuilds the tree, checking rooms whose guid is
 * listed. Each check change goes down through UpdateSubNodesCheckedState, which writes room guids
 * into the list at once, and up through UpdateUp, which sets parents to Checked, Unchecked or
 * Indeterminate. The updatingProperty flag makes the AfterCheck handler ignore these programmatic
 * state changes.
 */
#region Using Directives
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinTree;
using Infragistics.Win.UltraWinEditors;

using Brivelin.PrilaZo;
using Brivelin.CyCore;
using Brivelin.CyCore.Export;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyAEC;
using Brivelin.CyAEC.Model;
using Brivelin.PlugIns.Quantities;
using System.Collections.Generic;
using Brivelin.CyAEC.Collections;

#endregion

namespace Brivelin.PlugIns.Quantities.Export
{
    /// <summary>
    /// Export-page for the area calculated without floor layout
    /// </summary>
    public class RoomBookDataPage : QuantitiesDialogPage
    {
        private UltraTree projectTree;
        private ReportDataControl reportDataControl;
        private Button btnSelectNothing;
        private Button btnSelectAll;
        private UltraGroupBox grpRooms;
        #region Konstruktor/Designer

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Set while code changes node check states; the AfterCheck handler returns at once while
        /// it is true.
        /// </summary>
        private bool updatingProperty;

        public RoomBookDataPage()
            : this(false)
        { }

        /// <summary>
        /// Konstruktor
        /// </summary>
        public RoomBookDataPage(bool preInitialize)
        {
            // With preInitialize true no controls are built: only the page size and title are read
            // from the resources, and the constructor returns. PostInitialize later calls
            // InitializeComponent(true) to build them. The parameterless constructor passes false
            // and builds them right away.
            if (preInitialize)
            {
                this.preInitialized = true;
                System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoomBookDataPage));
                preInitSize = (Size)resources.GetObject("$this.Size");
                preInitText = resources.GetString("$this.Text");
                return;
            }

            InitializeComponent();
        }

        /// <summary>
        /// Cleanup etc.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.InitializeComponent(true);
        }

        /// <summary>
        /// Designer method 
        /// </summary>
        private void InitializeComponent(bool b)
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RoomBookDataPage));
            this.projectTree = new Infragistics.Win.UltraWinTree.UltraTree();
            this.btnSelectNothing = new System.Windows.Forms.Button();
            this.btnSelectAll = new System.Windows.Forms.Button();
            this.grpRooms = new Infragistics.Win.Misc.UltraGroupBox();
            this.reportDataControl = new Brivelin.CyCore.Export.ReportDataControl();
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
            this.projectTree.AfterCheck += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(this.projectTree_AfterNodeCheck);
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
            // reportDataControl
            // 
            resources.ApplyResources(this.reportDataControl, "reportDataControl1");
            this.reportDataControl.MinimumSize = new System.Drawing.Size(272, 121);
            this.reportDataControl.Name = "reportDataControl1";
            // 
            // RoomBookDataPage
            // 
            this.Controls.Add(this.grpRooms);
            this.Controls.Add(this.btnSelectNothing);
            this.Controls.Add(this.btnSelectAll);
            this.Controls.Add(this.reportDataControl);
            this.Name = "RoomBookDataPage";
            resources.ApplyResources(this, "$this");
            ((System.ComponentModel.ISupportInitialize)(this.projectTree)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grpRooms)).EndInit();
            this.grpRooms.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        #region override

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // ReportSettings receives null when Data is not a ReportData.
            reportDataControl.ReportSettings = Data as ReportData;
            RoomBookExportData rbData = Data as RoomBookExportData;
            if (rbData != null)
            {
                // Remove unknown guids from selected Rooms-list
                for (int i = 0; i < rbData.selectedRoomGuids.Count; i++)
                {
                    Document doc = Brivelin.CyCore.Application.ActiveDocument;
                    if (doc.FindBaseObjectByGuid(rbData.selectedRoomGuids[i]) == null)
                    {
                        // Removing at i shifts the next guid into slot i, so i-- makes the loop's
                        // i++ test that slot again. Example: with guids a, b, c and b missing, i
                        // is 1, b is removed, i drops to 0 and then rises to 1, where c now sits.
                        rbData.selectedRoomGuids.Remove(rbData.selectedRoomGuids[i--]);
                    }
                }
                // The tree is built after the pruning, so the guid list and the checked rooms in
                // the tree agree.
                RefreshTreeView();
            }
            base.OnInitDialogPage(sender, e);
            
        }

        /// <summary>
        /// No values are copied in either direction, because the selection is written into
        /// selectedRoomGuids as nodes are checked. The method only reports InData or InControls for
        /// the requested direction, or Error when Data is not a RoomBookExportData.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Prevent recursive calls
            if (updatingDialogData)
                return UpdateDialogDataResult.NoChange;

            updatingDialogData = true;

            // Get export data object
            RoomBookExportData data = Data as RoomBookExportData;
            if (data == null)
            {
                // Cleared before the early return so later calls are not answered with NoChange.
                updatingDialogData = false;
                return UpdateDialogDataResult.Error;
            }
            
            // Update dialog to export settings OR
            // Update reportExportData from dialog
            UpdateDialogDataResult result;
            if (updateDialogData)
            {
                result = UpdateDialogDataResult.InData;
            }
            else
            {
                result = UpdateDialogDataResult.InControls;
            }

            updatingDialogData = false;

            return result;
        }

        /// <summary>
        /// Builds the controls for a page made with preInitialize true; base.PostInitialize runs
        /// first.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();
            this.InitializeComponent(true);
        }
        #endregion override

        #region Private methods
        /// <summary>
        /// Rebuilds the whole tree from the active document's environment. Each building gets a
        /// node holding its apartments and their rooms, followed by one node per story that holds
        /// only rooms without an apartment; a story node with no such room is not added. Room nodes
        /// carry their BRoom in Tag, which UpdateSubNodesCheckedState uses to update the guid list.
        /// </summary>
        private void RefreshTreeView()
        {
            RoomBookExportData data = Data as RoomBookExportData;
            IBuildingEnumerator BEnum;
            BBuilding building;
            UltraTreeNode buildingNode;
            IApartmentEnumerator ApEnum;
            BApartment apartment;
            UltraTreeNode apartmentNode, roomNode1;
            IStoryEnumerator SEnum;
            BStory story;
            UltraTreeNode storyNode, roomNode;

            // damit der gesamte Baum von 1 bis x Projekte angezeigt wird
            Document doc = Brivelin.CyCore.Application.ActiveDocument;
            BEnvironment currentDocument = AECManager.GetEnvironment(doc);


            // Clearing first keeps buildings from an earlier call from remaining beside the new
            // nodes.
            this.projectTree.Nodes.Clear();

            BEnum = currentDocument.Buildings.GetEnumerator();

            // Each enumerator is disposed in a finally block when it implements IDisposable, also
            // when building the nodes throws.
            try
            {
                while (BEnum.MoveNext())
                {
                    building = BEnum.Current;

                    Guid buildingguid = building.ObjectGuid;

                    buildingNode = new UltraTreeNode(buildingguid.ToString(), building.Props.ObjectName);
                    buildingNode.Override.NodeStyle = NodeStyle.CheckBox;

                    this.projectTree.Nodes.Add(buildingNode);

                    ApEnum = building.Apartments.GetEnumerator();
                    try
                    {
                        while (ApEnum.MoveNext())
                        {
                            apartment = ApEnum.Current;


                            Guid apartmentguid = apartment.ObjectGuid;

                            apartmentNode = new UltraTreeNode(apartmentguid.ToString(), apartment.Props.ObjectName);
                            apartmentNode.Override.NodeStyle = NodeStyle.CheckBox;

                            foreach (BRoom room in apartment.Props.Rooms)
                            {
                                Guid roomGuid = room.ObjectGuid;
                                roomNode1 = new UltraTreeNode(roomGuid.ToString(), room.Props.ObjectName);
                                roomNode1.Override.NodeStyle = NodeStyle.CheckBox;
                                roomNode1.Tag = room;
                                // A room starts checked only when its guid is in the saved
                                // selection; without data every room starts unchecked.
                                if (data != null && data.selectedRoomGuids.Contains(room.ObjectGuid))
                                {
                                    roomNode1.CheckedState = CheckState.Checked;
                                }
                                apartmentNode.Nodes.Add(roomNode1);
                                // Recomputes the apartment's state from its rooms after each room
                                // is added, so a mix of checked and unchecked rooms shows the
                                // apartment as Indeterminate.
                                UpdateUp(roomNode1);
                            }
                            buildingNode.Nodes.Add(apartmentNode);
                            // Once the apartment has joined the building, its state is carried up
                            // to the building node.
                            UpdateUp(apartmentNode);
                        }
                    }
                    finally
                    {
                        System.IDisposable apartmentDisposable = ApEnum as System.IDisposable;
                        if (apartmentDisposable != null)
                            apartmentDisposable.Dispose();
                    }

                    SEnum = building.Stories.GetEnumerator();



                    try
                    {
                        while (SEnum.MoveNext())
                        {
                            story = SEnum.Current;

                            System.Guid storyGuid = story.ObjectGuid;

                            // The suffix gives the story node a key distinct from the plain guid
                            // strings used as keys for buildings, apartments and rooms.
                            storyNode = new UltraTreeNode(storyGuid + "NotAssigned", story.Props.ObjectName);
                            storyNode.Override.NodeStyle = NodeStyle.CheckBox;

                            {
                                foreach (BRoom room in story.Rooms)
                                {
                                    // Only rooms with no apartment are listed under a story node.
                                    if (room.Props.Apartment == null)
                                    {
                                        roomNode = new UltraTreeNode(room.ObjectGuid.ToString(), room.Props.ObjectName);
                                        roomNode.Override.NodeStyle = NodeStyle.CheckBox;
                                        roomNode.Tag = room;
                                        if (data != null && data.selectedRoomGuids.Contains(room.ObjectGuid))
                                        {
                                            roomNode.CheckedState = CheckState.Checked;
                                        }
                                        UpdateUp(roomNode);
                                        storyNode.Nodes.Add(roomNode);
                                        UpdateUp(roomNode);
                                    }
                                }
                                if (storyNode.Nodes.Count > 0)
                                    buildingNode.Nodes.Add(storyNode);
                                UpdateUp(storyNode);
                            }
                        }
                    }
                    finally
                    {
                        System.IDisposable storyDisposable = SEnum as System.IDisposable;
                        if (storyDisposable != null)
                            storyDisposable.Dispose();
                    }
                    // Expanded so every room of the building is visible without clicking.
                    buildingNode.ExpandAll();
                }
            }
            finally
            {
                System.IDisposable buildingDisposable = BEnum as System.IDisposable;
                if (buildingDisposable != null)
                    buildingDisposable.Dispose();
            }
        }

        #endregion Private methods

        #region Event-Handler

        /// <summary>
        /// Applies the user's check to the node and everything below it, then refreshes its
        /// ancestors. An Indeterminate click state counts as unchecked here, since only Checked
        /// passes true.
        /// </summary>
        private void projectTree_AfterNodeCheck(object sender, NodeEventArgs e)
        {
            if (updatingProperty)
                return;
            updatingProperty = true;

            UpdateSubNodesCheckedState(e.TreeNode, e.TreeNode.CheckedState == CheckState.Checked);
            UpdateUp(e.TreeNode);

            updatingProperty = false;

            // Raised after the guard is cleared, so listeners see the finished guid list.
            this.OnDialogPageChanged(sender, e);
        }

        private void btnSelectAll_Click(object sender, EventArgs e)
        {
            SetAllNodesChecked(true);
            this.OnDialogPageChanged(sender, e);
        }

        private void btnSelectNothing_Click(object sender, EventArgs e)
        {
            SetAllNodesChecked(false);
            this.OnDialogPageChanged(sender, e);
        }

        /// <summary>
        /// Pushes the state down from every building node; no UpdateUp is needed since all nodes
        /// get the same state.
        /// </summary>
        private void SetAllNodesChecked(bool isChecked)
        {
            updatingProperty = true;
            for (int i = 0; i < projectTree.Nodes.Count; i++)
            {
                UpdateSubNodesCheckedState(projectTree.Nodes[i], isChecked);
            }
            updatingProperty = false;
        }
        #endregion Event-Handler

        #region Private Methods

        /// <summary>
        /// Sets the parent's state from all of its children. Any Indeterminate child, or a mix of
        /// Checked and Unchecked, gives Indeterminate; only Checked children give Checked;
        /// otherwise the parent is Unchecked. Example: children Checked, Checked, Unchecked make
        /// the parent Indeterminate. The method then recurses, so every ancestor up to the root is
        /// recomputed. A node without a parent is left as it is.
        /// </summary>
        private void UpdateUp(UltraTreeNode node)
        {
            if (node.Parent == null)
                return;
            updatingProperty = true;
            bool isSelected = false;
            bool isNotSelected = false;
            for (int i = 0; i < node.Parent.Nodes.Count; i++)
            {
                UltraTreeNode temp = node.Parent.Nodes[i];
                if (temp.CheckedState == CheckState.Indeterminate)
                {
                    isSelected = true;
                    isNotSelected = true;
                }
                if (temp.CheckedState == CheckState.Checked)
                {
                    isSelected = true;
                }
                if (temp.CheckedState == CheckState.Unchecked)
                {
                    isNotSelected = true;
                }
                // Once both kinds have been seen the result is Indeterminate whatever follows, so
                // the scan stops.
                if (isSelected == true)
                {
                    if (isNotSelected == true)
                    {
                        break;
                    }
                }
                
            }
            if (isSelected == true && isNotSelected == true)
            {
                node.Parent.CheckedState = System.Windows.Forms.CheckState.Indeterminate;
            }
            else if (isSelected == true)
            {                
                node.Parent.CheckedState = System.Windows.Forms.CheckState.Checked;
            }
            else
            {                
                node.Parent.CheckedState = System.Windows.Forms.CheckState.Unchecked;
            }
                  
            
            UpdateUp(node.Parent);
            updatingProperty = false;
        }

        /// <summary>
        /// Sets the node and all its descendants to Checked or Unchecked. Only nodes whose Tag is a
        /// BRoom change the guid list: checked adds the room's guid unless it is already there, and
        /// unchecked removes it, so the list holds each guid at most once.
        /// </summary>
        private void UpdateSubNodesCheckedState(UltraTreeNode node, bool isChecked)
        {
            RoomBookExportData data = Data as RoomBookExportData;
            node.CheckedState = isChecked ? CheckState.Checked : CheckState.Unchecked;
            BRoom room = node.Tag as BRoom;
            if (data != null && room != null)
            {
                if (node.CheckedState != CheckState.Checked)
                {
                    data.selectedRoomGuids.Remove(room.ObjectGuid);
                }
                else
                {
                    if (!data.selectedRoomGuids.Contains(room.ObjectGuid))
                    {
                        data.selectedRoomGuids.Add(room.ObjectGuid);
                    }
                }
            }
            
            for (int i = 0; i < node.Nodes.Count; i++)
            {
                UpdateSubNodesCheckedState(node.Nodes[i], isChecked);
            }
        }

        #endregion Private Methods
    }
}
