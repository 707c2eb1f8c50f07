/*
 * Builds a tree of project, building and story nodes from chunks of an ACP project file and keeps
 * the project's site data. ProjectRoot.ReadFromFile locates chunks by ID in a fixed order: preview
 * info, the building list with its story entries, then origin and scale, then north position and
 * angle. A missing list or site chunk ends reading early, leaving later values at their defaults.
 * StoryCount and WallCount sum the counts of chosen buildings only.
 */
using System.IO;
using Torvolio.CaltaRa.Model;
using Torvolio.CyMath;
using DoorDialogs;

namespace AcpImport.Elements
{
	#region ProjectRoot

	internal class ProjectRoot : ProjectNode
	{
		#region fileds
		private ObjectPreviewInfo previewInfo;
		private readonly Vector3 origin;
		private double scale;
		private readonly Vector2 northPos;
		private double northAngle;
		#endregion

		#region construction and destruction
		/// <summary>
		/// Defaults until ReadFromFile: no preview, zero origin and north position, scale 50 and
		/// north angle 0.
		/// </summary>
		public ProjectRoot(string name) : base(null, name, false)
		{
			previewInfo = null;
			origin = new Vector3();
			scale = 50.0;
			northPos = new Vector2();
			northAngle = 0;
		}

		public ProjectRoot(ProjectRoot source) : base(source)
		{
			this.previewInfo = source.previewInfo;
			this.origin = (Vector3)source.origin.Clone();
			this.scale = source.scale;
			this.northPos = (Vector2)source.northPos.Clone();
			this.northAngle = source.northAngle;
		}
		#endregion
	
		#region ICloneable Members
		public override object Clone()
		{
			return new ProjectRoot(this);
		}
		#endregion

		#region properties
		public ObjectPreviewInfo PreviewInfo
		{
			get { return previewInfo; }
		}

		public Vector3 Origin
		{
			get { return origin; }
		}

		public double Scale
		{
			get { return scale; }
		}

		public Vector2 NorthPos
		{
			get { return northPos; }
		}

		public double NorthAngle
		{
			get { return northAngle; }
		}

		/// <summary>
		/// Only chosen BuildingNode children add their counts; other child types and unchosen
		/// buildings add nothing.
		/// </summary>
		public int StoryCount
		{
			get
			{
				int count = 0;
				foreach (ProjectNode child in this.Children)
				{
					BuildingNode data = child as BuildingNode;
					if (data == null)
						continue;
					if (data.Chosen)
						count += data.StoryCount;
				}
				return count;
			}
		}

		public int WallCount
		{
			get
			{
				int count = 0;
				foreach (ProjectNode child in this.Children)
				{
					BuildingNode data = child as BuildingNode;
					if (data == null)
						continue;
					if (data.Chosen)
						count += data.WallCount;
				}
				return count;
			}
		}
		#endregion

		#region methods
		public void ReadFromFile(ProjectImporter acpFile, string file, string defaultName)
		{
			#region preview info
			// Each chunk's reader is closed in a finally block, so a failed read still releases
			// it.
			AcpChunk oatp = acpFile.LocateChunk(0x390001u);
			if (oatp != null)
			{
				BinaryReader stmOatp = oatp.OpenRead();
				try
				{
					previewInfo = AcpChunkFile.ReadPreviewInfo(stmOatp, defaultName);
				}
				finally
				{
					oatp.Close();
				}
			}
			#endregion

			#region story tree
			AcpChunk oinf = acpFile.LocateChunk(0x1C0000u);
			if (oinf == null)
				return;

			BinaryReader stmOinf = oinf.OpenRead();
			try
			{
				// The entry count sits at offset 8; the offset table after it is skipped and
				// entries are read one after another.
				stmOinf.BaseStream.Position = 8;
				int count = stmOinf.ReadInt32();
				stmOinf.BaseStream.Position += 4;

				stmOinf.BaseStream.Position += count * 4; // offsets

				for (int i = 0; i < count; ++i)
				{
					// Each entry header holds a pointer relative to its own start, the name length
					// and the size of trailing child data; e.g. an entry at 100 with pointer 16,
					// name length 20 and 12 child bytes has its name at 116 and the next entry at
					// 148.
					long start = stmOinf.BaseStream.Position;
					int pointer = stmOinf.ReadInt32();
					stmOinf.BaseStream.Position += 4;

					int nameLen = stmOinf.ReadInt32();
					int childBytes = stmOinf.ReadInt32();
					stmOinf.BaseStream.Position = start + pointer;
					string name = AcpChunkFile.ReadFixedString(stmOinf, nameLen);
					stmOinf.BaseStream.Position += childBytes;
					stmOinf.BaseStream.Position = start + pointer + nameLen + childBytes;

					BuildingNode storyData = new BuildingNode(this, name);
					this.Children.Add(storyData);

					// Story chunks for entry i use ID 0x40000 plus 16 per entry, e.g. entry 2
					// reads 0x40020; each subchunk becomes one StoryEntry.
					AcpChunk ositChunk = acpFile.LocateChunk(0x40000u + (uint)(i * 16L));
					if ((ositChunk != null) && (ositChunk.SubChunks != null))
						foreach (AcpChunk oSitChunk in ositChunk.SubChunks)
						{
							BinaryReader stmOsit = oSitChunk.OpenRead();
							try
							{
								// The name is a 32-byte fixed string at offset 424, and the wall
								// count lies 8 bytes past the size held in the first four bytes.
								int oSitSize = stmOsit.ReadInt32();
								stmOsit.BaseStream.Position = 424;
								string oSitName = AcpChunkFile.ReadFixedString(stmOsit, 32);
								stmOsit.BaseStream.Position = oSitSize + 8;
								int wallCount = stmOsit.ReadInt32();

								StoryEntry wallData = new StoryEntry(storyData, oSitName);
								wallData.WallCount = wallCount;
								storyData.Children.Add(wallData);
							}
							finally
							{
								oSitChunk.Close();
							}
						}
				}
			}
			finally
			{
				oinf.Close();
			}
			#endregion

			#region project site information
			#region position origin and scale
			AcpChunk osiChunk = acpFile.LocateChunk(0x10000u);
			if (osiChunk == null)
				return;

			BinaryReader stmOsi = osiChunk.OpenRead();
			try
			{
				stmOsi.BaseStream.Position = 5;
				stmOsi.BaseStream.Position += 24;
				// The stored position is negated before being kept as the origin.
				origin.CopyValuesFrom(-AcpChunkFile.ReadVector3(stmOsi));
				byte scaleNumber = stmOsi.ReadByte();
				byte scaleValue = stmOsi.ReadByte();
				// Codes 0, 1 and 2 select 20, 50 and 100; code 3 uses the following byte as the
				// scale; any other code keeps the current scale.
				switch (scaleNumber)
				{
					case 0:
						scale = 20;
						break;
					case 1:
						scale = 50;
						break;
					case 2:
						scale = 100;
						break;
					case 3:
						scale = Util.Round((int)scaleValue);
						break;
				}
			}
			finally
			{
				osiChunk.Close();
			}
			#endregion

			#region north information
			AcpChunk osi2Chunk = acpFile.LocateChunk(0x180000u);
			if (osi2Chunk == null)
				return;

			BinaryReader stmOsi2 = osi2Chunk.OpenRead();
			try
			{
				int targetSize = stmOsi2.ReadInt32();
				stmOsi2.BaseStream.Position += 4;
				stmOsi2.BaseStream.Position += 8;

				// North data is read only when the size field is at least 36.
				if (targetSize >= 36)
				{
					stmOsi2.BaseStream.Position += 4;
					northPos.CopyValuesFrom(AcpChunkFile.ReadVector2(stmOsi2));
					northAngle = Util.Round(stmOsi2.ReadSingle());
					stmOsi2.BaseStream.Position += 4;
				}
			}
			finally
			{
				osi2Chunk.Close();
			}
			#endregion
			#endregion
		}
		#endregion
	}

	#endregion

	#region StoryEntry

	internal class StoryEntry : ProjectNode
	{
		#region fields
		private int wallCount;
		/// <summary>
		/// Exposed as StoryID; -1 until assigned.
		/// </summary>
		private int storyLevel = -1;
		private BStory storyRef;
		#endregion

		#region construction and destruction
		public StoryEntry(BuildingNode parent, string name) : base(parent, name, true)
		{
			wallCount = 0;
		}

		public StoryEntry(StoryEntry source) : base(source)
		{
			this.wallCount = source.wallCount;
			this.storyLevel = source.storyLevel;
			this.storyRef = source.storyRef;
		}
		#endregion
	
		#region ICloneable Members
		public override object Clone()
		{
			return new StoryEntry(this);
		}
		#endregion

		#region properties
		public int WallCount
		{
			get { return wallCount; }
			set { wallCount = value; }
		}

		public int StoryID
		{
			get { return storyLevel; }
			set { storyLevel = value; }
		}

		public BStory StoryRef
		{
			get { return storyRef; }
			set { storyRef = value; }
		}
		#endregion
	}

	#endregion
}
