/*
 * Builds the object replacement dialog's controls: one group holds the owner-drawn object list,
 * and another holds the settings and search-path buttons. The buttons' Click events are wired to
 * the handlers in the other part of the class. Texts, positions and sizes are applied from the
 * class's resources.
 */
using System;
using System.Windows.Forms;
using Brivelin.CyCore;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.PrilaZo;

namespace Brivelin.PlugIns.AcpLoader
{
	partial class ReplaceObjectsDialog
	{
		#region Components

		private System.Windows.Forms.GroupBox grpCommon;
		private System.Windows.Forms.Button btnSettings;
		private System.Windows.Forms.Button btnSearchPaths;
		private System.Windows.Forms.GroupBox grpItems;
		private ReplaceableItemsListBox lbObjects;
		private readonly System.ComponentModel.IContainer components = null;

		#endregion

		#region Contructor

		public ReplaceObjectsDialog()
			:
			base(DialogCreateFlags.CreateChildForm | DialogCreateFlags.ControlBox)
		{
			InitializeComponent();
		}

		#endregion

		#region Dispose

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}

			base.Dispose(disposing);
		}

		#endregion

		void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReplaceObjectsDialog));
			this.grpItems = new System.Windows.Forms.GroupBox();
			this.lbObjects = new Brivelin.PlugIns.AcpLoader.ReplaceableItemsListBox();
			this.grpCommon = new System.Windows.Forms.GroupBox();
			this.btnSearchPaths = new System.Windows.Forms.Button();
			this.btnSettings = new System.Windows.Forms.Button();
			this.grpItems.SuspendLayout();
			this.grpCommon.SuspendLayout();
			this.SuspendLayout();
			// 
			// grpItems
			// 
			this.grpItems.Controls.Add(this.lbObjects);
			resources.ApplyResources(this.grpItems, "grpItems");
			this.grpItems.Name = "grpItems";
			this.grpItems.TabStop = false;
			// 
			// lbObjects
			// 
			resources.ApplyResources(this.lbObjects, "lbObjects");
			this.lbObjects.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.lbObjects.FormattingEnabled = true;
			this.lbObjects.Name = "lbObjects";
			// 
			// grpCommon
			// 
			this.grpCommon.Controls.Add(this.btnSearchPaths);
			this.grpCommon.Controls.Add(this.btnSettings);
			resources.ApplyResources(this.grpCommon, "grpCommon");
			this.grpCommon.Name = "grpCommon";
			this.grpCommon.TabStop = false;
			// 
			// btnSearchPaths
			// 
			resources.ApplyResources(this.btnSearchPaths, "btnSearchPaths");
			this.btnSearchPaths.Name = "btnSearchPaths";
			this.btnSearchPaths.UseVisualStyleBackColor = true;
			this.btnSearchPaths.Click += new System.EventHandler(this.btnSearchPaths_Click);
			// 
			// btnSettings
			// 
			resources.ApplyResources(this.btnSettings, "btnSettings");
			this.btnSettings.Name = "btnSettings";
			this.btnSettings.UseVisualStyleBackColor = true;
			this.btnSettings.Click += new System.EventHandler(this.btnSettings_Click);
			// 
			// $this
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.grpCommon);
			this.Controls.Add(this.grpItems);
			this.Name = "ReplaceObjectsDialog";
			this.Controls.SetChildIndex(this.grpItems, 0);
			this.Controls.SetChildIndex(this.grpCommon, 0);
			this.grpItems.ResumeLayout(false);
			this.grpCommon.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
