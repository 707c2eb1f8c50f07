/*
 * Runs a wizard page where the user picks rooms from a three-level tree and equips each one with
 * power symbols, using counts and placement settings that the page keeps in step with its numeric
 * editors. Choosing a room calls selectRoom to set broom, roomInfo and curType, and then showRoom
 * rebuilds the preview. That preview shows the room outline, a grid above the room holding symbols
 * not yet placed (create and createSymbolGrid), and optional installation zones. A click on a
 * symbol followed by a click in the plan snaps that symbol to a zone, a wall segment or another
 * symbol, or drops it freely. UpdateDialogData copies values between curType and the editors. The
 * updatingFormControls and updatingDialogData flags keep the page's own changes from running the
 * change handlers again.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using App.PowerZones;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Controls.ColorSelection;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;


namespace Torvolio.PlugIns.PowerPlan.Wizard
{	
	/// <summary>
	/// Wizard zur Erstellung der Haustechnische Darstellung
	/// </summary>
	public class PowerPlanWizard : CyWizardPage
	{		
		/// <summary>
		/// Guard that is true while the page itself changes tree check states. tree_AfterCheck
		/// returns at once and tree_AfterSelect does nothing while it is set, so these programmatic
		/// changes do not run the symbol updates again.
		/// </summary>
		private bool                            updatingFormControls;
        /// <summary>
        /// Wizard data taken from Data in OnInitDialogPage. Its Rooms list holds one PowerRoomInfo
        /// per room and is searched by room Guid throughout the page. UpdateDialogData returns
        /// Failed while this is null.
        /// </summary>
        private PowerPlanProperties             data;
        /// <summary>
        /// Room currently shown in the preview. Only selectRoom assigns it, and it flags
        /// roomChanged when the value differs.
        /// </summary>
        private BRoom                           broom;
        /// <summary>
        /// View map of the preview control, assigned in roomPreview_Loaded. Coordinate conversion,
        /// hit testing and input forwarding all go through it, so it must be set before the preview
        /// handlers run.
        /// </summary>
        private ViewMap2D                       vm;
        /// <summary>
        /// Equipment counts and placement settings in use. selectRoom points it at the shown room's
        /// own PowerEquipment, and equipmentType_Changed points it for a moment at a preset entry
        /// of the chosen type.
        /// </summary>
        private RoomPowerEquipment              curType;
        /// <summary>
        /// Row and column count of the layout grid for unplaced symbols. create computes them;
        /// selectRoom and checkBoxCreate_CheckedChanged reset both to zero.
        /// </summary>
        private int                             rows, cols;
        /// <summary>
        /// Bounds of the most recently built symbol grid.
        /// </summary>
        private V2DBoundingBox                  bbox;
        /// <summary>
        /// Largest width (x) and height (y) among the unplaced symbols. One grid cell is this size
        /// plus horzMargin on every side.
        /// </summary>
        private Vector2                         symbolDimForRoom;
        /// <summary>
        /// Outline of the shown room; mouse moves are ignored while it is null.
        /// </summary>
        private Poly2                           poly2;
        /// <summary>
        /// PowerRoomInfo of the shown room, found in data.Rooms through the Guid of broom.
        /// </summary>
        private PowerRoomInfo                   roomInfo;
        /// <summary>
        /// Wall segments of the shown room. The mouse-up handler snaps a symbol to the first one
        /// whose foot point lies closer than 0.2.
        /// </summary>
        private WallSegmentList                 wallSegs;
        /// <summary>
        /// Symbol that draws the installation zones. createInstallationPointSymbol rebuilds it, and
        /// it is inserted only while checkBoxLines is checked.
        /// </summary>
        private BSymbol                         bsmbl;
        /// <summary>
        /// True when the last write-back changed the switch-door distance, the socket edge distance
        /// or one of the two heights. showRoom passes it to CreateInstallationPoints.
        /// </summary>
        private bool                            placementSettingsChanged;
        private bool                            mouseDown;
        /// <summary>
        /// Set when a click picks a power symbol, which then waits for a target click. It is
        /// cleared once the symbol is dropped or a later click hits no symbol.
        /// </summary>
        private bool                            needNewPowerSymbolRepresentation;
        /// <summary>
        /// Set by the mouse-down that selects a symbol, so that the mouse-up of the same click is
        /// skipped instead of placing the symbol.
        /// </summary>
        private bool                            resetMatrices;
        /// <summary>
        /// Gap added on each side of a grid cell; create sets it to 0.06.
        /// </summary>
        private double                          horzMargin;
        /// <summary>
        /// Set by selectRoom when a different room is chosen. showRoom then rebuilds the
        /// installation zones once and clears the flag.
        /// </summary>
        private bool                            roomChanged;
        /// <summary>
        /// World x coordinates of the preview's left edge [0] and right edge [1], written by
        /// showRoom.
        /// </summary>
        private readonly double[]               scaling             = new double[2];
        /// <summary>
        /// Installation zones of the shown room, copied from curType. The mouse-up handler and
        /// placeDoorSwitches test them in list order.
        /// </summary>
        private readonly List<PowerZone>        installationPoints  = new List<PowerZone>();

        #region Designer fields
        /// <summary>
        /// Container for designer components; it is released in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox grpBuildingTree;
        private System.Windows.Forms.GroupBox groupBox1;
        private Torvolio.CyCore.V2D.View2DControl roomPreview;
        private System.Windows.Forms.TabControl tabEquipment;
        private System.Windows.Forms.TabPage tabDefault;
        private System.Windows.Forms.TabPage tabPlus;
        private System.Windows.Forms.TabPage tabAdditional;
        private System.Windows.Forms.GroupBox grpOthers;
        private Torvolio.CyGUI.Controls.NumericEditor numLightsWall;
        private System.Windows.Forms.Label lblLightsWall;
        private System.Windows.Forms.Label lblLuKCount;
        private Torvolio.CyGUI.Controls.NumericEditor numLights;
        private Torvolio.CyGUI.Controls.NumericEditor numRuKCount;
        private System.Windows.Forms.Label lblRuKCount;
        private Torvolio.CyGUI.Controls.NumericEditor numLuKCount;
        private System.Windows.Forms.Label lblLights;
        private System.Windows.Forms.GroupBox grpSockets;
        private System.Windows.Forms.Label lblSockets2;
        private System.Windows.Forms.Label lblSockets3;
        private Torvolio.CyGUI.Controls.NumericEditor numSockets2;
        private Torvolio.CyGUI.Controls.NumericEditor numSockets3;
        private Torvolio.CyGUI.Controls.NumericEditor numFanConnection;
        private System.Windows.Forms.Label label3;
        private Torvolio.CyGUI.Controls.NumericEditor numSocketFreezer;
        private Torvolio.CyGUI.Controls.NumericEditor numCookingHood;
        private System.Windows.Forms.Label lblFan;
        private System.Windows.Forms.Label lblCookingHood;
        private Torvolio.CyGUI.Controls.NumericEditor numSocketsIron;
        private System.Windows.Forms.Label lblSocketsIron;
        private Torvolio.CyGUI.Controls.NumericEditor numSockets;
        private System.Windows.Forms.Label lblSockets;
        private System.Windows.Forms.GroupBox grpPlus;
        private Torvolio.CyGUI.Controls.NumericEditor numPresence;
        private System.Windows.Forms.Label lblPresence;
        private Torvolio.CyGUI.Controls.NumericEditor numMotionDetectors;
        private Torvolio.CyGUI.Controls.NumericEditor numScenes;
        private System.Windows.Forms.Label lblMotionDetectors;
        private System.Windows.Forms.Label lblLock;
        private System.Windows.Forms.Label lblScene;
        private Torvolio.CyGUI.Controls.NumericEditor numLock;
        private Torvolio.CyGUI.Controls.NumericEditor numDimState;
        private System.Windows.Forms.Label lblSwitch;
        private Torvolio.CyGUI.Controls.NumericEditor numDim;
        private Torvolio.CyGUI.Controls.NumericEditor numSwitchP;
        private System.Windows.Forms.Label lblDimState;
        private System.Windows.Forms.Label lblSwitchState;
        private System.Windows.Forms.Label lblDim;
        private Torvolio.CyGUI.Controls.NumericEditor numState;
        private System.Windows.Forms.GroupBox grpSecurity;
        private System.Windows.Forms.Label lblFireAlarm;
        private System.Windows.Forms.Label label24;
        private Torvolio.CyGUI.Controls.NumericEditor numSecurityPresenceTest;
        private System.Windows.Forms.Label lblSecurityPresence;
        private Torvolio.CyGUI.Controls.NumericEditor numSecurityWindowSensor;
        private System.Windows.Forms.Label lblSecurityPresenceTest;
        private Torvolio.CyGUI.Controls.NumericEditor numSecurityMotion;
        private System.Windows.Forms.Label lblSecurityMotion;
        private Torvolio.CyGUI.Controls.NumericEditor numFireAlarm;
        private Torvolio.CyGUI.Controls.NumericEditor numSecurityPresence;
        private System.Windows.Forms.GroupBox grpSunProtection;
        private System.Windows.Forms.Label lblSunProtectionMovement;
        private System.Windows.Forms.Label lblSunProtectionScene;
        private Torvolio.CyGUI.Controls.NumericEditor numSunProtectionSetPos;
        private System.Windows.Forms.Label lblSunProtectionPos;
        private Torvolio.CyGUI.Controls.NumericEditor numSunProtectionScene;
        private System.Windows.Forms.Label lblSunProtectionSetPos;
        private Torvolio.CyGUI.Controls.NumericEditor numSunProtectionLock;
        private System.Windows.Forms.Label lblSunProtectionLock;
        private Torvolio.CyGUI.Controls.NumericEditor numSunProtectionMovement;
        private Torvolio.CyGUI.Controls.NumericEditor numSunProtectionPos;
        private System.Windows.Forms.GroupBox grpClimate;
        private System.Windows.Forms.Label lblTemperatureControl;
        private System.Windows.Forms.Label lblCLimateWindowSensor;
        private Torvolio.CyGUI.Controls.NumericEditor numValveControl;
        private System.Windows.Forms.Label lblCO2Sensor;
        private Torvolio.CyGUI.Controls.NumericEditor numClimateWindowSensor;
        private System.Windows.Forms.Label lblValveControl;
        private Torvolio.CyGUI.Controls.NumericEditor numClimatePresence;
        private System.Windows.Forms.Label lblClimatePresence;
        private Torvolio.CyGUI.Controls.NumericEditor numTemperatureControl;
        private Torvolio.CyGUI.Controls.NumericEditor numCO2Sensor;
        private System.Windows.Forms.GroupBox grpSwitchableSockets;
        private Torvolio.CyGUI.Controls.NumericEditor numSwitchableFreezer;
        private System.Windows.Forms.Label lblSwitchableWarmWater;
        private System.Windows.Forms.Label lblSwitchableDryer;
        private Torvolio.CyGUI.Controls.NumericEditor numSwitchableHeatingDevice;
        private System.Windows.Forms.Label lblSwitchableFreezer;
        private System.Windows.Forms.Label lblSwitchableWashingMachine;
        private Torvolio.CyGUI.Controls.NumericEditor numSwitchableDryer;
        private System.Windows.Forms.Label lblSwitchableHeatingDevice;
        private Torvolio.CyGUI.Controls.NumericEditor numSwitchableDishWasher;
        private System.Windows.Forms.Label lblSwitchableDishWasher;
        private Torvolio.CyGUI.Controls.NumericEditor numSwitchableWarmWater;
        private Torvolio.CyGUI.Controls.NumericEditor numSwitchableWashingMachine;
        private System.Windows.Forms.TabPage tabSettings;
        private System.Windows.Forms.Label label4;
        private Torvolio.CyGUI.Controls.NumericEditor numHeightSockets;
        private System.Windows.Forms.Label lblSwitchHeight;
        private Torvolio.CyGUI.Controls.NumericEditor numHeightSwitchs;
        private System.Windows.Forms.GroupBox Ausstattung;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label lblRoomTypes;
        /// <summary>
        /// Lists the equipment type descriptions in the order of PowerPlan.equipmentTypes, so the
        /// selected index doubles as an index into that list.
        /// </summary>
        private System.Windows.Forms.ComboBox cboTypes;
        /// <summary>
        /// Lists the room presets of the selected type. Its index selects an entry of that type's
        /// Rooms list.
        /// </summary>
        private System.Windows.Forms.ComboBox cboRooms;
        private System.Windows.Forms.GroupBox grpDevices;
        private System.Windows.Forms.Label lblFridgeFreezer;
        private Torvolio.CyGUI.Controls.NumericEditor numFridgeFreezer;
        private System.Windows.Forms.Label lblMicroWave;
        private Torvolio.CyGUI.Controls.NumericEditor numMicroWave;
        private System.Windows.Forms.Label lblCooking;
        private Torvolio.CyGUI.Controls.NumericEditor numElectricCooker;
        private System.Windows.Forms.Label lblOven;
        private Torvolio.CyGUI.Controls.NumericEditor numOven;
        private System.Windows.Forms.Label lblWashingMachine;
        private Torvolio.CyGUI.Controls.NumericEditor numWashingMachine;
        private System.Windows.Forms.Label lblDishwasher;
        private Torvolio.CyGUI.Controls.NumericEditor numDishwasher;
        private System.Windows.Forms.Label lblFreezer;
        private Torvolio.CyGUI.Controls.NumericEditor numFreezer;
        private System.Windows.Forms.Label lblDistanceSwitchDoor;
        private Torvolio.CyGUI.Controls.NumericEditor numDistanceSwitchesDoor;
        private System.Windows.Forms.Label lblDistanceSocketWall;
        private Torvolio.CyGUI.Controls.NumericEditor numDistanceSocketsEdge;
        /// <summary>
        /// Controls whether the shown room gets generated symbols. It mirrors the check state of
        /// the room's tree node in both directions.
        /// </summary>
        private System.Windows.Forms.CheckBox checkBoxCreate;
        /// <summary>
        /// Shows the installation zones in the preview. When checked, placement also snaps to these
        /// zones before it tries walls.
        /// </summary>
        private System.Windows.Forms.CheckBox checkBoxLines;
        private System.Windows.Forms.GroupBox grpRepresentation;
        private Torvolio.CyGUI.Controls.NumericEditor numSwitch;
        private System.Windows.Forms.Label lblSwitch1;
        private Torvolio.CyGUI.Controls.NumericEditor numSwitch3;
        private System.Windows.Forms.Label lblSwitch3;
        private Torvolio.CyGUI.Controls.NumericEditor numSwitch2;
        private System.Windows.Forms.Label lblSwitch2;
        private Torvolio.CyGUI.Controls.NumericEditor numHeightLampWall;
        private System.Windows.Forms.Label lblLampWall;
        private System.Windows.Forms.Button btnSaveTypeAsDefault;
        private System.ComponentModel.BackgroundWorker backgroundWorker1;
        /// <summary>
        /// When checked, each change of checkBoxCreate also adds a switch at every door zone.
        /// </summary>
        private System.Windows.Forms.CheckBox chkAutoHSwitchs;
        private System.Windows.Forms.Panel panel1;
        /// <summary>
        /// When checked, symbol width and height change independently. Otherwise symbolSize_Changed
        /// scales the other size to keep the ratio.
        /// </summary>
        private System.Windows.Forms.CheckBox chkDistortedSize;
        private System.Windows.Forms.Label lblHeight;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label lblSymbolLength;
        private Torvolio.CyGUI.Controls.NumericEditor numSymbolWidth;
        private Torvolio.CyGUI.Controls.NumericEditor numSymbolHeight;
        private Torvolio.CyGUI.Controls.ColorSelection.ColorSelector clrLineColor;
        /// <summary>
        /// Three-level tree filled by PowerPlan.CollectVisibleRooms. Room nodes sit on the third
        /// level with a BRoom in Tag, and their parent nodes carry a BStory.
        /// </summary>
        private System.Windows.Forms.TreeView tree;
        #endregion

        #region ctor

        /// <summary>
        /// Default Ctor
        /// </summary>
        public PowerPlanWizard()
		{
            // Held true through InitializeComponent so that tree events raised while the controls
            // are built are ignored.
            updatingFormControls        = true;
            #region Catch Wheel for ViewMap
            InitializeComponent();
            // Wheel, key and view-map mouse events of the preview go to the handlers below, which
            // pass them on to vm. The mouse-up handler is hooked later, in OnInitDialogPage.
            this.roomPreview.MouseWheel              += roomPreview_MouseWheel;
            this.roomPreview.KeyDown                 += roomPreview_KeyDown;
            this.roomPreview.KeyUp                   += roomPreview_KeyUp;
            this.roomPreview.ViewMap_MouseDown       += roomPreview_ViewMapMouseDown;
            this.roomPreview.ViewMap_MouseMove       += roomPreview_ViewMapMouseMove;
            this.roomPreview.UserInteraction         = true;
            #endregion
            updatingFormControls        = false;
		}
        #endregion

        /// <summary>
        /// Applies a tree check change to the symbols of the rooms below the changed node, then
        /// recomputes the parent check states. Every change the handler makes to node.Checked
        /// raises this event again; the updatingFormControls guard turns those nested calls into
        /// no-ops.
        /// </summary>
        private void tree_AfterCheck(object sender, TreeViewEventArgs e)
        {
            // Changes made by UpdateDialogData also land here, so both guards are tested.
            if (updatingFormControls || updatingDialogData)
                return;
            updatingFormControls = true;
            object tag                  = e.Node.Tag;
            BRoom bRoom                 = tag as BRoom;
            if (bRoom != null)
            {
                // Each room node must have a PowerRoomInfo in data.Rooms; OnInitDialogPage adds
                // one for every room listed in the tree.
                PowerRoomInfo levelInfo = data.Rooms.Find(item => item.RoomGuid == bRoom.ObjectGuid);
                // For the shown room the check box does the work: its CheckedChanged handler
                // regenerates or clears the symbols and redraws the preview.
                if (levelInfo == roomInfo)
                {
                    checkBoxCreate.Checked = e.Node.Checked;
                }
                else
                {
                    // For any other room the symbols are changed directly, without redrawing the
                    // preview.
                    updateRoomSymbols(levelInfo, e.Node.Checked, bRoom);
                }
                // A parent stays checked while at least one child is checked.
                updateParentCheckedState(e.Node.Parent);
            }
            // Checking a story checks or clears every room node beneath it and updates each room's
            // symbols.
            if (e.Node.Tag is BStory)
            {   
                foreach (TreeNode treeNode in e.Node.Nodes)
                {
                    tag                     = treeNode.Tag;
                    BRoom storyRoom         = tag as BRoom;
                    if (storyRoom != null)
                    {
                        PowerRoomInfo storyRoomInfo = data.Rooms.Find(item => item.RoomGuid == storyRoom.ObjectGuid);
                        updateRoomSymbols(storyRoomInfo, e.Node.Checked, storyRoom);
                        if (storyRoomInfo == roomInfo)
                        {
                            // The shown room also has its check box synced so the preview follows.
                            checkBoxCreate.Checked = e.Node.Checked;
                        }
                        treeNode.Checked = e.Node.Checked;
                    }
                }
                updateParentCheckedState(e.Node.Parent);
            }
            // Collects the children to go one level deeper. These are story children of the
            // changed node, or every child when the changed node is itself a story, so checking a
            // top-level node reaches the rooms two levels down.
            List<TreeNode> treeNodes = new List<TreeNode>();
            foreach (TreeNode node in e.Node.Nodes) 
            {
                // Each direct child takes the new check state, whatever its tag.
                node.Checked    = e.Node.Checked;
                if (node.Tag is BStory || e.Node.Tag is BStory)
                    treeNodes.Add(node);
            }
            foreach (TreeNode node in treeNodes)
            {
                foreach (TreeNode nestedNode in node.Nodes)
                {
                    tag         = nestedNode.Tag;
                    BRoom room  = tag as BRoom;
                    if (room != null)
                    {
                        // Rooms two levels below the changed node get their symbols updated and
                        // their nodes set as well.
                        updateRoomSymbols(data.Rooms.Find(item => item.RoomGuid == room.ObjectGuid), e.Node.Checked, room);
                        nestedNode.Checked = e.Node.Checked;
                    }
                }
            }
            // Re-arms the tree handlers only after all nested changes are done.
            updatingFormControls   = false;
        }
        /// <summary>
        /// Brings one room's symbol list in line with a check state. Checking either builds a fresh
        /// list from curType or updates the existing list to curType's counts. Unchecking empties
        /// the list. Either way the room is flagged Changed.
        /// </summary>
        private void updateRoomSymbols(PowerRoomInfo powerRoomInfo, bool check, BRoom bRoom)
        {
            if (check)
            {
                // An empty list means the room never had symbols, so they are created; otherwise
                // the existing ones keep their positions and only their counts are adjusted.
                if (powerRoomInfo.Symbols.Count == 0)
                    powerRoomInfo.Symbols            = curType.CreatePowerSymbols(bRoom, roomPreview.Document);
                else
                    curType.UpdateSymbols(powerRoomInfo.Symbols, bRoom, roomPreview.Document);
                // Keeps the check box of the shown room in step when its symbols are created.
                if (powerRoomInfo == roomInfo)
                    checkBoxCreate.Checked           = true;
            }
            else
            {
                powerRoomInfo.Symbols.Clear();
            }
            // Marked even when nothing changed, such as clearing an already empty list.
            powerRoomInfo.Changed          = true;
        }
        /// <summary>
        /// Sets a node's check state from its children and climbs to the root. The node becomes
        /// checked if any child is checked and unchecked if none is. updatingFormControls is raised
        /// so that the resulting AfterCheck events do nothing.
        /// </summary>
        private void updateParentCheckedState(TreeNode node)
        {
            if (node == null)
                return;
            // Keeps the caller's guard value so that it can be restored afterwards.
            bool flg                    = updatingFormControls;
            updatingFormControls   = true;
            foreach (TreeNode item in node.Nodes)
            { 
                // The first checked child settles the question; the walk continues upward from the
                // parent.
                if (item.Checked)
                {
                    node.Checked = true;
                    if (node.Parent != null)
                        updateParentCheckedState(node.Parent);
                    return;
                }
            }
            // No child is checked, so the node is cleared and its own parent is re-evaluated.
            node.Checked           = false;
            if (node.Parent == null)
                node.Checked       = false;
            else
                updateParentCheckedState(node.Parent);
            updatingFormControls   = flg;
        }

        /// <summary>
        /// First half of click-to-place. A click on a power symbol selects it and arms placement.
        /// While placement is armed, a click on a different symbol switches to it; a click
        /// elsewhere disarms and leaves the selection for the mouse-up handler, which drops the
        /// symbol there. A click on empty space with nothing armed clears the selection.
        /// </summary>
        private void roomPreview_ViewMapMouseDown(object sender, MouseEventArgs e)
        {
            ObjectDetectionArgs objctDetctArgs;
            PowerSymbol powerSymbol;
            // Placement is armed: a previous click picked a symbol.
            if (needNewPowerSymbolRepresentation)
            {
                TypeList typeList             = new TypeList();
                typeList.Add(typeof(PowerSymbol));
                ObjectDetectionArgs  types    = new ObjectDetectionArgs(typeList);
                IBaseObject clickedObject              = vm.ObjectUnderCursor(new Point(e.X, e.Y), types);
                // Picking another symbol needs an existing selection and a symbol under the
                // cursor. resetMatrices makes the matching mouse-up skip placement.
                if ((vm.ViewMan2D.ViewManDoc.SelectedObjects.Count > 0) && (clickedObject != null))
                {
                    vm.ViewMan2D.ViewManDoc.SelectObject(clickedObject as PowerSymbol, true);
                    resetMatrices                   = true;
                    return;
                }
                // Disarming here lets the following mouse-up move the selected symbol to this
                // click.
                needNewPowerSymbolRepresentation    = false;
                return;
            }
            vm.DCtoWC(new Point(e.X, e.Y));
            TypeList symbols                        = new TypeList();
            symbols.Add(typeof(PowerSymbol));
            objctDetctArgs                          = new ObjectDetectionArgs(symbols);
            // Only PowerSymbol objects are hit-tested, so room outlines and zones cannot be
            // picked.
            powerSymbol                             = vm.ObjectUnderCursor(new Point(e.X, e.Y), objctDetctArgs) as PowerSymbol;
            if (powerSymbol != null)
            {
                vm.ViewMan2D.ViewManDoc.SelectObject(powerSymbol, true);
                resetMatrices                       = true;
                // Arms placement for the next click and skips placement on this click's mouse-up.
                needNewPowerSymbolRepresentation    = true;
                return;
            }
            // A click that misses every symbol clears the selection, and the mouse-up then returns
            // early.
            vm.ViewMan2D.ViewManDoc.SelectObjects(new SelectionList(), true);
        }

        /// <summary>
        /// Second half of click-to-place: moves the selected symbol to the released point. Targets
        /// are tried in order: an installation zone (if shown), a free drop (for symbols not
        /// limited to walls), the nearest wall segment within 0.2, and stacking above a
        /// neighbouring symbol. The symbol is then rotated to the wall, pushed half its height off
        /// the wall, pushed sideways off overlapping neighbours, and given new wall bookkeeping.
        /// </summary>
        private void roomPreview_AfterMouseUp(object sender, MouseEventArgs e)
        {
            // Mouse-up of the click that only selected a symbol: consume the flag and keep the
            // selection.
            if (resetMatrices)
            {
                resetMatrices = false;
                return;
            }
            Document document               = vm.ViewMan2D.ViewManDoc;
            if (document.SelectedObjects.Count == 0)
                return;
            // A selection that does not start with a power symbol is dropped.
            if ((document.SelectedObjects.Count > 0) && !(document.SelectedObjects[0] is PowerSymbol))
            {
                document.SelectObjects(new SelectionList(), true);
                roomPreview.Refresh();
            }
            #region Selection must contain a power symbol
            // The selection's first object must be a power symbol; otherwise the selection is
            // cleared and nothing moves.
            PowerSymbol symbol              = null;
            for (int i = 0; i < document.SelectedObjects.Count; i++)
            {
                if (symbol == null)
                {
                    PowerSymbol symbol1     = document.SelectedObjects[i] as PowerSymbol;
                    if (symbol1 != null)
                        symbol              = symbol1;
                }
                if (symbol == null)
                {
                    document.SelectObjects(new SelectionList(), true);
                    return;
                }
            }
            #endregion
            if (document.SelectedObjects.Count > 0)
            {
                PowerSymbol symbol0 = document.SelectedObjects[0] as PowerSymbol;
                if (symbol0 != null)
                {
                    // Other symbols of this room, found by their position inside the contour,
                    // become collision outlines, but only when the moved symbol may snap onto
                    // others. Each outline carries its symbol in Tag.
                    List<PowerSymbol> symbols = 
                        document.FindBaseObjectsByType<PowerSymbol>(false, null, true);
                    List<Poly2> polys = new List<Poly2>();
                    foreach (PowerSymbol symbol1 in symbols)
                    {
                        if (symbol != symbol1 && broom.Contour.IsPointInside(
                            new Vector2(symbol1.Transformation.ExtractTranslate())))
                        {
                            if (symbol0.PowerProps.PlaceSettings.HasFlag(PowerItemPlaceSettings.SnapOnOther))
                            {
                                Poly2 p = symbol1.GetPoly2D(vm.ViewMan2D);
                                p.Tag = symbol1;
                                polys.Add(p);
                            }
                        }
                    }
                    bool wallFound = false;
                    Vector3 point = vm.DCtoWC(new Point(e.X, e.Y));
                    Vector2 position = new Vector2(point);
                    WallSegment refSeg = null;
                    // A release outside the room is ignored for symbols whose settings are exactly
                    // SnapNowhere.
                    if (!broom.Contour.IsPointInside(position) && symbol0.PowerProps.PlaceSettings ==
                        PowerItemPlaceSettings.SnapNowhere)
                        return;
                    Vector3 trans = new Vector3();
                    Vector3 scale = new Vector3();
                    Vector3 rot = new Vector3();
                    Vector3 shear = new Vector3();
                    // Decomposing, undoing the z rotation and decomposing again leaves scale
                    // measured on the unrotated symbol; the final rotation is then applied fresh.
                    Matrix4.Decompose(symbol0.Transformation.Matrix, trans, scale, rot, shear);
                    symbol0.Rotate(scale, Vector3.unitZ, -rot.z, false);
                    Matrix4.Decompose(symbol0.Transformation.Matrix, trans, scale, rot, shear);
                    #region Find and snap to room wall
                    // Largest distance between the released point and a wall segment that still
                    // counts as a snap.
                    double minDist      = 0.2;
                    Vector2 perpPoint   = null;
                    double rotation     = 0.0;
                    if (this.checkBoxLines.Checked)
                    {
                        // The first zone containing the released point wins. Its angle gives the
                        // rotation and its position gives the wall foot point.
                        for (int k = 0; k < installationPoints.Count; k++)
                        {
                            PowerZone item  = installationPoints[k];
                            if (item.Poly.Poly[0].IsPointInside(new Vector2(point), true, true))
                            {
                                rotation    = -item.Angle;
                                perpPoint   = new Vector2(installationPoints[k].Position);
                                Line2 refLine = item.RefLine;
                                if (refLine != (Line2)null)
                                {
                                    // Keeps the distance along the zone's reference line and moves
                                    // the point out from that line by the symbol height. The
                                    // reference line also becomes the wall segment used below.
                                    double distance = refLine.p1.GetDistanceTo(perpPoint);
                                    position        = refLine.CreatePerpendicularPointInDistance(distance, symbol0.Props.Height);
                                    refSeg          = item.RefLine;
                                }
                                else
                                {
                                    // A zone without a reference line places the symbol at the
                                    // zone position. perpPoint is cleared, so the half-height push
                                    // off the wall is skipped.
                                    position = new Vector2(perpPoint - new Vector2(scale));
                                    perpPoint = null;
                                }
                                wallFound = true;
                                break;
                            }
                        }
                    }
                    #region MouseDown outside wall / PowerSymbol
                    // Symbols not limited to walls are dropped at the released point when no zone
                    // matched, so the wall search below never runs for them.
                    if (!symbol0.PowerProps.PlaceSettings.HasFlag(PowerItemPlaceSettings.OnlyOnWall) &&
                            !wallFound)
                    {
                        wallFound = true;
                        position = new Vector2(point - scale);
                    }
                    #endregion
                    #region Find and snap to wall segment
                    // Only symbols flagged OnlyOnWall reach this point without a target. They take
                    // the first wall segment whose foot point lies on the segment and closer than
                    // minDist.
                    if (!wallFound)
                    {
                        foreach (WallSegment wallSegment in wallSegs)
                        {
                            perpPoint = wallSegment.PerpendicularPoint(position);
                            double distance = perpPoint.GetDistanceTo(position);
                            if (distance < minDist && perpPoint.OnLineSegment(wallSegment.p1, wallSegment.p2))
                            {
                                refSeg                      = wallSegment;
                                rotation                    = -wallSegment.Angle;
                                wallFound                   = true;
                                break;
                            }
                        }
                    }
                    #endregion
                    #endregion
                    // The moved symbol's outline, centred on the provisional position, is what the
                    // collision tests below compare against.
                    Poly2 poly21 = symbol0.GetPoly2D(vm.ViewMan2D);
                    poly21.Translate(position - poly21.GetCenter());
                    #region Find and snap to other power symbols
                    bool snappedToSymbol = false;
                    // With no wall or zone found, a symbol that overlaps a wall-mounted neighbour
                    // is stacked on that neighbour's side away from the wall.
                    if (!wallFound)
                    {
                        foreach (Poly2 p in polys)
                        {
                            if (p.IsIntersecting(poly21))
                            {
                                if (p.Tag is PowerSymbol powersymbol)
                                if (powersymbol.WallInfo != null)
                                {
                                    Vector2 pp = new Vector2(powersymbol.Transformation.ExtractTranslate());
                                    // Runs from the neighbour's wall foot point through its
                                    // centre. Extending by half the neighbour's height reaches its
                                    // far edge, which becomes the new foot point. Extending again
                                    // by half the moved symbol's height gives the moved symbol's
                                    // centre.
                                    Line2 l = new Line2(powersymbol.WallInfo.Seg.PerpendicularPoint(pp), pp);
                                    l.Extend(0, powersymbol.V2DObjects.GetBoundingBox().Height / 2);
                                    perpPoint = new Vector2(l.p2);
                                    l.Extend(0, symbol0.V2DObjects.GetBoundingBox().Height / 2);
                                    position = new Vector2(l.p2);
                                    if (symbol0.WallInfo != null)
                                    {
                                        // Before joining the new stack, the symbol leaves its old
                                        // group. Each former neighbour drops its Guid, and
                                        // neighbours stacked above its old index move down by one.
                                        foreach (Guid guid in symbol0.WallInfo.OtherSymbols)
                                        {
                                            var neighbour =
                                                roomInfo.Symbols.Find(item => item.ObjectGuid == guid);
                                            if (neighbour != null)
                                            {
                                                neighbour.WallInfo?.OtherSymbols.Remove(symbol0.ObjectGuid);
                                                if ((neighbour.WallInfo?.Index > 0) &&
                                                    (neighbour.WallInfo?.Index > symbol0.WallInfo.Index))
                                                    neighbour.WallInfo.Index--;
                                            }
                                        }
                                        symbol0.WallInfo.OtherSymbols.Clear();
                                    }
                                    // Registers the symbol directly above the neighbour, at index
                                    // + 1, and takes over the neighbour's wall angle.
                                    powersymbol.ChangeWallInfo(symbol0, PowerSymbolChangeReason.AddVertical,
                                        powersymbol.WallInfo.Index + 1);
                                    rotation                = -powersymbol.WallInfo.Seg.Angle;
                                    wallFound               = true;
                                    snappedToSymbol         = true;
                                }
                            }
                        }
                    }
                    #endregion
                    if (wallFound)
                    {
                        trans = new Vector3();
                        scale = new Vector3();
                        rot = new Vector3();
                        shear = new Vector3();
                        // Rotation is read again and replaced, so the symbol ends up at exactly
                        // the target rotation.
                        Matrix4.Decompose(symbol0.Transformation.Matrix, trans, scale, rot, shear);
                        // The symbol is taken out of the view manager while it is transformed and
                        // reinserted afterwards.
                        document.ViewManRemove(symbol0, false);
                        symbol0.Rotate(scale, Vector3.unitZ, -rot.z + rotation, false);
                        // With a wall foot point known, the centre is set half the symbol height
                        // away from the wall on the room side. Symbols flagged SnapNowhere keep
                        // the computed position.
                        if ((perpPoint != (Vector2)null) && !(symbol0.PowerProps.PlaceSettings.HasFlag
                            (PowerItemPlaceSettings.SnapNowhere)))
                        {
                            Line2 line2         = new Line2(perpPoint, position);
                            // A target outside the room is flipped across the foot point.
                            // Reversing the line before extending makes its end move away from the
                            // outside point, and resetting p1 anchors it at the wall again.
                            if (!broom.Contour.IsPointInside(position))
                            {
                                line2.SwapPoints();
                                line2.Extend(0, symbol0.Props.Height / 2);
                                line2.p1 = perpPoint;
                            }
                            else
                            {
                                // Inside the room the line is stretched or shortened to a length
                                // of |height/2|. Example: foot 0.05 away, height 0.3, gives an
                                // extension of 0.10, for a final length of 0.15.
                                line2.Extend(0,
                                    Util.Abs(symbol0.Props.Height / 2) - line2.Length);
                            }
                            Vector2 v           = new Vector2(0, 0);
                            if (refSeg != (Line2)null)
                            {
                                v.x             = symbol0.OffsetCenter;
                                // Shifts the symbol along the wall direction by -OffsetCenter.
                                v               = refSeg.GetDirection().Normalized() *
                                    -symbol0.OffsetCenter;
                            }
                            position            = line2.p2 - new Vector2(scale) + v;
                        }
                        double offsetAsWallGroup       = 0.0;
                        if ((symbol0.PowerSymbolType == PowerSymbolType.Socket2) ||
                            (symbol0.PowerSymbolType == PowerSymbolType.Socket3) ||
                            (symbol0.PowerSymbolType == PowerSymbolType.Socket4))
                        {
                            symbol0.V2DObjects.GetBoundingBox();
                        }
                        symbol0.Move(new Vector3(position), false);
                        // A stacked symbol already got its wall group from ChangeWallInfo. Any
                        // other placement first leaves its old group and then starts a new one on
                        // refSeg.
                        if (!snappedToSymbol)
                        {
                            if (symbol0.WallInfo != null)
                            {
                                // The loop walks a copy of the Guid list, so changes
                                // ChangeWallInfo makes to OtherSymbols do not disturb it.
                                GuidCollList symbolList = new GuidCollList(symbol0.WallInfo.OtherSymbols);
                                for (int i = 0; i < symbolList.Count; i++)
                                {
                                    Guid symbol1 = symbolList[i];
                                    PowerSymbol powerSymbol =
                                        vm.ViewMan2D.ViewManDoc.FindBaseObjectByGuid(symbol1) as
                                            PowerSymbol;
                                    if (powerSymbol != null)
                                        powerSymbol.ChangeWallInfo(symbol0, PowerSymbolChangeReason.Delete,
                                            symbol0.WallInfo.Index);
                                }
                            }
                            // Pushes the symbol along the wall until it clears each overlapping
                            // neighbour. The required gap between the two wall foot points is half
                            // of both widths. Example: widths 0.3 and 0.2 need 0.25; feet 0.10
                            // apart give dst 0.15, so the symbol moves 0.15 further along the
                            // wall.
                            for (int i = 0; i < polys.Count; i++)
                            {
                                Poly2 current = polys[i];
                                if (current.IsIntersecting(poly21))
                                    if (refSeg != (Line2)null)
                                    {
                                        Vector2 currentFoot = refSeg.PerpendicularPoint(current.GetCenter());
                                        Vector2 symbolFoot = refSeg.PerpendicularPoint(poly21.GetCenter());
                                        Line2 line2 = new Line2(currentFoot, symbolFoot);
                                        if (current.Tag is PowerSymbol powerSymbol1)
                                        {
                                            var am = symbol0.V2DObjects.GetBoundingBox().Width;
                                            var dst = powerSymbol1.V2DObjects.GetBoundingBox().Width / 2 + am / 2;
                                            dst -= line2.Length;
                                            if (dst > 0)
                                            {
                                                line2.Extend(0, dst);
                                                // The moved outline follows the symbol so that later
                                                // neighbours in the loop are tested against the new
                                                // spot.
                                                symbol0.Move(new Vector3(line2.p2 - symbolFoot), false);
                                                poly21.Translate(line2.p2 - symbolFoot);
                                                powerSymbol1.ChangeWallInfo(symbol0, PowerSymbolChangeReason.AddHorizontal, -1);
                                            }
                                        }
                                    }
                            }
                            
                            if (refSeg != (Line2)null)
                            {
                                // A symbol placed on a wall starts a new group at index 0, with
                                // the height taken from the z of its fixed position.
                                symbol0.WallInfo            = 
                                    new PowerSymbolWallInfo(refSeg, symbol0.PowerProps.FixedPosition.z);
                                symbol0.WallInfo.Index      = 0;
                                symbol0.WallInfo.OffsetAsWallGroup = offsetAsWallGroup;
                            }
                        }
                        // A symbol placed for the first time leaves the grid. showRoom then
                        // rebuilds the grid with fewer cells.
                        bool firstPlacement = !symbol0.IsPlaced;
                        symbol0.IsPlaced = true;
                        roomInfo.Changed = true;
                        document.ViewManInsert(symbol0, false);
                        document.SelectObjects(new SelectionList(), true);
                        if (firstPlacement)
                            showRoom(broom);
                        // Disarms placement, so the next click must pick a symbol again.
                        needNewPowerSymbolRepresentation = false;
                    }
                }
            }
        }
        /// <summary>
        /// Delete removes the selected power symbols from the room, lowers the stored count of
        /// their type by one each and refreshes the editors so the counts match. Every other key
        /// except Home goes to the view map.
        /// </summary>
        private void roomPreview_KeyUp(object sender, KeyEventArgs e)
        {
            if (e.KeyData == Keys.Delete)
            {
                if (roomPreview.Document.SelectedObjects.Count > 0)
                {
                    roomInfo.Changed     = true;
                    foreach (IBaseObject item in roomPreview.Document.SelectedObjects)
                    {
                        PowerSymbol powerSymbol          = item as PowerSymbol;
                        if (powerSymbol != null)
                        {
                            // The symbol is removed from the room list and its type count lowered
                            // before the document deletes the objects.
                            roomInfo.Symbols.Remove(powerSymbol);
                            curType.ChangeItemCount(powerSymbol.PowerSymbolType, -1);
                        }
                    }
                }
                roomPreview.Document.DeleteSelectedObjects();
                // Re-reads curType into the editors so that they show the lowered counts.
                UpdateDialogData(false);
            }
            else if (e.KeyCode != Keys.Home)
            {
                vm.ProcessDialogKey(e.KeyData);
            }
            // The view is updated once per object still selected.
            foreach (IBaseObject item in roomPreview.Document.SelectedObjects)
            {
                vm.UpdateView(ViewUpdateReason.ViewMapClipChanged, vm);
            }
        }
        private void roomPreview_KeyDown(object sender, KeyEventArgs e)
        {
            // Key presses go straight to the view map.
            vm.OnKeyDown(sender, e);
        }
        private void roomPreview_ViewMapMouseMove(object sender, MouseEventArgs e)
        {
            // Nothing is done before a room outline exists.
            if (mouseDown || poly2 == null)
                return;
            if (vm != null)
            {
                vm.OnMouseMove(sender, e);
                Vector2 cursorPosition = new Vector2(vm.DCtoWC(new Point(e.X, e.Y)));
                foreach (Vector2 vertex in poly2.Points)
                {
                    vertex.GetDistanceTo(cursorPosition);
                }
            }
        }
        private void roomPreview_MouseWheel(object sender, MouseEventArgs e)
        {
            // Zooming is handled by the view map, after which the view is told that its clip
            // changed.
            vm.OnMouseWheel(sender, e);
            vm.UpdateView(ViewUpdateReason.ClipChanged, vm);
        }
        /// <summary>
        /// Builds the preview data of one room and appends it to data.Rooms. The room contour is
        /// drawn light grey on top of a dark grey band. The band comes from GetInnerRoomEdges when
        /// that polygon is valid, and otherwise from the contour inflated by 0.2. Power symbols on
        /// the story's power-symbol foils that reference the room are added as new PowerSymbol
        /// objects built from them. A null room is ignored.
        /// </summary>
        private void addRoomInfo(BRoom room)
        {
            if (room == null)
                return;
            V2DObjectList v2DObjects    = new V2DObjectList();
            FillProperties fill         = new HatchFillProperties
            {
                FillStyle               = FillStyle.Solid,
                FillColor               = Color.LightGray
            };
            V2DPolygon poly             = new V2DPolygon(room.Contour, fill, LineProperties.Default, 
                V2DObjectBehaviorFlags.DrawAsNestedObject);
            Poly2 poly2                 = new Poly2(room.Contour);
            poly2.Inflate(0.2);
            FillProperties fill2        = new HatchFillProperties
            {
                FillStyle               = FillStyle.Solid,
                FillColor               = Color.DarkGray
            };
            // An empty result (fewer than three wall faces found) is not valid, so the inflated
            // contour is drawn instead.
            Poly2 poly3                 = GetInnerRoomEdges(room);
            V2DPolygon polygon          = new V2DPolygon(poly3.IsValid ? poly3 : poly2, fill2, LineProperties.Default, 
                V2DObjectBehaviorFlags.DrawAsNestedObject);
            // Neither polygon is selectable, so clicks in the preview can only pick power symbols.
            polygon.Selectable = false;
            // The dark band is added first and the room fill after it.
            v2DObjects.Add(polygon);
            poly.Selectable = false;
            v2DObjects.Add(poly);
            PowerRoomInfo powerRoomInfo = new PowerRoomInfo(room, new V2DObjectList(v2DObjects));
            foreach (IBaseObject bfoil in room.Story.Foils.BaseObjectList)
            {
                BFoilPowerSymbols foilPowerSymbol = bfoil as BFoilPowerSymbols;
                if (foilPowerSymbol != null)
                {
                    foreach (IBaseObject item in foilPowerSymbol.BaseObjectList)
                    {
                        PowerSymbol powerSymbol     = item as PowerSymbol;
                        if (powerSymbol != null)
                        {
                            // Only symbols whose referenced Guids include this room are taken
                            // over.
                            if (powerSymbol.ReferencedGuids.Contains(room.ObjectGuid))
                            {
                                PowerSymbol symbol  = new PowerSymbol(powerSymbol);
                                powerRoomInfo.Symbols.Add(symbol);
                            }
                        }
                    }
                }
            }
            data.Rooms.Add(powerRoomInfo);
        }
        /// <summary>
        /// Shows the room whose tree node was selected. Only nodes whose parent carries a BStory
        /// count as rooms. The installation zones of the previous room are cleared, and the editors
        /// are refreshed from the new curType.
        /// </summary>
        private void tree_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (!updatingFormControls)
            {
                if (e.Node?.Parent?.Tag is BStory)
                {
                    installationPoints?.Clear();
                    // First selection: showRoom does the room switch itself.
                    if (roomInfo == null)
                    {
                        showRoom(e.Node.Tag as BRoom);
                        checkBoxCreate.Checked  = roomInfo.Create;
                    }
                    else
                    {
                        // The room is switched and the combo boxes synced before the check box is
                        // set, because showRoom reads checkBoxCreate.Checked to decide whether to
                        // lay out the grid.
                        selectRoom(e.Node.Tag as BRoom);
                        updatePowerEquipment();
                        // Changing the check box can raise checkBoxCreate_CheckedChanged, which
                        // regenerates or clears the room's symbols.
                        checkBoxCreate.Checked  = roomInfo.Create;
                        showRoom(e.Node.Tag as BRoom);
                    }
                    UpdateDialogData(false);
                }
            }
        }
        /// <summary>
        /// Rebuilds the preview for a room. Steps: switch state to the room, draw its
        /// representation, lay out unplaced symbols in a grid if creation is on, insert the
        /// symbols, rebuild the installation zones if the room changed, and show them if
        /// suggestions are on. View managers stay disabled in between so updates accumulate into
        /// one redraw.
        /// </summary>
        private void showRoom(BRoom room)
        {
            selectRoom(room);
            updatePowerEquipment();
            roomPreview.ClearView();
            roomPreview.DisableUpdate();
            roomPreview.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
            var symbolObjects                       = new V2DObjectList();
            // This early return leaves the updates that were disabled just above still off.
            if (roomInfo == null)
                return;
            foreach (V2DObject v in this.roomInfo.Representation)
            {
                v.Selectable                        = false;
            }
            roomPreview.Add(roomInfo.Representation, true, false);
            // Records the world x of the preview's left and right edges at the current zoom.
            Vector2 leftEdge                         = 
                new Vector2(vm.DCtoWC(new Point(0, 0)));
            Vector2 rightEdge                         = new Vector2(vm.DCtoWC(new Point(
                roomPreview.Size.Width, 0)));
            scaling[0]                              = leftEdge.x;
            scaling[1]                              = rightEdge.x;
            // create must run before createSymbolGrid, because it sets rows, cols and
            // symbolDimForRoom, which the grid drawing reads.
            if (checkBoxCreate.Checked)
            {
                create();
                symbolObjects                       = createSymbolGrid();
                roomPreview.Add(symbolObjects, false, false);
            }
            bbox                                    = symbolObjects.GetBoundingBox();
            roomPreview.Add(roomInfo.Representation, true, false);
            roomPreview.EnableUpdate(false);
            roomPreview.ZoomAll();
            roomPreview.Refresh();
            BaseObjectCollList symbolList           = new BaseObjectCollList(roomInfo.Symbols.ToArray());
            // Symbols go onto the document's internal foil with no undo record, and each is bound
            // to the preview document.
            roomPreview.Document.Insert(symbolList, roomPreview.Document.FoilInternal, Document.UndoMode.None);
            foreach (IBaseObject item in symbolList)
            {
                ((BaseObject)item).Document         = roomPreview.Document;
            }
            roomPreview.ZoomAll();
            // Zone size is the world length of 8 device pixels at the current zoom, so zones keep
            // the same size on screen.
            if (roomChanged)
            {
                Vector3 origin                      = vm.DCtoWC(new Point(0, 0));
                Vector3 offset                      = vm.DCtoWC(new Point(0, 8));
                curType.CreateInstallationPoints(broom, origin.GetDistanceTo(offset), placementSettingsChanged);
                createInstallationPointSymbol();
            }
            if (checkBoxLines.Checked)
                roomPreview.Insert(bsmbl);
            // Cleared here, so later redraws of the same room reuse the existing zones.
            roomChanged                             = false;
            roomPreview.Document.EnableAllViewMans(true);
            roomPreview.EnableUpdate(false);
            roomPreview.Refresh();
        }
        /// <summary>
        /// Selects curType's room name in cboRooms and its RoomKey2 text in cboTypes. Each handler
        /// is detached around the change, so the combos do not run equipmentType_Changed. A value
        /// with no matching entry leaves that combo unchanged.
        /// </summary>
        private void updatePowerEquipment()
        {
            foreach (object item in this.cboRooms.Items)
            {
                string text = item.ToString();
                if (text == curType.RoomName)
                {
                    this.cboRooms.SelectedIndexChanged  -= cboRooms_SelectedIndexChanged;
                    this.cboRooms.SelectedIndex         = this.cboRooms.Items.IndexOf(text);
                    this.cboRooms.SelectedIndexChanged  += cboRooms_SelectedIndexChanged;
                    break;
                }
            }
            foreach (object item in this.cboTypes.Items)
            {
                string text = item.ToString();
                if (text == curType.RoomKey2)
                {
                    this.cboTypes.SelectedIndexChanged  -= cboTypes_SelectedIndexChanged;
                    this.cboTypes.SelectedIndex         = this.cboTypes.Items.IndexOf(text);
                    this.cboTypes.SelectedIndexChanged  += cboTypes_SelectedIndexChanged;
                    break;
                }
            }
        }
        /// <summary>
        /// Makes a room current. It flags roomChanged, resets the grid size, loads the walls and
        /// outline, finds the room's PowerRoomInfo, and points curType at that room's equipment.
        /// Missing symbol properties are created from the data's common settings.
        /// </summary>
        private void selectRoom(BRoom room)
        {
            if (broom != room)
                roomChanged                             = true;
            broom                                       = room;
            rows                                        = 0;
            cols                                        = 0;
            wallSegs                                    = broom.GetWallSegments();
            poly2                                       = room.Contour;
            roomInfo                                    = data.Rooms.Find(item => item.RoomGuid == broom.ObjectGuid);
            curType                                     = roomInfo.PowerEquipment;
            if (curType.PowerSymbolProps == null)
                curType.PowerSymbolProps                = new PowerSymbolProperties(data.CommonSymbolProps);
        }
        /// <summary>
        /// Copies curType's zones into installationPoints and wraps their outlines in the bsmbl
        /// symbol. The zones get drawing priority 120 and the symbol 400.
        /// </summary>
        private void createInstallationPointSymbol()
        {
            installationPoints.Clear();
            foreach (PowerZone zone in curType.InstallationPoints)
            {
                zone.Poly.DrawingPriority               = 120;
                installationPoints.Add(zone);
            }
            V2DObjectList polys                         = new V2DObjectList();
            foreach (PowerZone zone in installationPoints)
            {
                polys.Add(zone.Poly);
            }
            bsmbl                                       = new BSymbol(roomPreview.Document, polys, "InstallationPoints.cys", null);
            bsmbl.DrawingPriority                       = 400;
        }

        /// <summary>
        /// Draws the layout grid for unplaced symbols above the room. The background rectangle
        /// starts at the room's left edge and top edge, is cols cell pitches wide and rows pitches
        /// tall, and is split by rows-1 horizontal and cols vertical lines. Example: a 0.3 x 0.3
        /// symbol with margin 0.06 gives a pitch of 0.42; two rows and three columns give a 1.26 x
        /// 0.84 box.
        /// </summary>
        private V2DObjectList createSymbolGrid()
        {
            V2DBoundingBox boundingBox                  = roomInfo?.Representation.GetBoundingBox();
            double rowPitch                                  = symbolDimForRoom.y + horzMargin * 2.0;
            double columnPitch                                 = symbolDimForRoom.x + horzMargin * 2.0;
            // The grid grows upward from the top edge of the room's representation.
            double gridBottom                                = boundingBox.max.y;
            double y                                   = boundingBox.max.y + rowPitch * (double)rows;
            double x                                   = boundingBox.min.x + columnPitch * (double)cols;
            Poly2 poly2                                 = new Poly2();
            poly2.Points.Add(new Vector2(boundingBox.min.x, gridBottom));
            poly2.Points.Add(new Vector2(x, gridBottom));
            poly2.Points.Add(new Vector2(x, y));
            poly2.Points.Add(new Vector2(boundingBox.min.x, y));
            poly2.Closed                                = true;
            FillProperties fill                         = new HatchFillProperties
            {
                FillStyle                               = FillStyle.Solid,
                FillColor                               = Color.AliceBlue
            };
            V2DPolygon item                             = new V2DPolygon(poly2, fill, LineProperties.Default, 
                V2DObjectBehaviorFlags.DrawAsNestedObject);
            V2DObjectList v2DObjectList = new V2DObjectList();
            v2DObjectList.Add(item);
            Line2 line  = new Line2(new Vector2(boundingBox.min.x, y), new Vector2(x, y));
            // The first horizontal line is the grid's top edge and is not drawn. Each later pass
            // moves it down one row pitch and draws a copy.
            for (int i = 0; i < rows; i++)
            {
                if(i > 0)
                {
                    line.Translate(0.0, -(symbolDimForRoom.y + 2.0 * horzMargin));
                    Line2 line2 = new Line2(line);
                    v2DObjectList.Add(new V2DLine(line2, LineProperties.Default, V2DObjectBehaviorFlags.DrawAsNestedObject));
                }
            }
            for (int j = 0; j < cols; j++)
            {
                // Each vertical divider sits at a column's right edge, from the top of the grid
                // down to the room's top edge.
                double dividerX         = boundingBox.min.x + columnPitch * (double)(j + 1);
                Line2 line3         = new Line2(new Vector2(dividerX, y), new Vector2(dividerX, y - (double)rows * rowPitch));
                v2DObjectList.Add(new V2DLine(line3, LineProperties.Default, V2DObjectBehaviorFlags.DrawAsNestedObject));
            }
            return v2DObjectList;
        }

        /// <summary>
        /// Builds a polygon from the opposite faces of the walls around a room. Each contour edge
        /// is matched to a parallel room wall segment that starts at or on that edge. The owner
        /// wall's side of the other face location is merged into one line, and consecutive lines
        /// are intersected to give the corners. Fewer than three matched walls leave the polygon
        /// empty.
        /// </summary>
        private Poly2 GetInnerRoomEdges(BRoom room)
        {
            Poly2 poly2 = new Poly2();
            Line2 edge = room.Contour.GetEdge(0);
            WallSegmentList walls   = room.GetWallSegments();
            List<Line2> lines = new List<Line2>();
            for (int i = 0; i < room.Contour.EdgeCount; i++)
            {
                edge            = room.Contour.GetEdge(i);
                int index       = 0;
                WallSegment seg = null;
                while (index < walls.Count)
                {
                    Line2 line = new Line2(walls[index]);
                    // Both directions are brought to the same sign before the parallel test, so a
                    // segment stored in the reverse direction still matches.
                    if ((line.GetDirection().IsNegative() && !edge.GetDirection().IsNegative()) ||
                        (edge.GetDirection().IsNegative() && !line.GetDirection().IsNegative()))
                        line.SwapPoints();
                    if (line.GetDirection(true).NearEqual(edge.GetDirection(true)))
                    {
                        WallSegment wallSegment = walls[index];
                        Vector2 p1              = wallSegment.p1;
                        // The segment must start at the edge's start point or on the edge itself.
                        if (p1.NearEqual(edge.p1) || p1.OnLineSegment(edge.p1, edge.p2, true))
                        {
                            seg = walls[index];
                            break;
                        }
                    }
                    index++;
                }
                if (seg != (Line2)null)
                {
                    foreach (WallSide wallSide in seg.WallSide.Owner.WallSides)
                    {
                        WallSide inner    = null;
                        // Pairs outer with inner and inner with outer, so the opposite face of the
                        // matched wall is chosen.
                        if ((seg.WallSide.Location == WallFaceLocation.Outer && wallSide.Location == WallFaceLocation.Inner) 
                            || (seg.WallSide.Location == WallFaceLocation.Inner && wallSide.Location == WallFaceLocation.Outer))
                        {
                            inner = wallSide;
                        }
                        if(inner != null && inner.Segments.Count > 0)
                        {
                            Line2 line = new Line2(inner.Segments[0]);
                            if (inner.Segments.Count > 1)
                            {
                                Line2List line2List = new Line2List();
                                for (int index1 = 1; index1 < inner.Segments.Count; index1++)
                                    line2List.Add(inner.Segments[index1]);
                                // A face split into several segments is merged into one line so
                                // that it yields a single corner pair.
                                line.Merge(line2List, true);
                            }
                            lines.Add(line);
                            break;
                        }
                    }
                }
            }
            // Lines are closed cyclically: the last one pairs with the first.
            if (lines.Count > 2)
            {
                for (int i = 0; i < lines.Count; i++)
                {
                    Line2 line1 = lines[i];
                    Line2 line2 = i < lines.Count - 1 ? lines[i + 1] : lines[0];
                    Vector2 v = new Vector2();
                    Line2 line3 = new Line2(line1);
                    if (line3.GetDirection().IsNegative())
                        line3.SwapPoints();
                    Line2 line4 = new Line2(line2);
                    if (line4.GetDirection().IsNegative())
                        line4.SwapPoints();                    
                    // Parallel neighbours have no intersection. The pair of endpoints closest to
                    // each other (among the four combinations) is added instead, and the loop
                    // continues without intersecting.
                    if (line4.GetDirection(true).NearEqual(line3.GetDirection(true), 0.01))
                    {
                        List<double> source = new List<double>()
                             {
                                  line4.p1.GetDistanceTo(line3.p1),
                                  line4.p2.GetDistanceTo(line3.p1),
                                  line4.p1.GetDistanceTo(line3.p2),
                                  line4.p2.GetDistanceTo(line3.p2)
                             };
                        int index = source.IndexOf(source.Min());
                        switch (index)
                        {
                            case 0:
                                poly2.Points.Add(line3.p1);
                                poly2.Points.Add(line4.p1);
                                continue;
                            case 1:
                                poly2.Points.Add(line3.p1);
                                poly2.Points.Add(line4.p2);
                                continue;
                            case 2:
                                poly2.Points.Add(line3.p2);
                                poly2.Points.Add(line4.p1);
                                continue;
                            case 3:
                                poly2.Points.Add(line3.p2);
                                poly2.Points.Add(line4.p2);
                                continue;
                            default:
                                continue;
                        }
                    }                    
                    // Otherwise the corner is where the two face lines intersect.
                    line1.IntersectLine(line2, v);
                    poly2.Points.Add(v);
                }
            }
            poly2.Closed = true;
            // a room with fewer than three wall faces keeps the empty polygon (the caller's fallback)
            if (poly2.PointCount > 2)
            {
                poly2.RemoveDuplicates();
                poly2.RemoveUnnecessaryPoints();
            }
            return poly2;
        }

        /// <summary>
        /// Copies values in one direction between curType and the editors. With true, the editors
        /// are written into curType. With false, curType is shown in the editors, the check box and
        /// the selected tree node. Nested calls return None. The width editor is enabled only while
        /// distorted sizes are allowed.
        /// </summary>
        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            if (updatingDialogData)
                return UpdateDialogDataResult.None;
            if (data == null)
                return UpdateDialogDataResult.Failed;
            // Kept true while control values are set, so their change handlers return instead of
            // reacting.
            updatingDialogData         = true;
            UpdateDialogDataResult any;
            if (updateDialogData)
            {
                // Editor values are cast to int, so any fractional part is dropped.
                curType.Lamp                        = (int)numLights.Value;
                curType.LampWall                    = (int)numLightsWall.Value;
                curType.LUK                         = (int)numLuKCount.Value;
                curType.SocketIroningStation        = (int)numSocketsIron.Value;
                curType.RuK                         = (int)numRuKCount.Value;
                curType.CoolingDevice               = (int)numSocketFreezer.Value;
                curType.SocketCookingHood           = (int)numCookingHood.Value;
                curType.SocketFan                   = (int)numFanConnection.Value;
                curType.Dim                         = (int)numDim.Value;
                curType.DimState                    = (int)numDimState.Value;
                curType.Scenes                      = (int)numScenes.Value;
                curType.MotionDetectors             = (int)numMotionDetectors.Value;
                curType.Presence                    = (int)numPresence.Value;
                curType.Lock                        = (int)numLock.Value;
                curType.SwitchableHeatingDevice     = (int)numSwitchableHeatingDevice.Value;
                curType.SwitchableWarmWater         = (int)numSwitchableWarmWater.Value;
                curType.SwitchableWashingMachine    = (int)numSwitchableWashingMachine.Value;
                curType.SwitchableDishWasher        = (int)numSwitchableDishWasher.Value;
                curType.SwitchableDryer             = (int)numSwitchableDryer.Value;
                curType.SwitchableFreezer           = (int)numSwitchableFreezer.Value;
                curType.SunProtectionMovement       = (int)numSunProtectionMovement.Value;
                curType.SunProtectionSetPos         = (int)numSunProtectionSetPos.Value;
                curType.SunProtectionPos            = (int)numSunProtectionPos.Value;
                curType.SunProtectionLock           = (int)numSunProtectionLock.Value;
                curType.SunProtectionScene          = (int)numSunProtectionScene.Value;
                curType.TemperatureControl          = (int)numTemperatureControl.Value;
                curType.ValveControl                = (int)numValveControl.Value;
                curType.CO2Sensor                   = (int)numCO2Sensor.Value;
                curType.ClimateWindowSensor         = (int)numClimateWindowSensor.Value;
                curType.Socket3                     = (int)numSockets3.Value;
                curType.Socket2                     = (int)numSockets2.Value;
                curType.Socket1                     = (int)numSockets.Value;
                curType.Switch                      = (int)numSwitch.Value;
                curType.Switch2                     = (int)numSwitch2.Value;
                curType.Switch3                     = (int)numSwitch3.Value;
                curType.ClimatePresence             = (int)numClimatePresence.Value;
                curType.FireAlarm                   = (int)numFireAlarm.Value;
                curType.SecurityPresenceTest        = (int)numSecurityPresenceTest.Value;
                curType.SecurityPresence            = (int)numSecurityPresence.Value;
                curType.SecurityMotion              = (int)numSecurityMotion.Value;
                curType.Oven                        = (int)numOven.Value;
                curType.ElectricCooker              = (int)numElectricCooker.Value;
                curType.Microwave                   = (int)numMicroWave.Value;
                curType.Dishwasher                  = (int)numDishwasher.Value;
                curType.WashingMachine              = (int)numWashingMachine.Value;
                curType.Freezer                     = (int)numFreezer.Value;
                curType.FridgeFreezer               = (int)numFridgeFreezer.Value;
                curType.SecurityWindowSensor        = (int)numSecurityWindowSensor.Value;
                // Computed before the new values are stored: any difference above 0.00001 in the
                // four placement measures counts as a change.
                placementSettingsChanged            = 
                    Math.Abs(curType.DistanceSwitchesDoor - numDistanceSwitchesDoor.Value) > 0.00001 ||
                    Math.Abs(curType.DistanceSocketsEdge - numDistanceSocketsEdge.Value) > 0.00001 ||
                    Math.Abs(curType.HeightSockets - numHeightSockets.Value) > 0.00001 ||
                    Math.Abs(curType.HeightSwitches - numHeightSwitchs.Value) > 0.00001;
                curType.DistanceSwitchesDoor        = numDistanceSwitchesDoor.Value;
                curType.DistanceSocketsEdge         = numDistanceSocketsEdge.Value;
                curType.HeightSockets               = numHeightSockets.Value;
                curType.HeightSwitches              = numHeightSwitchs.Value;
                curType.HeightLampWall              = numHeightLampWall.Value;
                curType.PowerSymbolProps.Width      = numSymbolWidth.Value;
                curType.PowerSymbolProps.Height     = numSymbolHeight.Value;
                // Adds the current room to data.Rooms when creation is on and its Guid is not
                // listed yet.
                var roominfo                        = data.Rooms.Find(item =>
                    item.RoomGuid == broom?.ObjectGuid);
                if (checkBoxCreate.Checked && roominfo == null)
                    data.Rooms.Add(roomInfo);
                // The check box means distorted sizes are allowed, so aspect ratio is kept when it
                // is unchecked.
                curType.PowerSymbolProps.KeepAspectRatio    = !chkDistortedSize.Checked;
                curType.LineColor                           = clrLineColor.Color;
                any                                         = UpdateDialogDataResult.Successful;
            }
            else
            {
                numLights.Value                             = curType.Lamp;
                numLightsWall.Value                         = curType.LampWall;
                numLuKCount.Value                           = curType.LUK;
                numSocketsIron.Value                        = curType.SocketIroningStation;
                numRuKCount.Value                           = curType.RuK;
                numSocketFreezer.Value                      = curType.CoolingDevice;
                numCookingHood.Value                        = curType.SocketCookingHood;
                numFanConnection.Value                      = curType.SocketFan;
                numDim.Value                                = curType.Dim;
                numDimState.Value                           = curType.DimState;
                numScenes.Value                             = curType.Scenes;
                numMotionDetectors.Value                    = curType.MotionDetectors;
                numPresence.Value                           = curType.Presence;
                numLock.Value                               = curType.Lock;
                numSwitchableHeatingDevice.Value            = curType.SwitchableHeatingDevice;
                numSwitchableWarmWater.Value                = curType.SwitchableWarmWater;
                numSwitchableWashingMachine.Value           = curType.SwitchableWashingMachine;
                numSwitchableDishWasher.Value               = curType.SwitchableDishWasher;
                numSwitchableDryer.Value                    = curType.SwitchableDryer;
                numSwitchableFreezer.Value                  = curType.SwitchableFreezer;
                numSunProtectionMovement.Value              = curType.SunProtectionMovement;
                numSunProtectionSetPos.Value                = curType.SunProtectionSetPos;
                numSunProtectionPos.Value                   = curType.SunProtectionPos;
                numSunProtectionLock.Value                  = curType.SunProtectionLock;
                numSunProtectionScene.Value                 = curType.SunProtectionScene;
                numTemperatureControl.Value                 = curType.TemperatureControl;
                numValveControl.Value                       = curType.ValveControl;
                numCO2Sensor.Value                          = curType.CO2Sensor;
                numClimateWindowSensor.Value                = curType.ClimateWindowSensor;
                numSockets3.Value                           = curType.Socket3;
                numSockets2.Value                           = curType.Socket2;
                numSockets.Value                            = curType.Socket1;
                numSwitch3.Value                            = curType.Switch3;
                numSwitch2.Value                            = curType.Switch2;
                numSwitch.Value                             = curType.Switch;
                numClimatePresence.Value                    = curType.ClimatePresence;
                numFireAlarm.Value                          = curType.FireAlarm;
                numSecurityPresenceTest.Value               = curType.SecurityPresenceTest;
                numSecurityPresence.Value                   = curType.SecurityPresence;
                numSecurityMotion.Value                     = curType.SecurityMotion;
                numSecurityWindowSensor.Value               = curType.SecurityWindowSensor;
                numDistanceSwitchesDoor.Value               = curType.DistanceSwitchesDoor;
                numDistanceSocketsEdge.Value                = curType.DistanceSocketsEdge;
                numHeightSockets.Value                      = curType.HeightSockets;
                numHeightSwitchs.Value                      = curType.HeightSwitches;
                clrLineColor.Color                          = curType.LineColor;
                // A room without info shows as not created.
                checkBoxCreate.Checked                      = roomInfo?.Create ?? false;
                // Raises tree_AfterCheck, which returns because updatingDialogData is set.
                if (tree.SelectedNode != null)
                    tree.SelectedNode.Checked               = roomInfo?.Create ?? false;
                numOven.Value                               = curType.Oven;
                numElectricCooker.Value                     = curType.ElectricCooker;
                numMicroWave.Value                          = curType.Microwave;
                numDishwasher.Value                         = curType.Dishwasher;
                numWashingMachine.Value                     = curType.WashingMachine;
                numFreezer.Value                            = curType.Freezer;
                numFridgeFreezer.Value                      = curType.FridgeFreezer;
                numHeightLampWall.Value                     = curType.HeightLampWall;
                numSymbolWidth.Value                        = curType.PowerSymbolProps.Width;
                numSymbolHeight.Value                       = curType.PowerSymbolProps.Height;
                chkDistortedSize.Checked                    = !curType.PowerSymbolProps.KeepAspectRatio;
                any             = UpdateDialogDataResult.DialogUpdated;
            }
            // Width is editable only with distorted sizes; otherwise it follows the height through
            // symbolSize_Changed.
            numSymbolWidth.Enabled = chkDistortedSize.Checked;
            updatingDialogData         = false;
            return any;
        }
        /// <summary>
        /// Fills the page from the wizard data. It finds a top view (the active view manager, or
        /// otherwise the last top view of the active document) and fills the tree with its rooms.
        /// Floors, room texts and openings it draws supply room previews. The type combo is filled,
        /// the first room is selected and two tabs are hidden. updatingDialogData stays true
        /// throughout, so the handlers run by these changes do nothing.
        /// </summary>
        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            tree.CheckBoxes = true;
            updatingDialogData = true;
            data = Data as PowerPlanProperties;
            if(data != null)
            {
                ViewManTopView viewManTopView = Torvolio.CyCore.Application.ActiveViewMan as ViewManTopView;
                if (viewManTopView == null)
                {
                    foreach (ViewMan viewMan in Torvolio.CyCore.Application.ActiveDocument.ViewManContainer)
                    {
                        if (viewMan is ViewManTopView)
                            viewManTopView = viewMan as ViewManTopView;
                    }
                }
                if (viewManTopView != null)
                {
                    // Fills the tree with the rooms visible in the top view.
                    PowerPlan.CollectVisibleRooms(viewManTopView, tree);
                    foreach (BaseObjectV2DObjectListPair entry in viewManTopView.ObjectV2DDictionary)
                    {
                        // Objects on foils the view excludes are skipped.
                        if (!viewManTopView.ViewVisibilities.ExcludedFoils.Contains(entry.Key.Foil))
                        {
                            BaseFloor baseFloor = entry.Key as BaseFloor;
                            if (baseFloor != null)
                            {
                                // A floor only makes sure that its room has preview data.
                                if (data.Rooms.Find(item => item.RoomGuid == baseFloor.Room.ObjectGuid) == null)
                                    addRoomInfo(baseFloor.Room);
                            }
                            else
                            {
                                BRoomText broomText = entry.Key as BRoomText;
                                if (broomText != null)
                                {
                                    if (data.Rooms.Find(item => item.RoomGuid == broomText.Parent.ObjectGuid) == null)
                                        addRoomInfo(broomText.Parent as BRoom);
                                    V2DObjectList list = new V2DObjectList();
                                    foreach (V2DObject item4 in entry.Value)
                                    {
                                        // Text of a room is cloned, made unselectable and added to
                                        // the room's representation.
                                        V2DObject v2DObject = (V2DObject)item4.Clone();
                                        v2DObject.Selectable = false;
                                        list.Add(v2DObject);
                                    }
                                    PowerRoomInfo textRoomInfo = data.Rooms.Find(item => item.RoomGuid == broomText.Parent.ObjectGuid);
                                    if (textRoomInfo != null)
                                        textRoomInfo.Representation.AddRange(list);
                                }
                                else
                                {
                                    BaseOpening bopening = entry.Key as BaseOpening;
                                    if (bopening != null)
                                    {
                                        BaseWall bwall = bopening.Parent as BaseWall;
                                        if (bwall != null)
                                        {
                                            double thickness = bwall.Thickness;
                                            Vector2 vector = new Vector2(bopening.Transformation.ExtractTranslate());
                                            foreach (BRoom room in bwall.GetRoomReferences())
                                            {
                                                Poly2 roomContour = new Poly2(room.Contour);
                                                // An opening belongs to each room whose contour,
                                                // inflated by the wall thickness plus 0.02, contains
                                                // the opening's position.
                                                roomContour.Inflate(thickness + 0.02);
                                                if (roomContour.IsPointInside(vector, true, true))
                                                {
                                                    if (data.Rooms.Find(item => item.RoomGuid == room.ObjectGuid) == null)
                                                        addRoomInfo(room);
                                                    PowerRoomInfo roomInfo2 = data.Rooms.Find(item => item.RoomGuid == room.ObjectGuid);
                                                    V2DObjectList copiedObjects = new V2DObjectList();
                                                    foreach (V2DObject p in entry.Value)
                                                    {
                                                        V2DPolygon v2DPolygon2 = p as V2DPolygon;
                                                        if (v2DPolygon2 != null)
                                                        {
                                                            // Polygons of the opening are redrawn filled white;
                                                            // text is left out and other objects are cloned
                                                            // unselectable.
                                                            FillProperties fill = new HatchFillProperties
                                                            {
                                                                FillStyle       = FillStyle.Solid,
                                                                FillColor       = Color.White
                                                            };
                                                            V2DPolygon item2 = new V2DPolygon(v2DPolygon2.Poly, fill,
                                                                LineProperties.Default, V2DObjectBehaviorFlags.DrawAsNestedObject);
                                                            item2.Selectable = false;
                                                            roomInfo2?.Representation.Add(item2);
                                                        }
                                                        else if (!(p is V2DText))
                                                        {
                                                            V2DObject v2DObject2 = p.Clone() as V2DObject;
                                                            v2DObject2.Selectable = false;
                                                            copiedObjects.Add(v2DObject2);
                                                        }
                                                    }
                                                    roomInfo2?.Representation.AddRange(copiedObjects);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                // Rooms the tree lists whose floor and text the plan view does not show (hidden types)
                // get their plain preview too, as each listed room is selected and equipped.
                foreach (TreeNode roomNode in tree.Nodes.Cast<TreeNode>().SelectMany(b => b.Nodes.Cast<TreeNode>()).SelectMany(s => s.Nodes.Cast<TreeNode>()))
                    if (roomNode.Tag is BRoom listedRoom && data.Rooms.Find(item => item.RoomGuid == listedRoom.ObjectGuid) == null)
                        addRoomInfo(listedRoom);
                tree.ExpandAll();
                foreach (PowerEquipmentType type in PowerPlan.equipmentTypes)
                    cboTypes.Items.Add(type.Description);
                // Raises cboTypes_SelectedIndexChanged, which returns because updatingDialogData
                // is still set.
                cboTypes.SelectedIndex = data.EquipmentTypeIndex;
                // Mouse-up is hooked only when data exists, so placement by clicking needs wizard
                // data.
                roomPreview.AfterViewMap_MouseUp += roomPreview_AfterMouseUp;
            }
            // cboRooms lists the room presets of the selected type in index order.
            for (int index = 0; index < PowerPlan.equipmentTypes[cboTypes.SelectedIndex].Rooms.Count; 
                index++)
            {
                RoomPowerEquipment type = PowerPlan.equipmentTypes[cboTypes.SelectedIndex].Rooms[index];
                cboRooms.Items.Add(type.RoomName);
            }
            cboRooms.SelectedIndex  = 0;
            curType                 = PowerPlan.equipmentTypes[cboTypes.SelectedIndex].Rooms[cboRooms.SelectedIndex];
            // Selecting the first room node runs tree_AfterSelect, because only updatingDialogData
            // is set here. It shows that room and replaces curType with the room's own equipment.
            if (tree.Nodes.Count > 0 && tree.Nodes[0].Nodes.Count > 0 && tree.Nodes[0].Nodes[0].Nodes.Count > 0)
                tree.SelectedNode     = tree.Nodes[0].Nodes[0].Nodes[0];
            if (curType.PowerSymbolProps == null)
                curType.PowerSymbolProps = new PowerSymbolProperties(data.CommonSymbolProps);
            updatingDialogData = false;
            // The two tabs are removed from view only; their editors still exist and are still
            // read and written by UpdateDialogData.
            tabEquipment.TabPages.Remove(tabPlus);
            tabEquipment.TabPages.Remove(tabAdditional);
            base.OnInitDialogPage(sender, e);
        }

        /// <summary>
        /// Takes the view map of the preview's first view manager as vm and sets DisableHooks on
        /// it; the handlers above pass input to it themselves.
        /// </summary>
        private void roomPreview_Loaded(object sender, EventArgs e)
        {
            ViewMap2D viewMap = this.roomPreview.Document.ViewManContainer[0].ViewMap as ViewMap2D;
            if (viewMap != null)
            {
                vm = viewMap;
                viewMap.DisableHooks = true;
            }
        }

        /// <summary>
        /// Type combo change, ignored while the dialog is being filled.
        /// </summary>
        private void cboTypes_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;
            equipmentType_Changed(sender, e);
        }
        /// <summary>
        /// Applies the chosen type or room preset. The index is stored in data, curType is set to
        /// the preset, the room's symbols are rebuilt from it, and the preview and editors are
        /// refreshed.
        /// </summary>
        private void equipmentType_Changed(object sender, EventArgs e)
        {
            data.EquipmentTypeIndex         = cboTypes.SelectedIndex;
            curType                         = data.EquipmentType.Rooms[cboRooms.SelectedIndex];
            // Passing the combo as sender makes the check box handler copy the preset values into
            // the room's equipment before the symbols are created.
            checkBoxCreate_CheckedChanged(sender, e);
            // showRoom calls selectRoom, which sets curType back to the room's own equipment, now
            // holding the copied preset values.
            showRoom(broom);
            UpdateDialogData(false);
        }
        private void roomPreview_Load(object sender, EventArgs e)
        {
        }
        /// <summary>
        /// Applies the create check box to the shown room. It optionally places door switches,
        /// syncs the room's tree node and resets the grid. When checked, it rebuilds the preview,
        /// and when the change came from a combo box it first replaces the symbols with ones from
        /// the selected preset. When unchecked, it drops the symbols.
        /// </summary>
        private void checkBoxCreate_CheckedChanged(object sender, EventArgs e)
        {
            if (updatingDialogData || roomInfo == null)
                return;
            if (chkAutoHSwitchs.Checked)
            {
                placeDoorSwitches(sender, e);
            }
            // Setting the node only on a real difference keeps the tree and the check box from
            // raising each other's events in a loop.
            if (tree.SelectedNode.Checked != checkBoxCreate.Checked)
                tree.SelectedNode.Checked = checkBoxCreate.Checked;
            rows                                    = 0;
            cols                                    = 0;
            roomInfo.Changed                        = true;
            if (checkBoxCreate.Checked)
            {
                // Only a type or room preset change replaces the symbols; a plain check keeps the
                // existing ones and create fills in missing ones.
                if (sender.Equals(cboTypes) || sender.Equals(cboRooms))
                {
                    roomInfo.Symbols.Clear();
                    PowerPlan.equipmentTypes[cboTypes.SelectedIndex].Rooms[cboRooms.SelectedIndex].CopyValuesTo(roomInfo.PowerEquipment);
                    roomInfo.Symbols    = curType.CreatePowerSymbols(broom, roomPreview.Document);
                }
                showRoom(broom);
            }
            else
            {
                // Unchecking removes every symbol of the room, placed ones included.
                roomInfo.Symbols.Clear();
                showRoom(broom);
            }
            UpdateDialogData(false);
        }
        /// <summary>
        /// Brings the room's symbols in line with curType and arranges the unplaced ones in a grid
        /// above the room. Placed symbols keep their positions. Columns are as many whole cells as
        /// fit across the room's width, limited to at least 1 and at most the number of unplaced
        /// symbols. Rows is that number divided by columns, rounded up.
        /// </summary>
        private void create()
        {
            if(roomInfo.Symbols.Count == 0)
                roomInfo.Symbols = curType.CreatePowerSymbols(broom, roomPreview.Document);
            else
                curType.UpdateSymbols(roomInfo.Symbols, broom, roomPreview.Document);
            List<PowerSymbol> symbolList = roomInfo.Symbols;
            // With no symbols at all, rows and cols keep their old values.
            if (symbolList.Count == 0)
                return;
            // placedCount counts symbols that are already placed. They keep their position and take no
            // grid cell.
            int placedCount             = 0;
            // If every symbol is already placed, rows stays 1 and cols ends at 0 after the limits
            // below.
            rows                = 1;
            cols                = 0;
            symbolDimForRoom    = new Vector2();
            for (int i = 0; i < symbolList.Count; i++)
            {
                PowerSymbol powerSymbol = symbolList[i];
                if (powerSymbol.IsPlaced)
                    placedCount++;
                else
                {
                    // Only unplaced symbols size the cells, by the largest width and height among
                    // them.
                    powerSymbol.V2DObjects.GetBoundingBox();
                    double x            = powerSymbol.Props.Width;
                    double y            = powerSymbol.Props.Height;
                    if (symbolDimForRoom.x < x)
                        symbolDimForRoom.x = x;
                    if (symbolDimForRoom.y < y)
                        symbolDimForRoom.y = y;
                }
            }
            horzMargin          = 0.06;
            double columnPitch         = symbolDimForRoom.x + horzMargin * 2.0;
            V2DBoundingBox bBox2 = roomInfo.Representation.GetBoundingBox();
            double roomWidth         = bBox2.max.x - bBox2.min.x;
            // Works in whole hundredths. Example: room width 3.5 and pitch 0.42 give 350 / 42 = 8
            // columns. The divisor is at least 12, because the margins alone add 0.12.
            cols                = Math.DivRem((int)(roomWidth * 100.0), (int)(columnPitch * 100.0), out int remainder);
            if (cols < 1)
                cols            = 1;
            if (cols > symbolList.Count - placedCount)
                cols            = symbolList.Count - placedCount;
            if (symbolList.Count > placedCount)
            {
                // Rounds up. Example: 11 unplaced symbols in 8 columns give 1 row with remainder
                // 3, so 2 rows.
                rows            = Math.DivRem(symbolList.Count - placedCount, cols, out remainder);
                if (remainder > 0)
                    rows++;
            }
            V2DObjectList v2DObjectList = createSymbolGrid();
            bbox    = v2DObjectList.GetBoundingBox();
            // The first cell centre sits half a symbol in from the grid's top-left corner; the
            // margin is added next.
            Vector2 start = new Vector2(bbox.min.x + symbolDimForRoom.x / 2.0, 
                bbox.max.y - symbolDimForRoom.y / 2.0);
            Vector2 position = new Vector2(start);
            position.x      += horzMargin;
            position.y      -= horzMargin;
            int column         = 0;
            for (int i = 0; i < symbolList.Count; i++)
            {
                PowerSymbol powerSymbol = symbolList[i];
                if (!powerSymbol.IsPlaced)
                {
                    Vector3 translate = powerSymbol.Transformation.ExtractTranslate();
                    // Move takes the difference to the current translation, which puts the
                    // symbol's origin on the cell centre.
                    powerSymbol.Move(new Vector3(position) - translate, false);
                    position.x += symbolDimForRoom.x + 2.0 * horzMargin;
                    column++;
                    // After cols symbols the position wraps to the first column, one row pitch
                    // lower.
                    if (column == cols)
                    {
                        position.x    = start.x + horzMargin;
                        position.y    = position.y - symbolDimForRoom.y - 2.0 * horzMargin;
                        column          = 0;
                    }
                }
            }
            if (symbolList != roomInfo.Symbols)
            {
                roomInfo.Symbols.Clear();
                roomInfo.Symbols.AddRange(symbolList);
            }
        }
        /// <summary>
        /// Count editor handler. It reports the page change and, when creation is on, adjusts the
        /// room's symbols to curType's counts and lays the grid out again. Existing symbols keep
        /// their positions.
        /// </summary>
        private void itemCount_Changed(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;
            OnWizardPageChanged(sender, e);
            // A copy of the symbol list taken before the update.
            List<PowerSymbol> symbols = new List<PowerSymbol>(roomInfo.Symbols);
            if (checkBoxCreate.Checked)
            {
                curType.UpdateSymbols(roomInfo.Symbols, broom, roomPreview.Document);
                if(symbols != roomInfo.Symbols)
                    roomInfo.Changed       = true;
                create();
            }
        }
        /// <summary>
        /// Shows or hides the installation zones by inserting bsmbl into the preview or removing it
        /// without undo.
        /// </summary>
        private void checkBoxLines_CheckedChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;
            this.bsmbl.DrawingPriority = 400;
            if (this.checkBoxLines.Checked)
                this.roomPreview.Insert(this.bsmbl);
            else
                this.roomPreview.Document.Remove(this.bsmbl, Document.UndoMode.None);
        }
        /// <summary>
        /// Recolours the line of every power symbol in the preview with curType.LineColor. A symbol
        /// whose stored colour changes marks the room's symbol representation as changed. Removing
        /// and reinserting each symbol in the view managers makes the new colour visible.
        /// </summary>
        private void clrLineColor_ColorChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;
            this.OnWizardPageChanged(sender, e);
            foreach (PowerSymbol powerSymbol in this.roomPreview.Document.FindBaseObjectsByType<PowerSymbol>(false, null, true))
            {
                foreach (V2DObject v2Dobject in powerSymbol.V2DObjects)
                {
                    if (v2Dobject.LineProps != null)
                        v2Dobject.LineProps.LineColor = this.curType.LineColor;
                    if (powerSymbol.PowerProps.LineColor != this.curType.LineColor)
                    {
                        powerSymbol.PowerProps.LineColor = this.curType.LineColor;
                        roomInfo.SymbolRepChanged = true;
                    }
                }
                this.roomPreview.Document.ViewManRemove(powerSymbol, true);
                this.roomPreview.Document.ViewManInsert(powerSymbol, true);
            }
        }
        /// <summary>
        /// Handles width, height and the distorted-size box. With aspect ratio kept, the other size
        /// is scaled by the same factor against the stored size. Example: width 0.3 to 0.45 gives a
        /// factor of 1.5, so height 0.3 becomes 0.45. Every symbol is then reshaped and the grid
        /// laid out again.
        /// </summary>
        private void symbolSize_Changed(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;
            if (!this.chkDistortedSize.Checked)
            {
                if (sender == this.numSymbolWidth)
                {
                    double scale = this.numSymbolWidth.Value / this.curType.PowerSymbolProps.Width;
                    // The flag stops the programmatic change of the other editor from re-entering
                    // this handler.
                    this.updatingDialogData = true;
                    this.numSymbolHeight.Value = this.numSymbolHeight.Value * scale;
                    this.updatingDialogData = false;
                }
                else if (sender == this.numSymbolHeight)
                {
                    double scale = this.numSymbolHeight.Value / this.curType.PowerSymbolProps.Height;
                    this.updatingDialogData = true;
                    this.numSymbolWidth.Value = this.numSymbolWidth.Value * scale;
                    this.updatingDialogData = false;
                }
            }
            this.roomPreview.Document.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
            foreach (PowerSymbol powerSymbol in roomInfo.Symbols)
            {
                // The distorted-size box also only reaches this reshape step, since neither editor
                // branch applies to it.
                powerSymbol.PowerProps.KeepAspectRatio = !chkDistortedSize.Checked;
                roomPreview.Document.ViewManRemove(powerSymbol, false);
                powerSymbol.Reshape(this.numSymbolWidth.Value, this.numSymbolHeight.Value, false);
                this.roomPreview.Document.ViewManInsert(powerSymbol, false);
            }
            create();
            this.roomPreview.Document.EnableAllViewMans(true);
            showRoom(broom);
            // Storing the new size in PowerSymbolProps makes it the base for the next ratio.
            this.UpdateDialogData(true);
        }
        /// <summary>
        /// Placement editor handler. It marks the room's positions changed and rebuilds the
        /// installation zones at an 8-pixel world size, forcing the rebuild. It then redraws.
        /// </summary>
        private void placementSettings_Changed(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;
            this.OnWizardPageChanged(sender, e);
            this.roomInfo.PositionChanged = true;
            Vector3 origin = vm.DCtoWC(new Point(0, 0));
            Vector3 offset = vm.DCtoWC(new Point(0, 8));
            this.curType.CreateInstallationPoints(this.broom, Util.Abs(origin.GetDistanceTo(offset)), true);
            createInstallationPointSymbol();
            showRoom(this.broom);
        }
        /// <summary>
        /// Saves the data's room presets together with curType and selects the "UserType" entry.
        /// That selection runs cboTypes_SelectedIndexChanged, which applies the type to the shown
        /// room.
        /// </summary>
        private void btnSaveTypeAsDefault_Click(object sender, EventArgs e)
        {
            PowerPlan.SaveEquipmentTypes(this.data.EquipmentType.Rooms, this.curType);
            PowerEquipmentType powerEquipmentType = PowerPlan.equipmentTypes.Find(item => item.Name == "UserType");
            // When no "UserType" entry exists, IndexOf returns -1 and the combo ends with no
            // selection.
            this.cboTypes.SelectedIndex = PowerPlan.equipmentTypes.IndexOf(powerEquipmentType);
        }
        /// <summary>
        /// Room preset combo change; handled exactly like a type change.
        /// </summary>
        private void cboRooms_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (updatingDialogData)
                return;
            equipmentType_Changed(sender, e);
        }
        /// <summary>
        /// Adds one switch for every door zone and places the switches that have a reference line:
        /// rotated to the zone, set half their height off the wall on the room side, and marked
        /// placed. The switch count in curType and in its editor is then replaced by the number of
        /// door zones.
        /// </summary>
        private void placeDoorSwitches(object sender, EventArgs e)
        {
            int switchCount = 0;
            for (int index = 0; index < this.installationPoints.Count; ++index)
            {
                PowerZone zone = this.installationPoints[index];
                if (zone.DoorSwitch)
                {
                    switchCount++;
                    // The code takes the last entry of the room's list as the switch just added.
                    curType.AddSymbols("Switch", roomInfo.Symbols, 1, broom,
                        PowerItemPlaceSettings.SnapOnOther | PowerItemPlaceSettings.SnapOnWall | PowerItemPlaceSettings.OnlyOnWall,
                        roomPreview.Document);
                    PowerSymbol powerSymbol = roomInfo.Symbols[roomInfo.Symbols.Count - 1];
                    double angle = -zone.Angle;
                    Vector2 position = new Vector2(this.installationPoints[index].Position);
                    if (zone.RefLine != (Line2)null)
                    {
                        double distance = zone.RefLine.p1.GetDistanceTo(position);
                        Vector2 target = zone.RefLine.CreatePerpendicularPointInDistance(distance, powerSymbol.Props.Height);
                        // Rotates about the origin by the zone angle before the move.
                        powerSymbol.Rotate(Vector3.zeroVector, Vector3.unitZ, angle, false);
                        Line2 line2 = new Line2(position, target);
                        // Same half-height rule as manual placement: a target outside the room is
                        // flipped across the wall foot point, and an inside one is set to
                        // |height/2| from it.
                        if (!this.broom.Contour.IsPointInside(target))
                        {
                            line2.SwapPoints();
                            line2.Extend(0.0, powerSymbol.Props.Height / 2.0);
                            line2.p1 = position;
                        }
                        else
                            line2.Extend(0.0, Util.Abs(powerSymbol.Props.Height / 2.0) - line2.Length);
                        target = line2.p2;
                        powerSymbol.Move(new Vector3(target), false);
                        powerSymbol.DrawingPriority = 400;
                        powerSymbol.IsPlaced = true;
                        this.roomPreview.Insert(powerSymbol);
                    }
                }
            }
            // Counts every door zone, including zones without a reference line, whose switch is
            // added but not moved.
            this.curType.Switch       = switchCount;
            // The guard keeps the editor change from running itemCount_Changed.
            this.updatingDialogData   = true;
            this.numSwitch.Value      = switchCount;
            this.updatingDialogData   = false;
            showRoom(broom);
        }

        /// <summary>
        /// Releases the designer components when disposing, then the base class.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Designer code
        /// <summary>
        /// Builds the designer controls and wires their events. Count editors on the default tab
        /// call itemCount_Changed, symbol size editors and the distorted-size box call
        /// symbolSize_Changed, and the distance and height editors call placementSettings_Changed.
        /// Editors on the two tabs removed in OnInitDialogPage get no handler.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PowerPlanWizard));
            this.grpBuildingTree = new System.Windows.Forms.GroupBox();
            this.tree = new System.Windows.Forms.TreeView();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.tabEquipment = new System.Windows.Forms.TabControl();
            this.tabSettings = new System.Windows.Forms.TabPage();
            this.grpRepresentation = new System.Windows.Forms.GroupBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.chkDistortedSize = new System.Windows.Forms.CheckBox();
            this.lblHeight = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.lblSymbolLength = new System.Windows.Forms.Label();
            this.numSymbolWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numSymbolHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.clrLineColor = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
            this.checkBoxCreate = new System.Windows.Forms.CheckBox();
            this.Ausstattung = new System.Windows.Forms.GroupBox();
            this.chkAutoHSwitchs = new System.Windows.Forms.CheckBox();
            this.numHeightLampWall = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblLampWall = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.checkBoxLines = new System.Windows.Forms.CheckBox();
            this.lblRoomTypes = new System.Windows.Forms.Label();
            this.cboTypes = new System.Windows.Forms.ComboBox();
            this.lblDistanceSwitchDoor = new System.Windows.Forms.Label();
            this.cboRooms = new System.Windows.Forms.ComboBox();
            this.lblSwitchHeight = new System.Windows.Forms.Label();
            this.numDistanceSwitchesDoor = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numHeightSwitchs = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numHeightSockets = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDistanceSocketWall = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.numDistanceSocketsEdge = new Torvolio.CyGUI.Controls.NumericEditor();
            this.tabDefault = new System.Windows.Forms.TabPage();
            this.btnSaveTypeAsDefault = new System.Windows.Forms.Button();
            this.grpDevices = new System.Windows.Forms.GroupBox();
            this.lblFreezer = new System.Windows.Forms.Label();
            this.numFreezer = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblWashingMachine = new System.Windows.Forms.Label();
            this.numWashingMachine = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDishwasher = new System.Windows.Forms.Label();
            this.numDishwasher = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblFridgeFreezer = new System.Windows.Forms.Label();
            this.numFridgeFreezer = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblMicroWave = new System.Windows.Forms.Label();
            this.numMicroWave = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblCooking = new System.Windows.Forms.Label();
            this.numElectricCooker = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblOven = new System.Windows.Forms.Label();
            this.numOven = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpOthers = new System.Windows.Forms.GroupBox();
            this.numSwitch3 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSwitch3 = new System.Windows.Forms.Label();
            this.numSwitch2 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSwitch2 = new System.Windows.Forms.Label();
            this.numSwitch = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSwitch1 = new System.Windows.Forms.Label();
            this.numLightsWall = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblLightsWall = new System.Windows.Forms.Label();
            this.lblLuKCount = new System.Windows.Forms.Label();
            this.numLights = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numRuKCount = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblRuKCount = new System.Windows.Forms.Label();
            this.numLuKCount = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblLights = new System.Windows.Forms.Label();
            this.grpSockets = new System.Windows.Forms.GroupBox();
            this.lblSockets2 = new System.Windows.Forms.Label();
            this.numFanConnection = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSockets3 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.numSocketFreezer = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numSockets2 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numCookingHood = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numSockets3 = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblFan = new System.Windows.Forms.Label();
            this.lblCookingHood = new System.Windows.Forms.Label();
            this.numSocketsIron = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSocketsIron = new System.Windows.Forms.Label();
            this.numSockets = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSockets = new System.Windows.Forms.Label();
            this.tabPlus = new System.Windows.Forms.TabPage();
            this.grpPlus = new System.Windows.Forms.GroupBox();
            this.numPresence = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblPresence = new System.Windows.Forms.Label();
            this.numMotionDetectors = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numScenes = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblMotionDetectors = new System.Windows.Forms.Label();
            this.lblLock = new System.Windows.Forms.Label();
            this.lblScene = new System.Windows.Forms.Label();
            this.numLock = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numDimState = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSwitch = new System.Windows.Forms.Label();
            this.numDim = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numSwitchP = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblDimState = new System.Windows.Forms.Label();
            this.lblSwitchState = new System.Windows.Forms.Label();
            this.lblDim = new System.Windows.Forms.Label();
            this.numState = new Torvolio.CyGUI.Controls.NumericEditor();
            this.tabAdditional = new System.Windows.Forms.TabPage();
            this.grpSecurity = new System.Windows.Forms.GroupBox();
            this.lblFireAlarm = new System.Windows.Forms.Label();
            this.label24 = new System.Windows.Forms.Label();
            this.numSecurityPresenceTest = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSecurityPresence = new System.Windows.Forms.Label();
            this.numSecurityWindowSensor = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSecurityPresenceTest = new System.Windows.Forms.Label();
            this.numSecurityMotion = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSecurityMotion = new System.Windows.Forms.Label();
            this.numFireAlarm = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numSecurityPresence = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpSunProtection = new System.Windows.Forms.GroupBox();
            this.lblSunProtectionMovement = new System.Windows.Forms.Label();
            this.lblSunProtectionScene = new System.Windows.Forms.Label();
            this.numSunProtectionSetPos = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSunProtectionPos = new System.Windows.Forms.Label();
            this.numSunProtectionScene = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSunProtectionSetPos = new System.Windows.Forms.Label();
            this.numSunProtectionLock = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSunProtectionLock = new System.Windows.Forms.Label();
            this.numSunProtectionMovement = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numSunProtectionPos = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpClimate = new System.Windows.Forms.GroupBox();
            this.lblTemperatureControl = new System.Windows.Forms.Label();
            this.lblCLimateWindowSensor = new System.Windows.Forms.Label();
            this.numValveControl = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblCO2Sensor = new System.Windows.Forms.Label();
            this.numClimateWindowSensor = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblValveControl = new System.Windows.Forms.Label();
            this.numClimatePresence = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblClimatePresence = new System.Windows.Forms.Label();
            this.numTemperatureControl = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numCO2Sensor = new Torvolio.CyGUI.Controls.NumericEditor();
            this.grpSwitchableSockets = new System.Windows.Forms.GroupBox();
            this.numSwitchableFreezer = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSwitchableWarmWater = new System.Windows.Forms.Label();
            this.lblSwitchableDryer = new System.Windows.Forms.Label();
            this.numSwitchableHeatingDevice = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSwitchableFreezer = new System.Windows.Forms.Label();
            this.lblSwitchableWashingMachine = new System.Windows.Forms.Label();
            this.numSwitchableDryer = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSwitchableHeatingDevice = new System.Windows.Forms.Label();
            this.numSwitchableDishWasher = new Torvolio.CyGUI.Controls.NumericEditor();
            this.lblSwitchableDishWasher = new System.Windows.Forms.Label();
            this.numSwitchableWarmWater = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numSwitchableWashingMachine = new Torvolio.CyGUI.Controls.NumericEditor();
            this.roomPreview = new Torvolio.CyCore.V2D.View2DControl();
            this.backgroundWorker1 = new System.ComponentModel.BackgroundWorker();
            this.grpBuildingTree.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.tabEquipment.SuspendLayout();
            this.tabSettings.SuspendLayout();
            this.grpRepresentation.SuspendLayout();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSymbolWidth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSymbolHeight)).BeginInit();
            this.Ausstattung.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numHeightLampWall)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistanceSwitchesDoor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeightSwitchs)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeightSockets)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistanceSocketsEdge)).BeginInit();
            this.tabDefault.SuspendLayout();
            this.grpDevices.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numFreezer)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWashingMachine)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDishwasher)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFridgeFreezer)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMicroWave)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numElectricCooker)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOven)).BeginInit();
            this.grpOthers.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitch3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitch2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitch)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLightsWall)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLights)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRuKCount)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLuKCount)).BeginInit();
            this.grpSockets.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numFanConnection)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSocketFreezer)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCookingHood)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSocketsIron)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets)).BeginInit();
            this.tabPlus.SuspendLayout();
            this.grpPlus.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numPresence)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMotionDetectors)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numScenes)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLock)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDimState)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDim)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchP)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numState)).BeginInit();
            this.tabAdditional.SuspendLayout();
            this.grpSecurity.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSecurityPresenceTest)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSecurityWindowSensor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSecurityMotion)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFireAlarm)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSecurityPresence)).BeginInit();
            this.grpSunProtection.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSunProtectionSetPos)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSunProtectionScene)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSunProtectionLock)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSunProtectionMovement)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSunProtectionPos)).BeginInit();
            this.grpClimate.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numValveControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numClimateWindowSensor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numClimatePresence)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTemperatureControl)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCO2Sensor)).BeginInit();
            this.grpSwitchableSockets.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableFreezer)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableHeatingDevice)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableDryer)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableDishWasher)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableWarmWater)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableWashingMachine)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.roomPreview)).BeginInit();
            this.SuspendLayout();
            // 
            // grpBuildingTree
            // 
            resources.ApplyResources(this.grpBuildingTree, "grpBuildingTree");
            this.grpBuildingTree.Controls.Add(this.tree);
            this.grpBuildingTree.Name = "grpBuildingTree";
            this.grpBuildingTree.TabStop = false;
            // 
            // tree
            // 
            resources.ApplyResources(this.tree, "treeBuildings");
            this.tree.CheckBoxes = true;
            this.tree.HideSelection = false;
            this.tree.Name = "treeBuildings";
            this.tree.AfterCheck += new System.Windows.Forms.TreeViewEventHandler(this.tree_AfterCheck);
            this.tree.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tree_AfterSelect);
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.tabEquipment);
            this.groupBox1.Controls.Add(this.roomPreview);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // tabEquipment
            // 
            this.tabEquipment.Controls.Add(this.tabSettings);
            this.tabEquipment.Controls.Add(this.tabDefault);
            this.tabEquipment.Controls.Add(this.tabPlus);
            this.tabEquipment.Controls.Add(this.tabAdditional);
            resources.ApplyResources(this.tabEquipment, "tabEquipment");
            this.tabEquipment.Name = "tabEquipment";
            this.tabEquipment.SelectedIndex = 0;
            // 
            // tabSettings
            // 
            this.tabSettings.Controls.Add(this.grpRepresentation);
            this.tabSettings.Controls.Add(this.Ausstattung);
            resources.ApplyResources(this.tabSettings, "tabSettings");
            this.tabSettings.Name = "tabSettings";
            this.tabSettings.UseVisualStyleBackColor = true;
            // 
            // grpRepresentation
            // 
            this.grpRepresentation.Controls.Add(this.panel1);
            this.grpRepresentation.Controls.Add(this.checkBoxCreate);
            resources.ApplyResources(this.grpRepresentation, "grpRepresentation");
            this.grpRepresentation.Name = "grpRepresentation";
            this.grpRepresentation.TabStop = false;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.chkDistortedSize);
            this.panel1.Controls.Add(this.lblHeight);
            this.panel1.Controls.Add(this.label5);
            this.panel1.Controls.Add(this.lblSymbolLength);
            this.panel1.Controls.Add(this.numSymbolWidth);
            this.panel1.Controls.Add(this.numSymbolHeight);
            this.panel1.Controls.Add(this.clrLineColor);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // chkDistortedSize
            // 
            resources.ApplyResources(this.chkDistortedSize, "chkDistorted");
            this.chkDistortedSize.Name = "chkDistorted";
            this.chkDistortedSize.UseVisualStyleBackColor = true;
            this.chkDistortedSize.CheckedChanged += new System.EventHandler(this.symbolSize_Changed);
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // lblSymbolLength
            // 
            resources.ApplyResources(this.lblSymbolLength, "lblSymbolLength");
            this.lblSymbolLength.Name = "lblSymbolLength";
            // 
            // numSymbolWidth
            // 
            this.numSymbolWidth.BackColor = System.Drawing.Color.Transparent;
            this.numSymbolWidth.DecimalPlaces = 2;
            resources.ApplyResources(this.numSymbolWidth, "numSymbolWidth");
            this.numSymbolWidth.MaxValue = 10000D;
            this.numSymbolWidth.Name = "numSymbolWidth";
            this.numSymbolWidth.Value = 0.3D;
            this.numSymbolWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numSymbolWidth.ValueChanged += new System.EventHandler(this.symbolSize_Changed);
            // 
            // numSymbolHeight
            // 
            this.numSymbolHeight.BackColor = System.Drawing.Color.Transparent;
            this.numSymbolHeight.DecimalPlaces = 2;
            resources.ApplyResources(this.numSymbolHeight, "numSymbolHeight");
            this.numSymbolHeight.MaxValue = 10000D;
            this.numSymbolHeight.Name = "numSymbolHeight";
            this.numSymbolHeight.Value = 0.3D;
            this.numSymbolHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numSymbolHeight.ValueChanged += new System.EventHandler(this.symbolSize_Changed);
            // 
            // clrLineColor
            // 
            this.clrLineColor.Color = System.Drawing.Color.White;
            resources.ApplyResources(this.clrLineColor, "clrLineColor");
            this.clrLineColor.Name = "clrLineColor";
            this.clrLineColor.ColorChanged += new System.EventHandler(this.clrLineColor_ColorChanged);
            // 
            // checkBoxCreate
            // 
            resources.ApplyResources(this.checkBoxCreate, "chkPlacePowerSymbols");
            this.checkBoxCreate.Name = "chkPlacePowerSymbols";
            this.checkBoxCreate.UseVisualStyleBackColor = true;
            this.checkBoxCreate.CheckedChanged += new System.EventHandler(this.checkBoxCreate_CheckedChanged);
            // 
            // Ausstattung
            // 
            this.Ausstattung.Controls.Add(this.chkAutoHSwitchs);
            this.Ausstattung.Controls.Add(this.numHeightLampWall);
            this.Ausstattung.Controls.Add(this.lblLampWall);
            this.Ausstattung.Controls.Add(this.label1);
            this.Ausstattung.Controls.Add(this.checkBoxLines);
            this.Ausstattung.Controls.Add(this.lblRoomTypes);
            this.Ausstattung.Controls.Add(this.cboTypes);
            this.Ausstattung.Controls.Add(this.lblDistanceSwitchDoor);
            this.Ausstattung.Controls.Add(this.cboRooms);
            this.Ausstattung.Controls.Add(this.lblSwitchHeight);
            this.Ausstattung.Controls.Add(this.numDistanceSwitchesDoor);
            this.Ausstattung.Controls.Add(this.numHeightSwitchs);
            this.Ausstattung.Controls.Add(this.numHeightSockets);
            this.Ausstattung.Controls.Add(this.lblDistanceSocketWall);
            this.Ausstattung.Controls.Add(this.label4);
            this.Ausstattung.Controls.Add(this.numDistanceSocketsEdge);
            resources.ApplyResources(this.Ausstattung, "Ausstattung");
            this.Ausstattung.Name = "Ausstattung";
            this.Ausstattung.TabStop = false;
            // 
            // chkAutoHSwitchs
            // 
            resources.ApplyResources(this.chkAutoHSwitchs, "chkAutoPlaceSwitches");
            this.chkAutoHSwitchs.Name = "chkAutoPlaceSwitches";
            this.chkAutoHSwitchs.UseVisualStyleBackColor = true;
            // 
            // numHeightLampWall
            // 
            this.numHeightLampWall.BackColor = System.Drawing.Color.Transparent;
            this.numHeightLampWall.DecimalPlaces = 2;
            resources.ApplyResources(this.numHeightLampWall, "numHeightLampWall");
            this.numHeightLampWall.MaxValue = 10000D;
            this.numHeightLampWall.Name = "numHeightLampWall";
            this.numHeightLampWall.Value = 0.3D;
            this.numHeightLampWall.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numHeightLampWall.ValueChanged += new System.EventHandler(this.placementSettings_Changed);
            // 
            // lblLampWall
            // 
            resources.ApplyResources(this.lblLampWall, "lblLampWall");
            this.lblLampWall.Name = "lblLampWall";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // checkBoxLines
            // 
            resources.ApplyResources(this.checkBoxLines, "chkShowSuggestions");
            this.checkBoxLines.Name = "chkShowSuggestions";
            this.checkBoxLines.UseVisualStyleBackColor = true;
            this.checkBoxLines.CheckedChanged += new System.EventHandler(this.checkBoxLines_CheckedChanged);
            // 
            // lblRoomTypes
            // 
            resources.ApplyResources(this.lblRoomTypes, "lblRoomTypes");
            this.lblRoomTypes.Name = "lblRoomTypes";
            // 
            // cboTypes
            // 
            this.cboTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboTypes.FormattingEnabled = true;
            resources.ApplyResources(this.cboTypes, "cboTypes");
            this.cboTypes.Name = "cboTypes";
            this.cboTypes.SelectedIndexChanged += new System.EventHandler(this.cboTypes_SelectedIndexChanged);
            // 
            // lblDistanceSwitchDoor
            // 
            resources.ApplyResources(this.lblDistanceSwitchDoor, "lblDistanceSwitchDoor");
            this.lblDistanceSwitchDoor.Name = "lblDistanceSwitchDoor";
            // 
            // cboRooms
            // 
            this.cboRooms.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboRooms.FormattingEnabled = true;
            resources.ApplyResources(this.cboRooms, "cboRooms");
            this.cboRooms.Name = "cboRooms";
            this.cboRooms.SelectedIndexChanged += new System.EventHandler(this.cboRooms_SelectedIndexChanged);
            // 
            // lblSwitchHeight
            // 
            resources.ApplyResources(this.lblSwitchHeight, "lblSwitchHeight");
            this.lblSwitchHeight.Name = "lblSwitchHeight";
            // 
            // numDistanceSwitchesDoor
            // 
            this.numDistanceSwitchesDoor.BackColor = System.Drawing.Color.Transparent;
            this.numDistanceSwitchesDoor.DecimalPlaces = 2;
            resources.ApplyResources(this.numDistanceSwitchesDoor, "numDistanceSwitchesDoor");
            this.numDistanceSwitchesDoor.MaxValue = 10000D;
            this.numDistanceSwitchesDoor.Name = "numDistanceSwitchesDoor";
            this.numDistanceSwitchesDoor.Value = 0.3D;
            this.numDistanceSwitchesDoor.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numDistanceSwitchesDoor.ValueChanged += new System.EventHandler(this.placementSettings_Changed);
            // 
            // numHeightSwitchs
            // 
            this.numHeightSwitchs.BackColor = System.Drawing.Color.Transparent;
            this.numHeightSwitchs.DecimalPlaces = 2;
            resources.ApplyResources(this.numHeightSwitchs, "numHeightSwitchs");
            this.numHeightSwitchs.MaxValue = 10000D;
            this.numHeightSwitchs.Name = "numHeightSwitchs";
            this.numHeightSwitchs.Value = 1.05D;
            this.numHeightSwitchs.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numHeightSwitchs.ValueChanged += new System.EventHandler(this.placementSettings_Changed);
            // 
            // numHeightSockets
            // 
            this.numHeightSockets.BackColor = System.Drawing.Color.Transparent;
            this.numHeightSockets.DecimalPlaces = 2;
            resources.ApplyResources(this.numHeightSockets, "numHeightSockets");
            this.numHeightSockets.MaxValue = 10000D;
            this.numHeightSockets.Name = "numHeightSockets";
            this.numHeightSockets.Value = 0.3D;
            this.numHeightSockets.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numHeightSockets.ValueChanged += new System.EventHandler(this.placementSettings_Changed);
            // 
            // lblDistanceSocketWall
            // 
            resources.ApplyResources(this.lblDistanceSocketWall, "lblDistanceSocketWall");
            this.lblDistanceSocketWall.Name = "lblDistanceSocketWall";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // numDistanceSocketsEdge
            // 
            this.numDistanceSocketsEdge.BackColor = System.Drawing.Color.Transparent;
            this.numDistanceSocketsEdge.DecimalPlaces = 2;
            resources.ApplyResources(this.numDistanceSocketsEdge, "numDistanceSocketsEdge");
            this.numDistanceSocketsEdge.MaxValue = 10000D;
            this.numDistanceSocketsEdge.Name = "numDistanceSocketsEdge";
            this.numDistanceSocketsEdge.Value = 0.3D;
            this.numDistanceSocketsEdge.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numDistanceSocketsEdge.ValueChanged += new System.EventHandler(this.placementSettings_Changed);
            // 
            // tabDefault
            // 
            this.tabDefault.Controls.Add(this.btnSaveTypeAsDefault);
            this.tabDefault.Controls.Add(this.grpDevices);
            this.tabDefault.Controls.Add(this.grpOthers);
            this.tabDefault.Controls.Add(this.grpSockets);
            resources.ApplyResources(this.tabDefault, "tabDefault");
            this.tabDefault.Name = "tabDefault";
            this.tabDefault.UseVisualStyleBackColor = true;
            // 
            // btnSaveTypeAsDefault
            // 
            resources.ApplyResources(this.btnSaveTypeAsDefault, "btnSaveTypeAsDefault");
            this.btnSaveTypeAsDefault.Name = "btnSaveTypeAsDefault";
            this.btnSaveTypeAsDefault.UseVisualStyleBackColor = true;
            this.btnSaveTypeAsDefault.Click += new System.EventHandler(this.btnSaveTypeAsDefault_Click);
            // 
            // grpDevices
            // 
            this.grpDevices.Controls.Add(this.lblFreezer);
            this.grpDevices.Controls.Add(this.numFreezer);
            this.grpDevices.Controls.Add(this.lblWashingMachine);
            this.grpDevices.Controls.Add(this.numWashingMachine);
            this.grpDevices.Controls.Add(this.lblDishwasher);
            this.grpDevices.Controls.Add(this.numDishwasher);
            this.grpDevices.Controls.Add(this.lblFridgeFreezer);
            this.grpDevices.Controls.Add(this.numFridgeFreezer);
            this.grpDevices.Controls.Add(this.lblMicroWave);
            this.grpDevices.Controls.Add(this.numMicroWave);
            this.grpDevices.Controls.Add(this.lblCooking);
            this.grpDevices.Controls.Add(this.numElectricCooker);
            this.grpDevices.Controls.Add(this.lblOven);
            this.grpDevices.Controls.Add(this.numOven);
            resources.ApplyResources(this.grpDevices, "grpDevices");
            this.grpDevices.Name = "grpDevices";
            this.grpDevices.TabStop = false;
            // 
            // lblFreezer
            // 
            resources.ApplyResources(this.lblFreezer, "lblFreezer");
            this.lblFreezer.Name = "lblFreezer";
            // 
            // numFreezer
            // 
            this.numFreezer.BackColor = System.Drawing.Color.Transparent;
            this.numFreezer.DecimalPlaces = 0;
            resources.ApplyResources(this.numFreezer, "numFreezer");
            this.numFreezer.MaxValue = 10000D;
            this.numFreezer.Name = "numFreezer";
            this.numFreezer.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblWashingMachine
            // 
            resources.ApplyResources(this.lblWashingMachine, "lblWashingMachine");
            this.lblWashingMachine.Name = "lblWashingMachine";
            // 
            // numWashingMachine
            // 
            this.numWashingMachine.BackColor = System.Drawing.Color.Transparent;
            this.numWashingMachine.DecimalPlaces = 0;
            resources.ApplyResources(this.numWashingMachine, "numWashingMachine");
            this.numWashingMachine.MaxValue = 10000D;
            this.numWashingMachine.Name = "numWashingMachine";
            this.numWashingMachine.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblDishwasher
            // 
            resources.ApplyResources(this.lblDishwasher, "lblDishwasher");
            this.lblDishwasher.Name = "lblDishwasher";
            // 
            // numDishwasher
            // 
            this.numDishwasher.BackColor = System.Drawing.Color.Transparent;
            this.numDishwasher.DecimalPlaces = 0;
            resources.ApplyResources(this.numDishwasher, "numDishwasher");
            this.numDishwasher.MaxValue = 10000D;
            this.numDishwasher.Name = "numDishwasher";
            this.numDishwasher.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblFridgeFreezer
            // 
            resources.ApplyResources(this.lblFridgeFreezer, "lblFridgeFreezer");
            this.lblFridgeFreezer.Name = "lblFridgeFreezer";
            // 
            // numFridgeFreezer
            // 
            this.numFridgeFreezer.BackColor = System.Drawing.Color.Transparent;
            this.numFridgeFreezer.DecimalPlaces = 0;
            resources.ApplyResources(this.numFridgeFreezer, "numFridgeFreezer");
            this.numFridgeFreezer.MaxValue = 10000D;
            this.numFridgeFreezer.Name = "numFridgeFreezer";
            this.numFridgeFreezer.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblMicroWave
            // 
            resources.ApplyResources(this.lblMicroWave, "lblMicroWave");
            this.lblMicroWave.Name = "lblMicroWave";
            // 
            // numMicroWave
            // 
            this.numMicroWave.BackColor = System.Drawing.Color.Transparent;
            this.numMicroWave.DecimalPlaces = 0;
            resources.ApplyResources(this.numMicroWave, "numMicroWave");
            this.numMicroWave.MaxValue = 10000D;
            this.numMicroWave.Name = "numMicroWave";
            this.numMicroWave.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblCooking
            // 
            resources.ApplyResources(this.lblCooking, "lblCooking");
            this.lblCooking.Name = "lblCooking";
            // 
            // numElectricCooker
            // 
            this.numElectricCooker.BackColor = System.Drawing.Color.Transparent;
            this.numElectricCooker.DecimalPlaces = 0;
            resources.ApplyResources(this.numElectricCooker, "numElectricCooker");
            this.numElectricCooker.MaxValue = 10000D;
            this.numElectricCooker.Name = "numElectricCooker";
            this.numElectricCooker.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblOven
            // 
            resources.ApplyResources(this.lblOven, "lblOven");
            this.lblOven.Name = "lblOven";
            // 
            // numOven
            // 
            this.numOven.BackColor = System.Drawing.Color.Transparent;
            this.numOven.DecimalPlaces = 0;
            resources.ApplyResources(this.numOven, "numOven");
            this.numOven.MaxValue = 10000D;
            this.numOven.Name = "numOven";
            this.numOven.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // grpOthers
            // 
            this.grpOthers.Controls.Add(this.numSwitch3);
            this.grpOthers.Controls.Add(this.lblSwitch3);
            this.grpOthers.Controls.Add(this.numSwitch2);
            this.grpOthers.Controls.Add(this.lblSwitch2);
            this.grpOthers.Controls.Add(this.numSwitch);
            this.grpOthers.Controls.Add(this.lblSwitch1);
            this.grpOthers.Controls.Add(this.numLightsWall);
            this.grpOthers.Controls.Add(this.lblLightsWall);
            this.grpOthers.Controls.Add(this.lblLuKCount);
            this.grpOthers.Controls.Add(this.numLights);
            this.grpOthers.Controls.Add(this.numRuKCount);
            this.grpOthers.Controls.Add(this.lblRuKCount);
            this.grpOthers.Controls.Add(this.numLuKCount);
            this.grpOthers.Controls.Add(this.lblLights);
            resources.ApplyResources(this.grpOthers, "grpOthers");
            this.grpOthers.Name = "grpOthers";
            this.grpOthers.TabStop = false;
            // 
            // numSwitch3
            // 
            this.numSwitch3.BackColor = System.Drawing.Color.Transparent;
            this.numSwitch3.DecimalPlaces = 0;
            resources.ApplyResources(this.numSwitch3, "numSwitch3");
            this.numSwitch3.MaxValue = 10000D;
            this.numSwitch3.Name = "numSwitch3";
            this.numSwitch3.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblSwitch3
            // 
            resources.ApplyResources(this.lblSwitch3, "lblSwitch3");
            this.lblSwitch3.Name = "lblSwitch3";
            // 
            // numSwitch2
            // 
            this.numSwitch2.BackColor = System.Drawing.Color.Transparent;
            this.numSwitch2.DecimalPlaces = 0;
            resources.ApplyResources(this.numSwitch2, "numSwitch2");
            this.numSwitch2.MaxValue = 10000D;
            this.numSwitch2.Name = "numSwitch2";
            this.numSwitch2.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblSwitch2
            // 
            resources.ApplyResources(this.lblSwitch2, "lblSwitch2");
            this.lblSwitch2.Name = "lblSwitch2";
            // 
            // numSwitch
            // 
            this.numSwitch.BackColor = System.Drawing.Color.Transparent;
            this.numSwitch.DecimalPlaces = 0;
            resources.ApplyResources(this.numSwitch, "numSwitch");
            this.numSwitch.MaxValue = 10000D;
            this.numSwitch.Name = "numSwitch";
            this.numSwitch.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblSwitch1
            // 
            resources.ApplyResources(this.lblSwitch1, "lblSwitch1");
            this.lblSwitch1.Name = "lblSwitch1";
            // 
            // numLightsWall
            // 
            this.numLightsWall.BackColor = System.Drawing.Color.Transparent;
            this.numLightsWall.DecimalPlaces = 0;
            resources.ApplyResources(this.numLightsWall, "numLightsWall");
            this.numLightsWall.MaxValue = 10000D;
            this.numLightsWall.Name = "numLightsWall";
            this.numLightsWall.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblLightsWall
            // 
            resources.ApplyResources(this.lblLightsWall, "lblLightsWall");
            this.lblLightsWall.Name = "lblLightsWall";
            // 
            // lblLuKCount
            // 
            resources.ApplyResources(this.lblLuKCount, "lblLuKCount");
            this.lblLuKCount.Name = "lblLuKCount";
            // 
            // numLights
            // 
            this.numLights.BackColor = System.Drawing.Color.Transparent;
            this.numLights.DecimalPlaces = 0;
            resources.ApplyResources(this.numLights, "numLights");
            this.numLights.MaxValue = 10000D;
            this.numLights.Name = "numLights";
            this.numLights.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // numRuKCount
            // 
            this.numRuKCount.BackColor = System.Drawing.Color.Transparent;
            this.numRuKCount.DecimalPlaces = 0;
            resources.ApplyResources(this.numRuKCount, "numRuKCount");
            this.numRuKCount.MaxValue = 10000D;
            this.numRuKCount.Name = "numRuKCount";
            this.numRuKCount.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblRuKCount
            // 
            resources.ApplyResources(this.lblRuKCount, "lblRuKCount");
            this.lblRuKCount.Name = "lblRuKCount";
            // 
            // numLuKCount
            // 
            this.numLuKCount.BackColor = System.Drawing.Color.Transparent;
            this.numLuKCount.DecimalPlaces = 0;
            resources.ApplyResources(this.numLuKCount, "numLuKCount");
            this.numLuKCount.MaxValue = 10000D;
            this.numLuKCount.Name = "numLuKCount";
            this.numLuKCount.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblLights
            // 
            resources.ApplyResources(this.lblLights, "lblLights");
            this.lblLights.Name = "lblLights";
            // 
            // grpSockets
            // 
            this.grpSockets.Controls.Add(this.lblSockets2);
            this.grpSockets.Controls.Add(this.numFanConnection);
            this.grpSockets.Controls.Add(this.lblSockets3);
            this.grpSockets.Controls.Add(this.label3);
            this.grpSockets.Controls.Add(this.numSocketFreezer);
            this.grpSockets.Controls.Add(this.numSockets2);
            this.grpSockets.Controls.Add(this.numCookingHood);
            this.grpSockets.Controls.Add(this.numSockets3);
            this.grpSockets.Controls.Add(this.lblFan);
            this.grpSockets.Controls.Add(this.lblCookingHood);
            this.grpSockets.Controls.Add(this.numSocketsIron);
            this.grpSockets.Controls.Add(this.lblSocketsIron);
            this.grpSockets.Controls.Add(this.numSockets);
            this.grpSockets.Controls.Add(this.lblSockets);
            resources.ApplyResources(this.grpSockets, "grpSockets");
            this.grpSockets.Name = "grpSockets";
            this.grpSockets.TabStop = false;
            // 
            // lblSockets2
            // 
            resources.ApplyResources(this.lblSockets2, "lblSockets2");
            this.lblSockets2.Name = "lblSockets2";
            // 
            // numFanConnection
            // 
            this.numFanConnection.BackColor = System.Drawing.Color.Transparent;
            this.numFanConnection.DecimalPlaces = 0;
            resources.ApplyResources(this.numFanConnection, "numFanConnection");
            this.numFanConnection.MaxValue = 10000D;
            this.numFanConnection.Name = "numFanConnection";
            this.numFanConnection.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblSockets3
            // 
            resources.ApplyResources(this.lblSockets3, "lblSockets3");
            this.lblSockets3.Name = "lblSockets3";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // numSocketFreezer
            // 
            this.numSocketFreezer.BackColor = System.Drawing.Color.Transparent;
            this.numSocketFreezer.DecimalPlaces = 0;
            resources.ApplyResources(this.numSocketFreezer, "numSocketFreezer");
            this.numSocketFreezer.MaxValue = 10000D;
            this.numSocketFreezer.Name = "numSocketFreezer";
            this.numSocketFreezer.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // numSockets2
            // 
            this.numSockets2.BackColor = System.Drawing.Color.Transparent;
            this.numSockets2.DecimalPlaces = 0;
            resources.ApplyResources(this.numSockets2, "numSockets2");
            this.numSockets2.MaxValue = 10000D;
            this.numSockets2.Name = "numSockets2";
            this.numSockets2.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // numCookingHood
            // 
            this.numCookingHood.BackColor = System.Drawing.Color.Transparent;
            this.numCookingHood.DecimalPlaces = 0;
            resources.ApplyResources(this.numCookingHood, "numCookingHood");
            this.numCookingHood.MaxValue = 10000D;
            this.numCookingHood.Name = "numCookingHood";
            this.numCookingHood.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // numSockets3
            // 
            this.numSockets3.BackColor = System.Drawing.Color.Transparent;
            this.numSockets3.DecimalPlaces = 0;
            resources.ApplyResources(this.numSockets3, "numSockets3");
            this.numSockets3.MaxValue = 10000D;
            this.numSockets3.Name = "numSockets3";
            this.numSockets3.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblFan
            // 
            resources.ApplyResources(this.lblFan, "lblFan");
            this.lblFan.Name = "lblFan";
            // 
            // lblCookingHood
            // 
            resources.ApplyResources(this.lblCookingHood, "lblCookingHood");
            this.lblCookingHood.Name = "lblCookingHood";
            // 
            // numSocketsIron
            // 
            this.numSocketsIron.BackColor = System.Drawing.Color.Transparent;
            this.numSocketsIron.DecimalPlaces = 0;
            resources.ApplyResources(this.numSocketsIron, "numSocketsIron");
            this.numSocketsIron.MaxValue = 10000D;
            this.numSocketsIron.Name = "numSocketsIron";
            this.numSocketsIron.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblSocketsIron
            // 
            resources.ApplyResources(this.lblSocketsIron, "lblSocketsIron");
            this.lblSocketsIron.Name = "lblSocketsIron";
            // 
            // numSockets
            // 
            this.numSockets.BackColor = System.Drawing.Color.Transparent;
            this.numSockets.DecimalPlaces = 0;
            resources.ApplyResources(this.numSockets, "numSockets");
            this.numSockets.MaxValue = 10000D;
            this.numSockets.Name = "numSockets";
            this.numSockets.ValueChanged += new System.EventHandler(this.itemCount_Changed);
            // 
            // lblSockets
            // 
            resources.ApplyResources(this.lblSockets, "lblSockets");
            this.lblSockets.Name = "lblSockets";
            // 
            // tabPlus
            // 
            this.tabPlus.Controls.Add(this.grpPlus);
            resources.ApplyResources(this.tabPlus, "tabPlus");
            this.tabPlus.Name = "tabPlus";
            this.tabPlus.UseVisualStyleBackColor = true;
            // 
            // grpPlus
            // 
            this.grpPlus.Controls.Add(this.numPresence);
            this.grpPlus.Controls.Add(this.lblPresence);
            this.grpPlus.Controls.Add(this.numMotionDetectors);
            this.grpPlus.Controls.Add(this.numScenes);
            this.grpPlus.Controls.Add(this.lblMotionDetectors);
            this.grpPlus.Controls.Add(this.lblLock);
            this.grpPlus.Controls.Add(this.lblScene);
            this.grpPlus.Controls.Add(this.numLock);
            this.grpPlus.Controls.Add(this.numDimState);
            this.grpPlus.Controls.Add(this.lblSwitch);
            this.grpPlus.Controls.Add(this.numDim);
            this.grpPlus.Controls.Add(this.numSwitchP);
            this.grpPlus.Controls.Add(this.lblDimState);
            this.grpPlus.Controls.Add(this.lblSwitchState);
            this.grpPlus.Controls.Add(this.lblDim);
            this.grpPlus.Controls.Add(this.numState);
            resources.ApplyResources(this.grpPlus, "grpPlus");
            this.grpPlus.Name = "grpPlus";
            this.grpPlus.TabStop = false;
            // 
            // numPresence
            // 
            this.numPresence.BackColor = System.Drawing.Color.Transparent;
            this.numPresence.DecimalPlaces = 0;
            resources.ApplyResources(this.numPresence, "numPresence");
            this.numPresence.MaxValue = 10000D;
            this.numPresence.Name = "numPresence";
            // 
            // lblPresence
            // 
            resources.ApplyResources(this.lblPresence, "lblPresence");
            this.lblPresence.Name = "lblPresence";
            // 
            // numMotionDetectors
            // 
            this.numMotionDetectors.BackColor = System.Drawing.Color.Transparent;
            this.numMotionDetectors.DecimalPlaces = 0;
            resources.ApplyResources(this.numMotionDetectors, "numMotionDetectors");
            this.numMotionDetectors.MaxValue = 10000D;
            this.numMotionDetectors.Name = "numMotionDetectors";
            // 
            // numScenes
            // 
            this.numScenes.BackColor = System.Drawing.Color.Transparent;
            this.numScenes.DecimalPlaces = 0;
            resources.ApplyResources(this.numScenes, "numScenes");
            this.numScenes.MaxValue = 10000D;
            this.numScenes.Name = "numScenes";
            // 
            // lblMotionDetectors
            // 
            resources.ApplyResources(this.lblMotionDetectors, "lblMotionDetectors");
            this.lblMotionDetectors.Name = "lblMotionDetectors";
            // 
            // lblLock
            // 
            resources.ApplyResources(this.lblLock, "lblLock");
            this.lblLock.Name = "lblLock";
            // 
            // lblScene
            // 
            resources.ApplyResources(this.lblScene, "lblScene");
            this.lblScene.Name = "lblScene";
            // 
            // numLock
            // 
            this.numLock.BackColor = System.Drawing.Color.Transparent;
            this.numLock.DecimalPlaces = 0;
            resources.ApplyResources(this.numLock, "numLock");
            this.numLock.MaxValue = 10000D;
            this.numLock.Name = "numLock";
            // 
            // numDimState
            // 
            this.numDimState.BackColor = System.Drawing.Color.Transparent;
            this.numDimState.DecimalPlaces = 0;
            resources.ApplyResources(this.numDimState, "numDimState");
            this.numDimState.MaxValue = 10000D;
            this.numDimState.Name = "numDimState";
            // 
            // lblSwitch
            // 
            resources.ApplyResources(this.lblSwitch, "lblSwitch");
            this.lblSwitch.Name = "lblSwitch";
            // 
            // numDim
            // 
            this.numDim.BackColor = System.Drawing.Color.Transparent;
            this.numDim.DecimalPlaces = 0;
            resources.ApplyResources(this.numDim, "numDim");
            this.numDim.MaxValue = 10000D;
            this.numDim.Name = "numDim";
            // 
            // numSwitchP
            // 
            this.numSwitchP.BackColor = System.Drawing.Color.Transparent;
            this.numSwitchP.DecimalPlaces = 0;
            resources.ApplyResources(this.numSwitchP, "numSwitchP");
            this.numSwitchP.MaxValue = 10000D;
            this.numSwitchP.Name = "numSwitchP";
            // 
            // lblDimState
            // 
            resources.ApplyResources(this.lblDimState, "lblDimState");
            this.lblDimState.Name = "lblDimState";
            // 
            // lblSwitchState
            // 
            resources.ApplyResources(this.lblSwitchState, "lblSwitchState");
            this.lblSwitchState.Name = "lblSwitchState";
            // 
            // lblDim
            // 
            resources.ApplyResources(this.lblDim, "lblDim");
            this.lblDim.Name = "lblDim";
            // 
            // numState
            // 
            this.numState.BackColor = System.Drawing.Color.Transparent;
            this.numState.DecimalPlaces = 0;
            resources.ApplyResources(this.numState, "numState");
            this.numState.MaxValue = 10000D;
            this.numState.Name = "numState";
            // 
            // tabAdditional
            // 
            this.tabAdditional.Controls.Add(this.grpSecurity);
            this.tabAdditional.Controls.Add(this.grpSunProtection);
            this.tabAdditional.Controls.Add(this.grpClimate);
            this.tabAdditional.Controls.Add(this.grpSwitchableSockets);
            resources.ApplyResources(this.tabAdditional, "tabAdditional");
            this.tabAdditional.Name = "tabAdditional";
            this.tabAdditional.UseVisualStyleBackColor = true;
            // 
            // grpSecurity
            // 
            this.grpSecurity.Controls.Add(this.lblFireAlarm);
            this.grpSecurity.Controls.Add(this.label24);
            this.grpSecurity.Controls.Add(this.numSecurityPresenceTest);
            this.grpSecurity.Controls.Add(this.lblSecurityPresence);
            this.grpSecurity.Controls.Add(this.numSecurityWindowSensor);
            this.grpSecurity.Controls.Add(this.lblSecurityPresenceTest);
            this.grpSecurity.Controls.Add(this.numSecurityMotion);
            this.grpSecurity.Controls.Add(this.lblSecurityMotion);
            this.grpSecurity.Controls.Add(this.numFireAlarm);
            this.grpSecurity.Controls.Add(this.numSecurityPresence);
            resources.ApplyResources(this.grpSecurity, "grpSecurity");
            this.grpSecurity.Name = "grpSecurity";
            this.grpSecurity.TabStop = false;
            // 
            // lblFireAlarm
            // 
            resources.ApplyResources(this.lblFireAlarm, "lblFireAlarm");
            this.lblFireAlarm.Name = "lblFireAlarm";
            // 
            // label24
            // 
            resources.ApplyResources(this.label24, "label24");
            this.label24.Name = "label24";
            // 
            // numSecurityPresenceTest
            // 
            this.numSecurityPresenceTest.BackColor = System.Drawing.Color.Transparent;
            this.numSecurityPresenceTest.DecimalPlaces = 0;
            resources.ApplyResources(this.numSecurityPresenceTest, "numSecurityPresenceTest");
            this.numSecurityPresenceTest.MaxValue = 10000D;
            this.numSecurityPresenceTest.Name = "numSecurityPresenceTest";
            // 
            // lblSecurityPresence
            // 
            resources.ApplyResources(this.lblSecurityPresence, "lblSecurityPresence");
            this.lblSecurityPresence.Name = "lblSecurityPresence";
            // 
            // numSecurityWindowSensor
            // 
            this.numSecurityWindowSensor.BackColor = System.Drawing.Color.Transparent;
            this.numSecurityWindowSensor.DecimalPlaces = 0;
            resources.ApplyResources(this.numSecurityWindowSensor, "numSecurityWindowSensor");
            this.numSecurityWindowSensor.MaxValue = 10000D;
            this.numSecurityWindowSensor.Name = "numSecurityWindowSensor";
            // 
            // lblSecurityPresenceTest
            // 
            resources.ApplyResources(this.lblSecurityPresenceTest, "lblSecurityPresenceTest");
            this.lblSecurityPresenceTest.Name = "lblSecurityPresenceTest";
            // 
            // numSecurityMotion
            // 
            this.numSecurityMotion.BackColor = System.Drawing.Color.Transparent;
            this.numSecurityMotion.DecimalPlaces = 0;
            resources.ApplyResources(this.numSecurityMotion, "numSecurityMotion");
            this.numSecurityMotion.MaxValue = 10000D;
            this.numSecurityMotion.Name = "numSecurityMotion";
            // 
            // lblSecurityMotion
            // 
            resources.ApplyResources(this.lblSecurityMotion, "lblSecurityMotion");
            this.lblSecurityMotion.Name = "lblSecurityMotion";
            // 
            // numFireAlarm
            // 
            this.numFireAlarm.BackColor = System.Drawing.Color.Transparent;
            this.numFireAlarm.DecimalPlaces = 0;
            resources.ApplyResources(this.numFireAlarm, "numFireAlarm");
            this.numFireAlarm.MaxValue = 10000D;
            this.numFireAlarm.Name = "numFireAlarm";
            // 
            // numSecurityPresence
            // 
            this.numSecurityPresence.BackColor = System.Drawing.Color.Transparent;
            this.numSecurityPresence.DecimalPlaces = 0;
            resources.ApplyResources(this.numSecurityPresence, "numSecurityPresence");
            this.numSecurityPresence.MaxValue = 10000D;
            this.numSecurityPresence.Name = "numSecurityPresence";
            // 
            // grpSunProtection
            // 
            this.grpSunProtection.Controls.Add(this.lblSunProtectionMovement);
            this.grpSunProtection.Controls.Add(this.lblSunProtectionScene);
            this.grpSunProtection.Controls.Add(this.numSunProtectionSetPos);
            this.grpSunProtection.Controls.Add(this.lblSunProtectionPos);
            this.grpSunProtection.Controls.Add(this.numSunProtectionScene);
            this.grpSunProtection.Controls.Add(this.lblSunProtectionSetPos);
            this.grpSunProtection.Controls.Add(this.numSunProtectionLock);
            this.grpSunProtection.Controls.Add(this.lblSunProtectionLock);
            this.grpSunProtection.Controls.Add(this.numSunProtectionMovement);
            this.grpSunProtection.Controls.Add(this.numSunProtectionPos);
            resources.ApplyResources(this.grpSunProtection, "grpSunProtection");
            this.grpSunProtection.Name = "grpSunProtection";
            this.grpSunProtection.TabStop = false;
            // 
            // lblSunProtectionMovement
            // 
            resources.ApplyResources(this.lblSunProtectionMovement, "lblSunProtectionMovement");
            this.lblSunProtectionMovement.Name = "lblSunProtectionMovement";
            // 
            // lblSunProtectionScene
            // 
            resources.ApplyResources(this.lblSunProtectionScene, "lblSunProtectionScene");
            this.lblSunProtectionScene.Name = "lblSunProtectionScene";
            // 
            // numSunProtectionSetPos
            // 
            this.numSunProtectionSetPos.BackColor = System.Drawing.Color.Transparent;
            this.numSunProtectionSetPos.DecimalPlaces = 0;
            resources.ApplyResources(this.numSunProtectionSetPos, "numSunProtectionSetPos");
            this.numSunProtectionSetPos.MaxValue = 10000D;
            this.numSunProtectionSetPos.Name = "numSunProtectionSetPos";
            // 
            // lblSunProtectionPos
            // 
            resources.ApplyResources(this.lblSunProtectionPos, "lblSunProtectionPos");
            this.lblSunProtectionPos.Name = "lblSunProtectionPos";
            // 
            // numSunProtectionScene
            // 
            this.numSunProtectionScene.BackColor = System.Drawing.Color.Transparent;
            this.numSunProtectionScene.DecimalPlaces = 0;
            resources.ApplyResources(this.numSunProtectionScene, "numSunProtectionScene");
            this.numSunProtectionScene.MaxValue = 10000D;
            this.numSunProtectionScene.Name = "numSunProtectionScene";
            // 
            // lblSunProtectionSetPos
            // 
            resources.ApplyResources(this.lblSunProtectionSetPos, "lblSunProtectionSetPos");
            this.lblSunProtectionSetPos.Name = "lblSunProtectionSetPos";
            // 
            // numSunProtectionLock
            // 
            this.numSunProtectionLock.BackColor = System.Drawing.Color.Transparent;
            this.numSunProtectionLock.DecimalPlaces = 0;
            resources.ApplyResources(this.numSunProtectionLock, "numSunProtectionLock");
            this.numSunProtectionLock.MaxValue = 10000D;
            this.numSunProtectionLock.Name = "numSunProtectionLock";
            // 
            // lblSunProtectionLock
            // 
            resources.ApplyResources(this.lblSunProtectionLock, "lblSunProtectionLock");
            this.lblSunProtectionLock.Name = "lblSunProtectionLock";
            // 
            // numSunProtectionMovement
            // 
            this.numSunProtectionMovement.BackColor = System.Drawing.Color.Transparent;
            this.numSunProtectionMovement.DecimalPlaces = 0;
            resources.ApplyResources(this.numSunProtectionMovement, "numSunProtectionMovement");
            this.numSunProtectionMovement.MaxValue = 10000D;
            this.numSunProtectionMovement.Name = "numSunProtectionMovement";
            // 
            // numSunProtectionPos
            // 
            this.numSunProtectionPos.BackColor = System.Drawing.Color.Transparent;
            this.numSunProtectionPos.DecimalPlaces = 0;
            resources.ApplyResources(this.numSunProtectionPos, "numSunProtectionPos");
            this.numSunProtectionPos.MaxValue = 10000D;
            this.numSunProtectionPos.Name = "numSunProtectionPos";
            // 
            // grpClimate
            // 
            this.grpClimate.Controls.Add(this.lblTemperatureControl);
            this.grpClimate.Controls.Add(this.lblCLimateWindowSensor);
            this.grpClimate.Controls.Add(this.numValveControl);
            this.grpClimate.Controls.Add(this.lblCO2Sensor);
            this.grpClimate.Controls.Add(this.numClimateWindowSensor);
            this.grpClimate.Controls.Add(this.lblValveControl);
            this.grpClimate.Controls.Add(this.numClimatePresence);
            this.grpClimate.Controls.Add(this.lblClimatePresence);
            this.grpClimate.Controls.Add(this.numTemperatureControl);
            this.grpClimate.Controls.Add(this.numCO2Sensor);
            resources.ApplyResources(this.grpClimate, "grpClimate");
            this.grpClimate.Name = "grpClimate";
            this.grpClimate.TabStop = false;
            // 
            // lblTemperatureControl
            // 
            resources.ApplyResources(this.lblTemperatureControl, "lblTemperatureControl");
            this.lblTemperatureControl.Name = "lblTemperatureControl";
            // 
            // lblCLimateWindowSensor
            // 
            resources.ApplyResources(this.lblCLimateWindowSensor, "lblCLimateWindowSensor");
            this.lblCLimateWindowSensor.Name = "lblCLimateWindowSensor";
            // 
            // numValveControl
            // 
            this.numValveControl.BackColor = System.Drawing.Color.Transparent;
            this.numValveControl.DecimalPlaces = 0;
            resources.ApplyResources(this.numValveControl, "numValveControl");
            this.numValveControl.MaxValue = 10000D;
            this.numValveControl.Name = "numValveControl";
            // 
            // lblCO2Sensor
            // 
            resources.ApplyResources(this.lblCO2Sensor, "lblCO2Sensor");
            this.lblCO2Sensor.Name = "lblCO2Sensor";
            // 
            // numClimateWindowSensor
            // 
            this.numClimateWindowSensor.BackColor = System.Drawing.Color.Transparent;
            this.numClimateWindowSensor.DecimalPlaces = 0;
            resources.ApplyResources(this.numClimateWindowSensor, "numClimateWindowSensor");
            this.numClimateWindowSensor.MaxValue = 10000D;
            this.numClimateWindowSensor.Name = "numClimateWindowSensor";
            // 
            // lblValveControl
            // 
            resources.ApplyResources(this.lblValveControl, "lblValveControl");
            this.lblValveControl.Name = "lblValveControl";
            // 
            // numClimatePresence
            // 
            this.numClimatePresence.BackColor = System.Drawing.Color.Transparent;
            this.numClimatePresence.DecimalPlaces = 0;
            resources.ApplyResources(this.numClimatePresence, "numClimatePresence");
            this.numClimatePresence.MaxValue = 10000D;
            this.numClimatePresence.Name = "numClimatePresence";
            // 
            // lblClimatePresence
            // 
            resources.ApplyResources(this.lblClimatePresence, "lblClimatePresence");
            this.lblClimatePresence.Name = "lblClimatePresence";
            // 
            // numTemperatureControl
            // 
            this.numTemperatureControl.BackColor = System.Drawing.Color.Transparent;
            this.numTemperatureControl.DecimalPlaces = 0;
            resources.ApplyResources(this.numTemperatureControl, "numTemperatureControl");
            this.numTemperatureControl.MaxValue = 10000D;
            this.numTemperatureControl.Name = "numTemperatureControl";
            // 
            // numCO2Sensor
            // 
            this.numCO2Sensor.BackColor = System.Drawing.Color.Transparent;
            this.numCO2Sensor.DecimalPlaces = 0;
            resources.ApplyResources(this.numCO2Sensor, "numCO2Sensor");
            this.numCO2Sensor.MaxValue = 10000D;
            this.numCO2Sensor.Name = "numCO2Sensor";
            // 
            // grpSwitchableSockets
            // 
            this.grpSwitchableSockets.Controls.Add(this.numSwitchableFreezer);
            this.grpSwitchableSockets.Controls.Add(this.lblSwitchableWarmWater);
            this.grpSwitchableSockets.Controls.Add(this.lblSwitchableDryer);
            this.grpSwitchableSockets.Controls.Add(this.numSwitchableHeatingDevice);
            this.grpSwitchableSockets.Controls.Add(this.lblSwitchableFreezer);
            this.grpSwitchableSockets.Controls.Add(this.lblSwitchableWashingMachine);
            this.grpSwitchableSockets.Controls.Add(this.numSwitchableDryer);
            this.grpSwitchableSockets.Controls.Add(this.lblSwitchableHeatingDevice);
            this.grpSwitchableSockets.Controls.Add(this.numSwitchableDishWasher);
            this.grpSwitchableSockets.Controls.Add(this.lblSwitchableDishWasher);
            this.grpSwitchableSockets.Controls.Add(this.numSwitchableWarmWater);
            this.grpSwitchableSockets.Controls.Add(this.numSwitchableWashingMachine);
            resources.ApplyResources(this.grpSwitchableSockets, "grpSwitchableSockets");
            this.grpSwitchableSockets.Name = "grpSwitchableSockets";
            this.grpSwitchableSockets.TabStop = false;
            // 
            // numSwitchableFreezer
            // 
            this.numSwitchableFreezer.BackColor = System.Drawing.Color.Transparent;
            this.numSwitchableFreezer.DecimalPlaces = 0;
            resources.ApplyResources(this.numSwitchableFreezer, "numSwitchableFreezer");
            this.numSwitchableFreezer.MaxValue = 10000D;
            this.numSwitchableFreezer.Name = "numSwitchableFreezer";
            // 
            // lblSwitchableWarmWater
            // 
            resources.ApplyResources(this.lblSwitchableWarmWater, "lblSwitchableWarmWater");
            this.lblSwitchableWarmWater.Name = "lblSwitchableWarmWater";
            // 
            // lblSwitchableDryer
            // 
            resources.ApplyResources(this.lblSwitchableDryer, "lblSwitchableDryer");
            this.lblSwitchableDryer.Name = "lblSwitchableDryer";
            // 
            // numSwitchableHeatingDevice
            // 
            this.numSwitchableHeatingDevice.BackColor = System.Drawing.Color.Transparent;
            this.numSwitchableHeatingDevice.DecimalPlaces = 0;
            resources.ApplyResources(this.numSwitchableHeatingDevice, "numSwitchableHeatingDevice");
            this.numSwitchableHeatingDevice.MaxValue = 10000D;
            this.numSwitchableHeatingDevice.Name = "numSwitchableHeatingDevice";
            // 
            // lblSwitchableFreezer
            // 
            resources.ApplyResources(this.lblSwitchableFreezer, "lblSwitchableFreezer");
            this.lblSwitchableFreezer.Name = "lblSwitchableFreezer";
            // 
            // lblSwitchableWashingMachine
            // 
            resources.ApplyResources(this.lblSwitchableWashingMachine, "lblSwitchableWashingMachine");
            this.lblSwitchableWashingMachine.Name = "lblSwitchableWashingMachine";
            // 
            // numSwitchableDryer
            // 
            this.numSwitchableDryer.BackColor = System.Drawing.Color.Transparent;
            this.numSwitchableDryer.DecimalPlaces = 0;
            resources.ApplyResources(this.numSwitchableDryer, "numSwitchableDryer");
            this.numSwitchableDryer.MaxValue = 10000D;
            this.numSwitchableDryer.Name = "numSwitchableDryer";
            // 
            // lblSwitchableHeatingDevice
            // 
            resources.ApplyResources(this.lblSwitchableHeatingDevice, "lblSwitchableHeatingDevice");
            this.lblSwitchableHeatingDevice.Name = "lblSwitchableHeatingDevice";
            // 
            // numSwitchableDishWasher
            // 
            this.numSwitchableDishWasher.BackColor = System.Drawing.Color.Transparent;
            this.numSwitchableDishWasher.DecimalPlaces = 0;
            resources.ApplyResources(this.numSwitchableDishWasher, "numSwitchableDishWasher");
            this.numSwitchableDishWasher.MaxValue = 10000D;
            this.numSwitchableDishWasher.Name = "numSwitchableDishWasher";
            // 
            // lblSwitchableDishWasher
            // 
            resources.ApplyResources(this.lblSwitchableDishWasher, "lblSwitchableDishWasher");
            this.lblSwitchableDishWasher.Name = "lblSwitchableDishWasher";
            // 
            // numSwitchableWarmWater
            // 
            this.numSwitchableWarmWater.BackColor = System.Drawing.Color.Transparent;
            this.numSwitchableWarmWater.DecimalPlaces = 0;
            resources.ApplyResources(this.numSwitchableWarmWater, "numSwitchableWarmWater");
            this.numSwitchableWarmWater.MaxValue = 10000D;
            this.numSwitchableWarmWater.Name = "numSwitchableWarmWater";
            // 
            // numSwitchableWashingMachine
            // 
            this.numSwitchableWashingMachine.BackColor = System.Drawing.Color.Transparent;
            this.numSwitchableWashingMachine.DecimalPlaces = 0;
            resources.ApplyResources(this.numSwitchableWashingMachine, "numSwitchableWashingMachine");
            this.numSwitchableWashingMachine.MaxValue = 10000D;
            this.numSwitchableWashingMachine.Name = "numSwitchableWashingMachine";
            // 
            // roomPreview
            // 
            this.roomPreview.AllowZoom = false;
            resources.ApplyResources(this.roomPreview, "roomPreview");
            this.roomPreview.BackColor = System.Drawing.Color.White;
            this.roomPreview.DisablePainting = false;
            this.roomPreview.DrawGraphics = false;
            this.roomPreview.HideLineWidth = false;
            this.roomPreview.Name = "roomPreview";
            this.roomPreview.Loaded += new System.EventHandler(this.roomPreview_Loaded);
            this.roomPreview.Load += new System.EventHandler(this.roomPreview_Load);
            // 
            // PowerPlanWizard
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.grpBuildingTree);
            this.Name = "PowerPlanWizard";
            this.grpBuildingTree.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.tabEquipment.ResumeLayout(false);
            this.tabSettings.ResumeLayout(false);
            this.grpRepresentation.ResumeLayout(false);
            this.grpRepresentation.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSymbolWidth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSymbolHeight)).EndInit();
            this.Ausstattung.ResumeLayout(false);
            this.Ausstattung.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numHeightLampWall)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistanceSwitchesDoor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeightSwitchs)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numHeightSockets)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDistanceSocketsEdge)).EndInit();
            this.tabDefault.ResumeLayout(false);
            this.grpDevices.ResumeLayout(false);
            this.grpDevices.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numFreezer)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWashingMachine)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDishwasher)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFridgeFreezer)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMicroWave)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numElectricCooker)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numOven)).EndInit();
            this.grpOthers.ResumeLayout(false);
            this.grpOthers.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitch3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitch2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitch)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLightsWall)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLights)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numRuKCount)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLuKCount)).EndInit();
            this.grpSockets.ResumeLayout(false);
            this.grpSockets.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numFanConnection)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSocketFreezer)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCookingHood)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSocketsIron)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSockets)).EndInit();
            this.tabPlus.ResumeLayout(false);
            this.grpPlus.ResumeLayout(false);
            this.grpPlus.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numPresence)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numMotionDetectors)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numScenes)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numLock)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDimState)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDim)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchP)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numState)).EndInit();
            this.tabAdditional.ResumeLayout(false);
            this.grpSecurity.ResumeLayout(false);
            this.grpSecurity.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSecurityPresenceTest)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSecurityWindowSensor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSecurityMotion)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numFireAlarm)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSecurityPresence)).EndInit();
            this.grpSunProtection.ResumeLayout(false);
            this.grpSunProtection.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSunProtectionSetPos)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSunProtectionScene)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSunProtectionLock)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSunProtectionMovement)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSunProtectionPos)).EndInit();
            this.grpClimate.ResumeLayout(false);
            this.grpClimate.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numValveControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numClimateWindowSensor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numClimatePresence)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numTemperatureControl)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numCO2Sensor)).EndInit();
            this.grpSwitchableSockets.ResumeLayout(false);
            this.grpSwitchableSockets.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableFreezer)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableHeatingDevice)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableDryer)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableDishWasher)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableWarmWater)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numSwitchableWashingMachine)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.roomPreview)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
