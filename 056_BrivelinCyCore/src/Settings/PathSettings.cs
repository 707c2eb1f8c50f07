using System;
using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The folders the program looks for objects, textures, materials, 2D graphics and object groups in.
	/// </summary>
	public class PathSettings : CyDialogData, ICyDialogDefaultsProvider
	{
		private PathList objectPaths = new PathList();
		private PathList texturePaths = new PathList();
		private PathList materialPaths = new PathList();
		private PathList graphics2DPaths = new PathList();
		private PathList objectGroupPaths = new PathList();

		public PathSettings() : base()
		{
		}

		public PathSettings(PathSettings source) : base(source)
		{
			source.CopyValuesTo(this);
		}

		/// <summary>
		/// The folders of the 3D objects.
		/// </summary>
		public PathList ObjectPaths
		{
			get { return this.objectPaths; }
		}

		/// <summary>
		/// The folders of the textures.
		/// </summary>
		public PathList TexturePaths
		{
			get { return this.texturePaths; }
		}

		/// <summary>
		/// The folders of the materials.
		/// </summary>
		public PathList MaterialPaths
		{
			get { return this.materialPaths; }
		}

		/// <summary>
		/// The folders of the 2D graphics.
		/// </summary>
		public PathList Graphics2DPaths
		{
			get { return this.graphics2DPaths; }
		}

		/// <summary>
		/// The folders of the object groups.
		/// </summary>
		public PathList ObjectGroupPaths
		{
			get { return this.objectGroupPaths; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			PathSettings target = destination as PathSettings;
			if (target == null || target == this)
			{
				return;
			}

			target.objectPaths = new PathList(this.objectPaths);
			target.texturePaths = new PathList(this.texturePaths);
			target.materialPaths = new PathList(this.materialPaths);
			target.graphics2DPaths = new PathList(this.graphics2DPaths);
			target.objectGroupPaths = new PathList(this.objectGroupPaths);
		}

		/// <summary>
		/// Reads the values from the configuration; false when nothing was written yet.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			ReadPaths(category, "ObjectPaths", this.objectPaths);
			ReadPaths(category, "TexturePaths", this.texturePaths);
			ReadPaths(category, "MaterialPaths", this.materialPaths);
			ReadPaths(category, "Graphics2DPaths", this.graphics2DPaths);
			ReadPaths(category, "ObjectGroupPaths", this.objectGroupPaths);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}

			WritePaths(category, "ObjectPaths", this.objectPaths);
			WritePaths(category, "TexturePaths", this.texturePaths);
			WritePaths(category, "MaterialPaths", this.materialPaths);
			WritePaths(category, "Graphics2DPaths", this.graphics2DPaths);
			WritePaths(category, "ObjectGroupPaths", this.objectGroupPaths);
			return category.Configuration.PersistChanges();
		}

		/// <summary>
		/// Stores the user's folders of the catalog categories (objects, textures, materials, 2D
		/// graphics, object groups) in the user's settings.
		/// </summary>
		public void WriteUserTypes()
		{
			this.WriteDefaults(new CyDialogDefaultsEventArgs(this, true));
		}

		/// <summary>
		/// Reads the folders stored under the key (Path0/Name0, Path1/Name1...) into the list,
		/// replacing what it held.
		/// </summary>
		private static void ReadPaths(CyConfigCategory category, string key, PathList paths)
		{
			CyConfigCategory pathCategory = category.Categories[key];
			if (pathCategory == null)
			{
				return;
			}

			paths.Clear();
			for (int i = 0; ; i++)
			{
				string path = pathCategory.GetValue("Path" + i, string.Empty);
				if (string.IsNullOrEmpty(path))
				{
					break;
				}
				paths.Add(new PathListItem(path, pathCategory.GetValue("Name" + i, string.Empty)));
			}
		}

		/// <summary>
		/// Stores the folders of the list under the key (Path0/Name0, Path1/Name1...).
		/// </summary>
		private static void WritePaths(CyConfigCategory category, string key, PathList paths)
		{
			CyConfigCategory pathCategory = category.Categories[key, true];
			pathCategory.Options.Clear();
			for (int i = 0; i < paths.Count; i++)
			{
				pathCategory.SetValue("Path" + i, paths[i].Path);
				pathCategory.SetValue("Name" + i, paths[i].UserName ?? string.Empty);
			}
		}

		public override object Clone()
		{
			return new PathSettings(this);
		}
	}
}
