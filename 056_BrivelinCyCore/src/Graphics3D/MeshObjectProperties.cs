using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// The properties of a mesh object: its file, its size, how it stands on the foil (drop mode
	/// and floor height) and the counts of its sub objects, faces, points, materials and textures.
	/// </summary>
	[Serializable]
	public class MeshObjectProperties : BaseProperties
	{
		public MeshObjectProperties()
			: base(typeof(BMeshObject), 0)
		{
			this.FileName = string.Empty;
			this.DropMode = DropMode.None;
		}

		public MeshObjectProperties(MeshObjectProperties source)
			: base(source)
		{
			source.CopyValuesTo(this);
		}

		protected MeshObjectProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.FileName = info.GetString("FileName");
			this.Width = info.GetDouble("Width");
			this.Height = info.GetDouble("Height");
			this.Depth = info.GetDouble("Depth");
			this.HeightFloor = info.GetDouble("HeightFloor");
			this.DropMode = (DropMode)info.GetValue("DropMode", typeof(DropMode));
			this.ScaleDistorted = info.GetBoolean("ScaleDistorted");
		}

		/// <summary>
		/// The file the mesh was loaded from.
		/// </summary>
		public string FileName { get; set; }

		public double Width { get; set; }

		public double Height { get; set; }

		public double Depth { get; set; }

		/// <summary>
		/// The height of the mesh's bottom above the foil.
		/// </summary>
		public double HeightFloor { get; set; }

		public DropMode DropMode { get; set; }

		/// <summary>
		/// True when width, depth and height may be scaled differently.
		/// </summary>
		public bool ScaleDistorted { get; set; }

		/// <summary>
		/// The mesh file's information chunks (author, copyright...); not saved with the properties.
		/// </summary>
		public IFileChunkList ObjectInfo { get; set; }

		public int SubobjectCount { get; set; }

		public int AreaCount { get; set; }

		public int PointCount { get; set; }

		public int MaterialCount { get; set; }

		public int TextureCount { get; set; }

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			base.CopyValuesTo(destination);
			MeshObjectProperties target = destination as MeshObjectProperties;
			if (target == null || target == this)
			{
				return;
			}

			target.FileName = this.FileName;
			target.Width = this.Width;
			target.Height = this.Height;
			target.Depth = this.Depth;
			target.HeightFloor = this.HeightFloor;
			target.DropMode = this.DropMode;
			target.ScaleDistorted = this.ScaleDistorted;
			target.ObjectInfo = this.ObjectInfo;
			target.SubobjectCount = this.SubobjectCount;
			target.AreaCount = this.AreaCount;
			target.PointCount = this.PointCount;
			target.MaterialCount = this.MaterialCount;
			target.TextureCount = this.TextureCount;
		}

		public override object Clone()
		{
			return new MeshObjectProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("FileName", this.FileName);
			info.AddValue("Width", this.Width);
			info.AddValue("Height", this.Height);
			info.AddValue("Depth", this.Depth);
			info.AddValue("HeightFloor", this.HeightFloor);
			info.AddValue("DropMode", this.DropMode);
			info.AddValue("ScaleDistorted", this.ScaleDistorted);
		}
	}
}
