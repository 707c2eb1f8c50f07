/*
 * Provides a dialog page where the user picks the rooms to export and the area and volume options.
 * The page shows a checkbox tree of buildings, stories and rooms taken from the active document.
 * Checking a node pushes the state down to every descendant, adds or removes the room GUIDs in the
 * bound data's Rooms list right away, and then recomputes each ancestor as Checked, Unchecked or
 * Indeterminate. The two option checkboxes are exchanged separately through UpdateDialogData. A
 * page built with preInitialize set only caches its size and text, and finishes building its
 * controls in PostInitialize.
 */
using System;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyGUI.Base;
using Brivelin.CyCore.Export;
using Infragistics.Win.UltraWinTree;
using Brivelin.PrilaZo.Configuration;
using Brivelin.CyCore.Datum;
using Brivelin.CyCore.Text;
using Brivelin.CyAEC;
using Brivelin.CyAEC.Model;
using Brivelin.CyAEC.Collections;

namespace Brivelin.PlugIns.Quantities.Export
{
	public partial class RoomBookDin277Page : QuantitiesDialogPage
	{
		#region MEMBERS

		UltraTree projectTree;
		ReportDataControl reportDataControl1;
		Button btnSelectNothing;
		Button btnSelectAll;
		Infragistics.Win.Misc.UltraGroupBox grpRooms;
		System.ComponentModel.IContainer components;
		CheckBox cbShowArea;
		CheckBox cbShowVolume;
		/// <summary>
		/// Set while code changes check states, so that the AfterCheck events those changes raise
		/// are ignored.
		/// </summary>
		bool updatingTree = false;

		#endregion

		#region INITIALIZE / FINALIZE

		/// <summary>
		/// Standard ctor.
		/// </summary>
		public RoomBookDin277Page() : this( false )
		{
		}

		/// <summary>
		/// Alternative ctor.
		/// </summary>
		/// <param name="preInitialize">If this value is true, the page performs a prefetch of all
		///   resources and data. This enables the plugin to layout all pages and show a dialog containing
		///   all pages without taking much time for preparation.</param>
		/// <remarks>
		/// If you pass a value and true, the initialization of components is not finished.
		/// The object is only partly usable and must not be used in any other context than
		/// within 'CyExportDialog'!
		/// </remarks>
		public RoomBookDin277Page( bool preInitialize )
		{
			// In this mode only the size and caption from resources are cached; the controls are
			// built later, when PostInitialize calls InitializePage.
			if ( preInitialize )
			{
				preInitialized = true;

				System.Resources.ResourceManager resources = new System.Resources.ResourceManager( typeof( RoomBookDin277Page ) );
				preInitSize = ( System.Drawing.Size )( resources.GetObject( "$this.Size" ) );
				preInitText = resources.GetString( "$this.Text" );
				return;
			}

			InitializePage();
		}

		/// <summary>
		/// Overidden to free resources used by this object.
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose( bool disposing )
		{
			if ( disposing && ( components != null ) )
				components.Dispose();
				
			base.Dispose( disposing );
		}
		#endregion

		#region WINDOWS FORM DESIGNER GENERATED CODE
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
			this.reportDataControl1 = new Brivelin.CyCore.Export.ReportDataControl();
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
			this.projectTree.AfterCheck += new Infragistics.Win.UltraWinTree.AfterNodeChangedEventHandler(this.projectTree_AfterCheck);
			// 
			// btnSelectNothing
			// 
			resources.ApplyResources(this.btnSelectNothing, "btnSelectNothing");
			this.btnSelectNothing.Name = "btnSelectNothing";
			this.btnSelectNothing.Click += new System.EventHandler(this.btnSelectAllOrNothing_Click);
			// 
			// btnSelectAll
			// 
			resources.ApplyResources(this.btnSelectAll, "btnSelectAll");
			this.btnSelectAll.Name = "btnSelectAll";
			this.btnSelectAll.Click += new System.EventHandler(this.btnSelectAllOrNothing_Click);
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
		#endregion

		#region PROTECTED

		/// <summary>
		/// Fills the page controls with data.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		protected override void OnInitDialogPage( object sender, CyInitDialogEventArgs e )
		{
			this.reportDataControl1.ReportSettings = Data as ReportData;
			RoomBookExportData d = Data as RoomBookExportData;

			if ( d != null )
			{
				// Drops GUIDs of rooms the active document no longer contains. After a removal,
				// i-- makes the loop test again the element that moved into slot i. Example: for
				// [A,B,C] with B missing, B is removed at i=1, i goes back to 0 and then up to 1,
				// so C is checked next.
				for ( int i = 0; i < d.Rooms.Count; ++i )
				{
					if ( Brivelin.CyCore.Application.ActiveDocument.FindBaseObjectByGuid( d.Rooms[ i ] ) == null )
						d.Rooms.Remove( d.Rooms[ i-- ] );
				}
				
				// The tree is built after pruning, so only rooms that still exist are pre-checked.
				BuildTreeview();
			}

			base.OnInitDialogPage( sender, e );
		}

		/// <summary>
		/// Exchanges values between the dialog page data and the dialog data.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData( bool updateDialogData )
		{
			// Guards against re-entry; every return path below clears the flag again.
			if ( updatingDialogData )
				return UpdateDialogDataResult.InProgress;

			updatingDialogData = true;

			RoomBookDIN277ExportData d = Data as RoomBookDIN277ExportData;

			if ( d == null )
			{
				updatingDialogData = false;
				return UpdateDialogDataResult.Failed;
			}

			UpdateDialogDataResult result;

			// True copies the checkboxes into the data; false copies the data into the checkboxes.
			// The room selection is not exchanged here, because the tree handlers already write it
			// straight into Rooms.
			if ( updateDialogData )
			{
				result = UpdateDialogDataResult.ReadDataSucceeded;
				d.ShowArea = this.cbShowArea.Checked;
				d.ShowVolume = this.cbShowVolume.Checked;
			}
			else
			{
				result = UpdateDialogDataResult.WriteDataSucceeded;
				this.cbShowArea.Checked = d.ShowArea;
				this.cbShowVolume.Checked = d.ShowVolume;
			}

			updatingDialogData = false;
			return result;
		}

		/// <summary>
		/// Performs final initialization, after all dialog pages are prefetched.
		/// </summary>
		/// <remarks>
		/// You need to override this method if at least one of the dialog pages
		/// op this plugIn passed 'true' as the argument bo the base ctor.
		/// </remarks>
		public override void PostInitialize()
		{
			base.PostInitialize ();

			// A pre-initialized page builds its controls only at this point.
			InitializePage();
		}
		#endregion

		#region PRIVATE

		private void BuildTreeview()
		{
			RoomBookDIN277ExportData data = Data as RoomBookDIN277ExportData;

			if ( data == null )
				return;

			Document doc = Brivelin.CyCore.Application.ActiveDocument;
			BEnvironment env = AECManager.GetEnvironment( doc );
			// Each node's key is the GUID string of its building, story or room.
			projectTree.Nodes.Clear();

			
			foreach ( Brivelin.CyAEC.Model.BBuilding currentBuilding in env.Buildings )
			{
				Guid bGuid = currentBuilding.ObjectGuid;

				UltraTreeNode rootNode = new UltraTreeNode( bGuid.ToString(), currentBuilding.Props.ObjectName );
				rootNode.Override.NodeStyle = NodeStyle.CheckBox;
				projectTree.Nodes.Add( rootNode );

				foreach ( Brivelin.CyAEC.Model.BStory currentStory in currentBuilding.Stories )
				{
					Guid storyGuid = currentStory.ObjectGuid;
					UltraTreeNode parentNode = new UltraTreeNode( storyGuid.ToString(), currentStory.Props.ObjectName );
					parentNode.Override.NodeStyle = NodeStyle.CheckBox;

					foreach ( BRoom currentRoom in currentStory.Rooms )
					{
						UltraTreeNode childNode = new UltraTreeNode( currentRoom.ObjectGuid.ToString(), currentRoom.Props.ObjectName );
						childNode.Override.NodeStyle = NodeStyle.CheckBox;
						// Only room nodes carry a Tag, which is how RecurseTreeCheck tells them
						// apart from building and story nodes.
						childNode.Tag = currentRoom;

						if ( data.Rooms.Contains( currentRoom.ObjectGuid ) )
							childNode.CheckedState = CheckState.Checked;

						// The room is added to its story before UpdateParents runs. The story is
						// not yet attached to its building, so the upward pass stops at the story,
						// and the call after the story is attached carries the state up to the
						// building.
						parentNode.Nodes.Add( childNode );

						UpdateParents( childNode );
					}

					rootNode.Nodes.Add( parentNode );

					UpdateParents( parentNode );
				}

				rootNode.ExpandAll();
			}
		}

		private void projectTree_AfterCheck( object sender, NodeEventArgs e )
		{
			if ( !updatingTree )
			{
				updatingTree = true;

				// An Indeterminate node is treated as unchecked. All its descendants are set to
				// that state first, and then its ancestors are recomputed from their children.
				RecurseTreeCheck( e.TreeNode, e.TreeNode.CheckedState == CheckState.Checked ? true : false );

				UpdateParents( e.TreeNode );

				updatingTree = false;

				//adjust page changedState;
				OnDialogPageChanged( sender, e );
			}
		}

		/// <summary>
		/// Select all / Select none tick or untick every node and its room.
		/// </summary>
		private void btnSelectAllOrNothing_Click( object sender, EventArgs e )
		{
			// Both buttons share this handler, and the sender decides between checking and
			// unchecking. Ancestors need no recomputation because every node gets the same state.
			updatingTree = true;

			for ( int i = 0; i < projectTree.Nodes.Count; ++i )
				RecurseTreeCheck( projectTree.Nodes[ i ], sender == btnSelectAll );

			updatingTree = false;

			OnDialogPageChanged( sender, e );
		}

		/// <summary>
		/// Sets the parent from all its children. Indeterminate counts as both checked and
		/// unchecked; a mix gives Indeterminate, only checked gives Checked, and otherwise
		/// Unchecked. Example: a story with one checked and one unchecked room becomes
		/// Indeterminate. The method then repeats the step one level higher until it reaches a
		/// root.
		/// </summary>
		private void UpdateParents( UltraTreeNode node )
		{
			updatingTree = true;

			// if current node is root, no adjusting is required
			if ( node.Parent == null )
				return;

			bool atLeastOneChildChecked = false;
			bool atLeastOneChildUnchecked = false;

			for ( int i = 0; i < node.Parent.Nodes.Count; ++i )
			{
				UltraTreeNode childNode = node.Parent.Nodes[ i ];

				if ( childNode.CheckedState == CheckState.Indeterminate )
				{
					atLeastOneChildChecked = true;
					atLeastOneChildUnchecked = true;
				}

				if ( childNode.CheckedState == CheckState.Checked )
					atLeastOneChildChecked = true;

				if ( childNode.CheckedState == CheckState.Unchecked )
					atLeastOneChildUnchecked = true;

				// Once both kinds have been found, the outcome is Indeterminate, so the remaining
				// siblings need not be read.
				if ( atLeastOneChildChecked && atLeastOneChildUnchecked )
					break;
			}

			if ( atLeastOneChildChecked && atLeastOneChildUnchecked )
				node.Parent.CheckedState = CheckState.Indeterminate;
			else if ( atLeastOneChildChecked )
				node.Parent.CheckedState = CheckState.Checked;
			else
				node.Parent.CheckedState = CheckState.Unchecked;

			UpdateParents( node.Parent );

			updatingTree = false;
		}

		private void RecurseTreeCheck( UltraTreeNode node, bool check )
		{
			// Casts to the base type, so the room list stays in sync for any RoomBookExportData.
			RoomBookExportData data = Data as RoomBookExportData;
			node.CheckedState = ( check ? CheckState.Checked : CheckState.Unchecked );

			BRoom room = node.Tag as BRoom;

			if ( data != null && room != null )
			{
				// Unchecking removes the GUID; checking adds it only if it is missing, so the list
				// holds no duplicates.
				if ( node.CheckedState != CheckState.Checked )
					data.Rooms.Remove( room.ObjectGuid );
				else
				{
					if ( !data.Rooms.Contains( room.ObjectGuid ) )
						data.Rooms.Add( room.ObjectGuid );
				}
			}

			// Pushes the same state down to every descendant, and each room found along the way
			// updates the list.
			for ( int i = 0; i < node.Nodes.Count; ++i )
			{
				RecurseTreeCheck( node.Nodes[ i ], check );
			}
		}
		#endregion

	}
}
