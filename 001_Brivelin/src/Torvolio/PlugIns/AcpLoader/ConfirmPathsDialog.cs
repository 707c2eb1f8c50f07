/*
 * Dialog listing paths in a checked list box, with every path checked when it is set. On OK, each
 * checked path is added to the application's texture or object search paths, according to
 * PathListType, unless that list already contains it. PathListType has to be set before the dialog
 * initializes, because OnInitDialog uses it to decide which of the two labels to show.
 */
using System.Collections.Specialized;
using System.Windows.Forms;
using System.ComponentModel;

using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.AcpLoader
{
	public class ConfirmPathsDialog : CyDialog
	{
		#region PathListTypeValue enum
		public enum PathListTypeValue
		{
			TexturePath,
			ObjectPath
		}
		#endregion

		#region Constructor/destructor
		public ConfirmPathsDialog(): base(DialogCreateFlags.CenterParent|DialogCreateFlags.FixedDialog)
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Properties

		public PathListTypeValue PathListType
		{
			get{ return pathListType; }
			set{ pathListType = value; }
		}

		/// <summary>
		/// Write-only; assigning it replaces all items and checks each one.
		/// </summary>
		public StringCollection PathList
		{
			set
			{ 
				pathListBox.Items.Clear();
				foreach (string p in value)
					pathListBox.Items.Add(p, true);
			}
		}

		#endregion

		#region Overrides

		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			if (pathListType == PathListTypeValue.TexturePath)
			{
				lblAddObjPath.Visible = false;
				lblAddTexPath.Visible = true;
			}
			else if (pathListType == PathListTypeValue.ObjectPath)
			{
				lblAddObjPath.Visible = true;
				lblAddTexPath.Visible = false;
			}
	
			base.OnInitDialog (sender, e);
		}

		/// <summary>
		/// Nothing is saved unless the result is OK; checked items that are not strings are
		/// skipped.
		/// </summary>
		protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
		{
			if (e.Result != DialogResult.OK)
				return;

			foreach (object o in pathListBox.CheckedItems)
			{
				string path = o as string;
				if (path == null)
					continue;

				if (pathListType == PathListTypeValue.TexturePath)
				{
					// The ContainsPath check keeps duplicate entries out of the settings.
					if (!Application.Settings.Path.TexturePaths.ContainsPath(path))
						Application.Settings.Path.TexturePaths.AddPath(path);
				}
				else if (pathListType == PathListTypeValue.ObjectPath)
				{
					if (!Application.Settings.Path.ObjectPaths.ContainsPath(path))
						Application.Settings.Path.ObjectPaths.AddPath(path);
				}
			}
		}
		#endregion

		#region Windows Forms designer code

		private System.Windows.Forms.CheckedListBox pathListBox;
		
		private System.ComponentModel.IContainer components;

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConfirmPathsDialog));
			this.pathListBox = new System.Windows.Forms.CheckedListBox();
			this.lblAddTexPath = new System.Windows.Forms.Label();
			this.lblAddObjPath = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// pathListBox
			// 
			this.pathListBox.CheckOnClick = true;
			this.pathListBox.FormattingEnabled = true;
			resources.ApplyResources(this.pathListBox, "pathListBox");
			this.pathListBox.Name = "pathListBox";
			// 
			// lblAddTexPath
			// 
			resources.ApplyResources(this.lblAddTexPath, "lblAddTexPath");
			this.lblAddTexPath.Name = "lblAddTexPath";
			// 
			// lblAddObjPath
			// 
			resources.ApplyResources(this.lblAddObjPath, "lblAddObjPath");
			this.lblAddObjPath.Name = "lblAddObjPath";
			// 
			// ConfirmPathsDialog
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.lblAddObjPath);
			this.Controls.Add(this.lblAddTexPath);
			this.Controls.Add(this.pathListBox);
			this.Name = "ConfirmPathsDialog";
			this.Controls.SetChildIndex(this.pathListBox, 0);
			this.Controls.SetChildIndex(this.lblAddTexPath, 0);
			this.Controls.SetChildIndex(this.lblAddObjPath, 0);
			this.ResumeLayout(false);

		}
		#endregion

        private System.Windows.Forms.Label lblAddTexPath;
        private System.Windows.Forms.Label lblAddObjPath;
        /// <summary>
        /// Defaults to TexturePath, the enum's first member.
        /// </summary>
        private PathListTypeValue pathListType;
    }
}
