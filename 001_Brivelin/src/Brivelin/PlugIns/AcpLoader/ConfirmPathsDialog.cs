/*
 * Lets the user confirm folder paths shown pre-checked in a list. On OK, each checked path is
 * appended to either the texture or the object search paths in the application settings, depending
 * on PathListType. Set PathListType before the dialog opens, because initialization picks the
 * visible label from it.
 */
using System.Collections.Specialized;
using System.ComponentModel;
using System.Windows.Forms;

using Brivelin.CyCore;
using Brivelin.CyGUI.Base;

using Application = Brivelin.CyCore.Application;

namespace Brivelin.PlugIns.AcpLoader
{
	public class ConfirmPathsDialog : CyDialog
	{
		public enum PathListTypeValue
		{
			TexturePath,
			ObjectPath,
		}

		public ConfirmPathsDialog() : base(DialogCreateFlags.CenterOnParentActiveWindow | DialogCreateFlags.AutoDelete)
		{
			this.InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (this.components != null)
				{
					this.components.Dispose();
				}
			}

			base.Dispose( disposing );
		}
    
		/// <summary>
		/// Defaults to TexturePath, the first enum value, when it is never set.
		/// </summary>
		public PathListTypeValue PathListType
		{
			get { return this.m_pathListType; }
			set	{ this.m_pathListType = value; }
		}

		/// <summary>
		/// Write-only. Replaces the list contents and checks every path, so unless the user
		/// unchecks some, all are accepted.
		/// </summary>
		public StringCollection PathList
		{
			set
			{
				this.m_pathListBox.Items.Clear();
				foreach (string path in value)
				{
					this.m_pathListBox.Items.Add(path, true);
				}
			}
		}

		/// <summary>
		/// Shows only the label that matches the path type; the other label is hidden.
		/// </summary>
		protected override void OnInitDialog(object sender, CyInitDialogEventArgs e)
		{
			if (this.m_pathListType == PathListTypeValue.TexturePath)
			{
				this.m_lblObjPath.Visible = false;
				this.m_lblTexPath.Visible = true;
			}
			else if (this.m_pathListType == PathListTypeValue.ObjectPath)
			{
				this.m_lblObjPath.Visible = true;
				this.m_lblTexPath.Visible = false;
			}
			
			base.OnInitDialog(sender, e);
		}

		/// <summary>
		/// Acts only on OK; any other result leaves the settings unchanged. A path already in the
		/// target list is not added again, so duplicates are added once. Items that are not strings
		/// are skipped.
		/// </summary>
		protected override void OnFinishingDialog(object sender, CyFinishDialogEventArgs e)
		{
			if (e.Result != DialogResult.OK)
			{
				return;
			}

			foreach (var item in this.m_pathListBox.CheckedItems)
			{
				string path = item as string;

				if (path != null)
				{
					if (this.m_pathListType == PathListTypeValue.TexturePath)
					{
						if (!Application.Settings.Path.TexturePaths.ContainsPath(path))
						{
							Application.Settings.Path.TexturePaths.AddPath(path);
						}
					}
					else if (this.m_pathListType == PathListTypeValue.ObjectPath)
					{
						if (!Application.Settings.Path.ObjectPaths.ContainsPath(path))
						{
							Application.Settings.Path.ObjectPaths.AddPath(path);
						}
					}
				}
			}
		}

		#region dynamically added controls

		/// <summary>
		/// Created and laid out in InitializeComponent from the form's resources.
		/// </summary>
		private CheckedListBox m_pathListBox;
		private Label m_lblTexPath;
		private Label m_lblObjPath;

		private PathListTypeValue m_pathListType;

		#endregion dynamically added controls

		#region Component Designer generated code
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private readonly System.ComponentModel.IContainer components = null;
		
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ConfirmPathsDialog));
			this.m_pathListBox = new System.Windows.Forms.CheckedListBox();
			this.m_lblTexPath = new System.Windows.Forms.Label();
			this.m_lblObjPath = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// m_pathListBox
			// 
			this.m_pathListBox.CheckOnClick = true;
			this.m_pathListBox.FormattingEnabled = true;
			resources.ApplyResources(this.m_pathListBox, "pathListBox");
			this.m_pathListBox.Name = "pathListBox";
			// 
			// lblAddTexPath
			// 
			resources.ApplyResources(this.m_lblTexPath, "lblAddTexPath");
			this.m_lblTexPath.Name = "lblAddTexPath";
			// 
			// lblAddObjPath
			// 
			resources.ApplyResources(this.m_lblObjPath, "lblAddObjPath");
			this.m_lblObjPath.Name = "lblAddObjPath";
			// 
			// ConfirmPathsDialog
			// 
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.m_lblObjPath);
			this.Controls.Add(this.m_lblTexPath);
			this.Controls.Add(this.m_pathListBox);
			this.Name = "ConfirmPathsDialog";
			this.Controls.SetChildIndex(this.m_pathListBox, 0);
			this.Controls.SetChildIndex(this.m_lblTexPath, 0);
			this.Controls.SetChildIndex(this.m_lblObjPath, 0);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
