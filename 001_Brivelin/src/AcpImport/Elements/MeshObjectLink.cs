/*
 * Links an imported object to an entry in the import context's mesh object list by index,
 * registering the mesh file name there if it is new. Copies share the same context, index and
 * texture ID list.
 */
using System.Collections.Generic;
using Torvolio.PrilaZo;
using DoorDialogs;

namespace AcpImport.Elements
{
	#region MeshObjectLink

	internal class MeshObjectLink : IObjectData
	{
		#region fields
		private readonly ImportContext importData;
		private readonly int meshID;
		private List<int> texIDs;
		#endregion

		#region construction and destruction
		public MeshObjectLink(ImportContext data, string fileName)
		{
			importData = data;

			string meshFile;
			// Names containing '>' keep only the text after the first '>', behind
			// GlobalConfig.RelativePathAsteriskChar and a backslash, as TextureReference does.
			int cutPos = fileName.IndexOf('>');
			if (cutPos >= 0)
			{
				cutPos += 1;
				meshFile = GlobalConfig.RelativePathAsteriskChar + @"\" +
					fileName.Substring(cutPos, fileName.Length - cutPos);
			}
			else
			{
				meshFile = fileName;
			}

			meshID = data.FindMeshObjectIndex(meshFile);
			// When the name is not found, the item is appended, so its index is the count before
			// adding, e.g. 3 existing items give ID 3.
			if (meshID < 0)
			{
				meshID = data.MeshObjects.Count;
				data.MeshObjects.Add(new ObjectItem(meshFile));
			}
		}

		public MeshObjectLink(MeshObjectLink source) : base(source)
		{
			importData = source.importData;
			meshID = source.meshID;
			texIDs = source.texIDs;
		}
		#endregion
	
		#region ICloneable Members
		public override object Clone()
		{
			return new MeshObjectLink(this);
		}
		#endregion

		#region properties
		/// <summary>
		/// Returns null when there is no context or list, or the stored index is out of range.
		/// </summary>
		public ObjectItem MeshObjectInfo
		{
			get 
			{
				if ((importData == null) || (importData.MeshObjects == null))
					return null;

				if ((meshID < 0) || (meshID >= importData.MeshObjects.Count))
					return null;

				return importData.MeshObjects[meshID];
			}
		}

		public List<int> TexIDs
		{
			get { return texIDs; }
			set { texIDs = value; }
		}
		#endregion
	}

	#endregion
}
