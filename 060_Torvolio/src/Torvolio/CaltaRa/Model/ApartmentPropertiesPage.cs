/*
 * Shows and edits an apartment's name, enclosed flag, member rooms and room fill colour inside a
 * dialog page. Name and enclosed flag travel through UpdateDialogData in either direction, while
 * the fill colour is read once when the page is initialised and written back only when the dialog
 * finishes with OK. Room membership is changed directly on the ApartmentProperties as the user
 * ticks room nodes in the tree, and the isFillingTree flag keeps programmatic check changes from
 * being treated as user edits.
 */
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;
using Infragistics.Win.UltraWinTree;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.CaltaRa.Model
{
	public class ApartmentPropertiesPage : CyUserDialogPage
	{
		public ApartmentPropertiesPage()
		{
			InitializeComponent();
		}

		private UltraGroupBox grpCommon;
		private Label lblName;
		private UltraTextEditor txtName;
		private UltraGroupBox grpRooms;
		private UltraTree treeRooms;
		private readonly IContainer components;
		private CheckBox chkIsEnclosed;
		private GroupBox gbRoomColor;
		private Torvolio.CyGUI.Controls.ColorSelection.ColorSelector csRoomColor;
		private bool isFillingTree;


		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();

			base.Dispose(disposing);
		}

		/// <summary>
		/// updateDialogData false copies the properties into the controls and true copies the
		/// controls back; the room colour and room list are not handled here.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// Re-entrancy guard: a nested call made while a transfer is running returns Ignored,
			// and every exit path clears the flag again.
			if (updatingDialogData) return UpdateDialogDataResult.Ignored;
			updatingDialogData = true;
			ApartmentProperties roomProperties = Data as ApartmentProperties;
			if (roomProperties == null) { updatingDialogData = false; return UpdateDialogDataResult.Error; }
			UpdateDialogDataResult result;
			if (!updateDialogData)
			{
				txtName.Text = roomProperties.ObjectName;
				chkIsEnclosed.Checked = roomProperties.IsEnclosed;
				result = UpdateDialogDataResult.DataTransferredToControls;
			}
			else
			{
				roomProperties.ObjectName = txtName.Text;
				roomProperties.IsEnclosed = chkIsEnclosed.Checked;
				result = UpdateDialogDataResult.DataTransferredToBaseObject;
			}
			updatingDialogData = false;
			return result;
		}


		private void InitializeComponent()
		{
			ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ApartmentPropertiesPage));
			this.grpCommon = new UltraGroupBox();
			this.chkIsEnclosed = new CheckBox();
			this.lblName = new Label();
			this.txtName = new UltraTextEditor();
			this.grpRooms = new UltraGroupBox();
			this.treeRooms = new UltraTree();
			gbRoomColor = new System.Windows.Forms.GroupBox();
			csRoomColor = new Torvolio.CyGUI.Controls.ColorSelection.ColorSelector();
			((System.ComponentModel.ISupportInitialize)(this.grpCommon)).BeginInit();
			this.grpCommon.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.txtName)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.grpRooms)).BeginInit();
			this.grpRooms.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.treeRooms)).BeginInit();
			gbRoomColor.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.chkIsEnclosed);
			this.grpCommon.Controls.Add(this.lblName);
			this.grpCommon.Controls.Add(this.txtName);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name = "grpCommon";
			// 
			// chkIsEnclosed
			// 
			resources.ApplyResources(this.chkIsEnclosed, "chkIsEnclosed");
			this.chkIsEnclosed.Name = "chkIsEnclosed";
			this.chkIsEnclosed.UseVisualStyleBackColor = true;
			// 
			// lblName
			// 
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// txtName
			// 
			resources.ApplyResources(this.txtName, "txtName");
			this.txtName.Name = "txtName";
			// 
			// grpRooms
			// 
			this.grpRooms.Controls.Add(this.treeRooms);
			resources.ApplyResources(this.grpRooms, "grpRooms");
			this.grpRooms.Name = "grpRooms";
			// 
			// treeRooms
			// 
			resources.ApplyResources(this.treeRooms, "treeRooms");
			this.treeRooms.Name = "treeRooms";
			this.treeRooms.AfterCheck += this.treeRooms_AfterCheck;
			// 
			// gbRoomColor
			// 
			gbRoomColor.Controls.Add(csRoomColor);
			resources.ApplyResources(gbRoomColor, "gbRoomColor");
			gbRoomColor.Name = "gbRoomColor";
			gbRoomColor.TabStop = false;
			// 
			// csRoomColor
			// 
			csRoomColor.Color = System.Drawing.Color.White;
			resources.ApplyResources(csRoomColor, "csRoomColor");
			csRoomColor.Name = "csRoomColor";
			// 
			// ApartmentPropertiesPage
			// 
			this.Controls.Add(gbRoomColor);
			this.Controls.Add(this.grpRooms);
			this.Controls.Add(this.grpCommon);
			this.Name = "ApartmentPropertiesPage";
			resources.ApplyResources(this, "$this");
			((System.ComponentModel.ISupportInitialize)(this.grpCommon)).EndInit();
			this.grpCommon.ResumeLayout(false);
			this.grpCommon.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.txtName)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.grpRooms)).EndInit();
			this.grpRooms.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.treeRooms)).EndInit();
			gbRoomColor.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}

		#region OnInitDialogPage

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			base.OnInitDialogPage(sender, e);

			// Stays set until the tree is fully built, so that checking nodes below does not run
			// treeRooms_AfterCheck and add rooms a second time.
			isFillingTree = true;
			ApartmentProperties apartmentProperties = Data as ApartmentProperties;

			// Falls back to the active document's current building; for an existing apartment the
			// apartment's parent is used instead, and if that parent is not a BBuilding the
			// building becomes null and the tree stays empty.
			BBuilding building = AECManager.GetEnvironment(CyCore.Application.ActiveDocument).CurrentBuilding;

			if (apartmentProperties != null)
			{
				csRoomColor.Color = apartmentProperties.RoomRepresentationFillProperties.FillColor;
				var apartment = apartmentProperties.Parent as BApartment;
				if (apartment != null)
					building = apartment.Parent as BBuilding;
			}

			if (building != null)
			{
				UltraTreeNode buildingNode = treeRooms.Nodes.Add(building.ObjectGuid.ToString(), building.Props.ObjectName);
				foreach (BStory story in building.Stories)
				{
					UltraTreeNode storyNode = buildingNode.Nodes.Add(story.ObjectGuid.ToString(), story.Props.ObjectName);
					foreach (BRoom room in story.Rooms)
					{
						UltraTreeNode roomNode = storyNode.Nodes.Add(room.ObjectGuid.ToString(), room.Props.ObjectName);
						// Only room nodes get a checkbox and a room Tag; building and story nodes
						// are plain grouping nodes.
						roomNode.Override.NodeStyle = NodeStyle.CheckBox;
						roomNode.Tag = room;
						if (apartmentProperties != null)
						{
							if (apartmentProperties.Rooms.Contains(room))
							{
								roomNode.CheckedState = CheckState.Checked;
							}
							else  if (room.Props.Apartment != null && apartmentProperties.Parent != room.Props.Apartment)
							{
								// A room owned by another apartment is labelled with that owner,
								// e.g. "Kitchen" in unit "W2" shows as "Kitchen (W2)".
								roomNode.Text = roomNode.Text + " (" + room.Props.Apartment.Props.ObjectName + ")";
							}
						}
					}

				}
			}

			isFillingTree = false;
		}

		/// <summary>
		/// Runs only for OK; on cancel the colour picked in csRoomColor is discarded.
		/// </summary>
		protected override void OnFinishingDialogPage(object sender, CyFinishDialogEventArgs e)
		{
			if (e.Result == DialogResult.OK)
			{
				ApartmentProperties apartmentProperties = Data as ApartmentProperties;
				if (apartmentProperties != null)
				{
					apartmentProperties.RoomRepresentationFillProperties.FillColor = csRoomColor.Color;
				}
				
			}
		}

		#endregion

		#region Events


		private void treeRooms_AfterCheck (object sender, NodeEventArgs e)
		{
			// Skips check changes made while the tree is filled or while a refused room is
			// unchecked below.
			if (isFillingTree) return;
			ApartmentProperties apartmentProperties = Data as ApartmentProperties;
			if (apartmentProperties == null) return;

			if (e.TreeNode.Tag is BRoom)
			{
				if (e.TreeNode.CheckedState == CheckState.Checked)
				{
					BRoom room = e.TreeNode.Tag as BRoom;
					bool addRoom = true;
					// Every apartment of the building that already holds the room asks once; a
					// single No unchecks the node and keeps the room out, while Yes adds it
					// without removing it from the other apartment.
					foreach (BApartment apartment in room.Building.Apartments)
					{
						if (apartment.Props.Rooms.Contains(room))
						{
							if (MessageBox.Show(
								string.Format(ResourceHelper.GetString("msgRoomExists"), apartment.Props.ObjectName), // Raum gehört zur Wohneinheit
								ResourceHelper.GetString("strCaptionRoomExists"),
								MessageBoxButtons.YesNo) ==
								DialogResult.No)
							{
								// The flag stops this programmatic uncheck from re-entering the
								// handler and running the Remove branch.
								isFillingTree = true;
								e.TreeNode.CheckedState = CheckState.Unchecked;
								isFillingTree = false;
								addRoom = false;
							}
						}
					}
					if (addRoom)
						apartmentProperties.Rooms.Add(room);
				}
				else
				{
					apartmentProperties.Rooms.Remove(e.TreeNode.Tag as BRoom);
				}
			}

			// Raised for every handled check change, including ones on nodes that are not rooms.
			OnDialogPageChanged(sender, e);
		}

		#endregion
	}
}
