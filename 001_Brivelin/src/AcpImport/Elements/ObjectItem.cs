using System;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using System.IO;
using Torvolio.PlugIns.AcpLoader;

namespace AcpImport.Elements
{
	/// <summary>
	/// Represents an object (mesh) that was imported.
	/// This container stores all necessary information about this object.
	/// </summary>
	internal class ObjectItem : ICloneable, IReplaceableItem
	{
		#region Constructor

		/// <summary>
		/// Initializes a new instance of the ObjectItem class.
		/// </summary>
		/// <param name="fileName">A file name of a .mb, .m2, .obj, .eco or .rib file.</param>
		public ObjectItem(string fileName)
		{
			// fileExists starts false, so IsMissing is true until CheckExistence runs.
			this.fileName = fileName;
		}

		public ObjectItem(ObjectItem source)
		{
			this.fileName = source.fileName;
			this.fileExists = source.fileExists;
			// The copy refers to the same mesh object as the source; nothing is reloaded.
			this.meshObject = source.meshObject;
		}

		/// <summary>
		/// Creates a new ObjectItem that is a copy of this instance.
		/// </summary>
		/// <returns>The new object.</returns>
		public object Clone()
		{
			return new ObjectItem(this);
		}
		#endregion

		#region Public properties

		public string Text
		{
			get
			{
				return fileName;
			}
		}

		public bool IsMissing
		{
			get
			{
				return (!this.fileExists);
			}
		}

		public bool ReplaceItem(object parent, int index)
		{
			// Is an object file type registered.
			IORegister reg = IOManager.IORegistry[CyFileType.ObjectSineVisuFile];
			// Without a registered object file type, no dialog opens and false is returned, so the
			// list is not repainted.
			if (reg == null)
            {
				return false;
            }

			// Open a dialog to search the object.
			Torvolio.CyGUI.CyOpenFileDialog dlg = new Torvolio.CyGUI.CyOpenFileDialog(CyFileType.ObjectSineVisuFile);
			// May return null or empty; the dialog then opens without an initial file.
			string abs = reg.DefaultPaths.GetAbsolutePath(fileName);

			// Set the current file as initial file of the dialog.
			if (!String.IsNullOrEmpty(abs) && File.Exists(abs))
			{
				dlg.InitialFile = abs;
			}

			if (System.Windows.Forms.DialogResult.OK == dlg.ShowDialog(Torvolio.CyCore.Application.MDIWindow))
			{
				// Is the selcted file not a child of the registered path list?
				string rel = reg.DefaultPaths.GetRelativePath(dlg.ChosenFile);
				// Use absolute path in this case.
				fileName = (rel != null ? rel : dlg.ChosenFile);
				// Stored relative to the registered paths where possible, otherwise as the
				// absolute path that was chosen.
				return true;
			}
			return false;
		}
		/// <summary>
		/// Gets or sets the file name.
		/// The file name may be an absolute or a relative path. 
		/// If the file name is a relative path, then it is relative to a directory registerd as
		/// object path in the program settings.
		/// </summary>
		public string FileName
		{
			get
			{
				return this.fileName;
			}
			set
			{
				this.fileName = value;
			}
		}

		/// <summary>
		/// Gets a value indicating whether the file exists.
		/// </summary>
		public bool FileExists
		{
			get
			{
				return this.fileExists;
			}
		}

		/// <summary>
		/// Gets the mesh object.
		/// </summary>
		public ISceneNode MeshObject
		{
			get
			{
				return this.meshObject;
			}
		}
		#endregion

		#region Public methods

		/// <summary>
		/// Looks up the existence of the file.
		/// This method includes the object paths of the program settings into the search.
		/// </summary>
		public void CheckExistence()
		{
			// Reset first, so a path that cannot be resolved counts as missing.
			this.fileExists = false;

			// Relative path, then get the absolute path from the object paths.
			string path = this.fileName;
			if (Torvolio.PrilaZo.IO.PathListItem.IsRelativePath(this.fileName))
			{
				// Relative names are resolved against the object paths in the program settings.
				path = Torvolio.CyCore.Application.Settings.Path.ObjectPaths.GetAbsolutePath(this.fileName);
			}

			if (!String.IsNullOrEmpty(path))
			{
				this.fileExists = File.Exists(path);
			}
		}

		/// <summary>
		/// Loads the SceneNode from the file.
		/// </summary>
		public void LoadObject()
		{
			if (this.meshObject != null)
			{
				// Only logs a warning; the object is loaded again and the reference is replaced.
				Logging.Log(this, "LoadObject", "Object already loaded!", LoggingType.Warning);
			}

			// Relative path, then get the absolute path from the object paths.
			string path = this.fileName;
			if (Torvolio.PrilaZo.IO.PathListItem.IsRelativePath(this.fileName))
			{
				path = Torvolio.CyCore.Application.Settings.Path.ObjectPaths.GetAbsolutePath(this.fileName);
			}
			this.meshObject = SceneManager.LoadSceneNode(path);
		}

		/// <summary>
		/// Disposes the mesh (so the mesh must be reloaded before it is used again).
		/// </summary>
		public void DisposeObject()
		{
			if (this.meshObject != null)
			{
				SceneManager.DisposeSceneNode(this.meshObject);
				// Cleared so that repeated calls do nothing and a later LoadObject runs without
				// the warning.
				this.meshObject = null;
			}
		}

		#endregion

		#region Private fields

		private string fileName;
		private bool fileExists;
		private ISceneNode meshObject;

		#endregion
	}
}
