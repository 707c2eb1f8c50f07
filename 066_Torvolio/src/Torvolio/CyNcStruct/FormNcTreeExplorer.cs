/*
 * Shows an NcTree in a WinForms tree view. The constructor builds the designer controls, then
 * wraps the tree view and the given tree in an NcTreeView helper. The Load handler asks that
 * helper to fill the view. The filter properties only read and write the helper's flags and keep
 * no state of their own.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.CyNcStruct
{
	/// <summary>
	/// Summary description for FormNcTreeExplorer.
	/// </summary>
	public class FormNcTreeExplorer : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TreeView treeView;
		private System.ComponentModel.Container components = null;

		//our content
		private NcTree mNcTree;
		private NcTreeView mViewTree;

		public FormNcTreeExplorer(NcTree tree)
			{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			mNcTree = tree;
			// treeView exists only after InitializeComponent has run, so the helper must be
			// created after that call or it would receive null.
			mViewTree = new NcTreeView(treeView, mNcTree);
			}

		//
		// Expose internal Controls
		//
		internal TreeView Ctrl_treeView
			{
			get
				{
				return treeView;
				}
			set
				{
				// Assigning here replaces only this field; the control that InitializeComponent
				// already added to Controls stays on the form.
				treeView = value;
				}
			}

		#region Filter for Explorer
		/// <summary>
		/// Each filter property forwards to the helper, which the constructor always sets, so these
		/// never see a null helper after construction.
		/// </summary>
		public bool withParameter
			{
			get{return mViewTree.withParameter;}
			set{mViewTree.withParameter = value;}
			}	
		public bool withMovements
			{
			get{return mViewTree.withMovements;}
			set{mViewTree.withMovements = value;}
			}	
		public bool withAttributs
			{
			get{return mViewTree.withAttributs;}
			set{mViewTree.withAttributs = value;}
			}	
		public bool withSolids
			{
			get{return mViewTree.withSolids;}
			set{mViewTree.withSolids = value;}
			}		
		public bool withMachineNumber
			{
			get{return mViewTree.withMachineNumber;}
			set{mViewTree.withMachineNumber = value;}
			}		
		public bool withLayerNumber
			{
			get{return mViewTree.withLayerNumber;}
			set{mViewTree.withLayerNumber = value;}
			}		
		public bool withJoints
			{
			get{return mViewTree.withJoints;}
			set{mViewTree.withJoints = value;}
			}		
		public bool withRootNode
			{
			get{return mViewTree.withRootNode;}
			set{mViewTree.withRootNode = value;}
			}
		
		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNcTreeExplorer));
			this.treeView = new System.Windows.Forms.TreeView();
			this.SuspendLayout();
			// 
			// treeView
			// 
			resources.ApplyResources(this.treeView, "treeView");
			this.treeView.Name = "treeView";
			// 
			// FormNcTreeExplorer
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.treeView);
			this.Name = "FormNcTreeExplorer";
			this.Load += new System.EventHandler(this.FormNcTreeExplorer_Load);
			this.ResumeLayout(false);
		}
		#endregion

		private void FormNcTreeExplorer_Load(object sender, System.EventArgs e)
			{
			// The view is filled when the form first loads, not in the constructor.
			mViewTree.FillTreeView();
			}

		}
}
