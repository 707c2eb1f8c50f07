using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyCore.Serialization;
using Torvolio.PlugIns.DxfImport.Entities;

namespace Torvolio.PlugIns.DxfImport
{
	/// <summary>
	/// A list of <see cref="AcadImportBlock"/> objects.
	/// </summary>
	[Serializable]
	public class AcadImportBlockList : List<AcadImportBlock>, ICloneable, IDisposable
	{
		#region public methods
		/// <summary>
		///  Clones this instance.
		/// </summary>
		/// <returns> A deep copy of this instance. </returns>
		public object Clone()
		{
			AcadImportBlockList copy = new AcadImportBlockList();
			foreach (AcadImportBlock refBlock in this)
			{
				// Each block goes through the copy constructor, which also clones its entity and
				// reference lists.
				copy.Add(new AcadImportBlock(refBlock));
			}

			return copy;
		}
		
		/// <summary>
		///  Disposes this instance.
		/// </summary>
		public void Dispose()
		{
			this.Dispose(true);
		}
		#endregion
			

		#region overrides of IDisposable
		/// <summary>
		/// Disposes of the resources, other than memory, used by
		/// a <see cref="AcadImportBlockList"/> instance.
		/// <para>
		/// This method is required by <c>IDisposable</c> interface.
		/// </para>
		/// </summary>
		/// <param name="disposing"> <c>False</c> if called from a destructor. </param>
		private void Dispose(Boolean disposing)
		{
			if (!m_IsDisposed)
			{
				if (disposing)
				{
					// Release disposable objects used by this instance here.
					foreach (AcadImportBlock block in this)
					{
						// Only entities that implement IDisposable are disposed; the flag below
						// makes further calls do nothing.
						foreach (AcadImportEntity entity in block.Entities)
						{
							IDisposable disposable = entity as IDisposable;
							if (disposable != null)
							{
								disposable.Dispose();
							}
						}
					}					
				}

				// Note that this is not thread safe.
				// Another thread could start disposing the object
				// after the managed resources are disposed,
				// but before the disposed flag is set to true.
				// If thread safety is necessary, it must be
				// implemented by the client.
				m_IsDisposed = true;
			}
		}
		#endregion
		
		#region public methods
		/// <summary>
		///  Adds the bounds of all enabled blocks and entities to the <see cref="V2DBoundingBox"/>.
		/// </summary>
		/// <param name="boundingBox"> The bounding box to add the bounds to. </param>
		public void AddBounds(BBox2 boundingBox)
		{
			foreach (AcadImportBlock block in this)
			{
				// Custom blocks are skipped at top level; their geometry counts only through
				// references in a selected model or paper space block.
				if (!block.Selected || block.BlockType == AcadImportBlock.AcadBlockType.CustomBlock)
				{
					continue;
				}
				
				// loop through all entities in the block.
				block.Entities.AddBounds(boundingBox);

				// add bound of each entity.
				foreach (AcadImportBlockReference refEnt in block.References)
				{
					// Null entries and hidden references add nothing.
					if (refEnt == null || !refEnt.Visible)
					{
						// layer is not visible or reference is not visible.
						continue;
					}

					// test block layer
					if (refEnt.Layer != null)
					{
						// A reference without a layer is kept; one on an unselected layer is
						// skipped.
						if (!refEnt.Layer.Selected)
						{
							continue;
						}
					}

					// test referenced block
					// test block visibility
					AcadImportBlock refBlock = this[refEnt.Name];
					if ((refBlock == null) || !refBlock.Selected)
					{
						continue;
					}
					// add bounds
					Matrix4 transformation = refEnt.GetTransformation();
					refBlock.Entities.AddBounds(boundingBox, transformation);
				}
			}
		}

		/// <summary>
		///  Translates all the objects by the <see cref="Vector2"/> <paramref name="translation"/>.
		/// </summary>
		/// <param name="translation"> The translation vector. </param>
		/// <remarks> <p> The arguments given are not copied but references are passed!. </p> </remarks>
		public void Translate(Vector2 translation)
		{
			foreach (AcadImportBlock block in this)
			{
				// Entities are moved in place; the blocks themselves are not copied.
				block.Entities.Translate(translation);
			}
		}
		
		/// <summary>
		///  Restores all references.
		/// </summary>
		/// <param name="layers"> The layer list. </param>
		public void RestoreReferences(AcadImportLayerList layers)
		{
			foreach (AcadImportBlock block in this)
			{
				// Each block lets its entities resolve their references against the given layers
				// and the block itself.
				block.RestoreReferences(layers);
			}
		}
		#endregion
		

		#region properties
		/// <summary>
		///  Retrieves the block with the specified ID.
		/// </summary>
		/// <param name="name"> The block name to lookup. </param>
		/// <returns>
		///  The block or <c>null</c> if not found.
		/// </returns>
		public virtual AcadImportBlock this[string name]
		{
			get
			{
				// Linear search by exact, case-sensitive name; with duplicate names the first
				// block wins.
				foreach (AcadImportBlock block in this)
				{
					if (block.Name == name)
					{
						return block;
					}
				}				
				return null;
			}
		}
		#endregion

		#region private member variables
		private bool m_IsDisposed;
		#endregion
	}		
		
	
	/// <summary>
	/// Represents a block container.
	/// </summary>
	[Serializable]
	public class AcadImportBlock : ICloneable, ISerializable
	{
		/// <summary> Determines the block type. </summary>
		public enum AcadBlockType
		{
			/// <summary> The model space block. </summary>
			ModelSpaceBlock,
			/// <summary> The paper space block. </summary>
			PaperSpaceBlock,
			/// <summary> Custom defined block. </summary>
			CustomBlock
		}
		
		#region public constructors

		/// <summary>
		/// Initial <see cref="AcadImportBlock"/> constructor.
		/// </summary>
		/// <param name="id"> The block id. </param>
		/// <param name="name"> The block name. </param>
		/// <param name="origin"> The base point of the block. </param>
		public AcadImportBlock(long id, string name, Vector3 origin)
		{
			m_ID = id;
			m_Name = name;
			m_Selected = true;
			m_Entities = new AcadImportEntityList();
			m_References = new AcadImportEntityList();
			// A null origin becomes a new Vector3, so Origin is never null.
			m_Origin = origin ?? new Vector3();
			// The type is derived from the name, so a block named *MODEL_SPACE is model space
			// without further setup.
			m_BlockType = GetBlockType();
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="source"> The <see cref="AcadImportBlock"/> to copy. </param>
		public AcadImportBlock(AcadImportBlock source)
		{
			m_ID = source.m_ID;
			m_Name = source.m_Name;
			m_Selected = source.m_Selected;
			m_Entities = (AcadImportEntityList)source.m_Entities.Clone();
			m_References = (AcadImportEntityList)source.m_References.Clone();
			// The origin gets its own vector so later changes to either block do not affect the
			// other.
			m_Origin = new Vector3(source.m_Origin);
			m_BlockType = source.m_BlockType;
		}					
		#endregion

		#region secondary ctor
		/// <summary>
		/// The <see cref="AcadImportBlock"/> deserialization constructor.
		/// </summary>
		/// <param name="info"> The SerializationInfo to be used during object deserialization. </param>
		/// <param name="context"> The StreamingContext for the given serialized data stream. </param>
		protected AcadImportBlock(SerializationInfo info, StreamingContext context)
		{
			// NOTE:
			// block data is still valid, even if the deserialization of the ID fails
			try
			{
				// If the ID cannot be read it stays 0 and the rest of the block is still restored.
				m_ID = (long)info.GetValue("ID", typeof(long));
			}
			catch
			{
				// getting block id failed
			}
			
			try
			{
				m_Name = info.GetString("Name");
				m_Selected = info.GetBoolean("Selected");
				m_Entities = (AcadImportEntityList)info.GetValue("Entities", typeof(AcadImportEntityList));
				// Files older than 0.3 carry no References; an empty list is used instead.
				if (DocumentLoader.CheckFileVersion(context, 0, 3))
				{
					m_References = (AcadImportEntityList)info.GetValue("References", typeof(AcadImportEntityList));
				}
				else
				{
					m_References = new AcadImportEntityList();
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Deserialization-Constructor", ex, LoggingType.Error);
				// After a failure while reading the fields, Name, Entities and References are still non-null.
				if (m_Name == null)
				{
					m_Name = String.Empty;
				}
				if (m_Entities == null)
				{
					m_Entities = new AcadImportEntityList();
				}
				m_References = new AcadImportEntityList();
			}
			
			// Files older than 0.4 carry no origin; those blocks use a new Vector3.
			if (DocumentLoader.CheckFileVersion(context, 0, 4))
			{
				try
				{
					// block base point
					m_Origin = (Vector3)info.GetValue("Origin", typeof(Vector3));
				}
				catch (Exception ex)
				{
					Logging.Log(this, "Deserialization-Constructor", ex, LoggingType.Error);
					m_Origin = new Vector3();
				}
			}
			else
			{
				m_Origin = new Vector3();
			}
						
			// BlockType is never stored; it is always recomputed from the restored name.
			m_BlockType = GetBlockType();
		}					
		#endregion

		#region implementation of ICloneable
		/// <summary>
		///  Clones this instance.
		/// </summary>
		/// <returns> A deep copy of this instance. </returns>
		public object Clone()
		{
			return new AcadImportBlock(this);
		}
		#endregion

		#region implementation of ISerializable
		/// <summary>
		/// Populates a <see cref="SerializationInfo"/> object with the
		/// data required to serialize this <see cref="AcadImportBlock"/>.
		/// <para>
		/// This method is required by the <see cref="ISerializable"/> interface.
		/// </para>
		/// </summary>
		/// <param name="info"> The <see cref="SerializationInfo"/> to populate with data. </param>
		/// <param name="context"> The <see cref="StreamingContext"/> for the serialization. </param>
		/// <remarks>
		/// The serialization engine will automatically call the deserialization constructor
		/// of this class.
		/// </remarks>>
		/// <seealso cref="AcadImportBlock(SerializationInfo, StreamingContext)"
		///   >deserialization constructor</seealso>
		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Keys must match the deserialization constructor; BlockType is left out because it
			// follows from Name.
			info.AddValue("ID", m_ID);
			info.AddValue("Name", m_Name);
			info.AddValue("Selected", m_Selected);
			info.AddValue("Entities", m_Entities);
			info.AddValue("References", m_References);			
			info.AddValue("Origin", m_Origin);
		}
		#endregion
	
		#region properties
		/// <summary>
		///  Gets the blocks ID.
		/// </summary>
		public long ID
		{
			get { return m_ID; }
		}
		
		/// <summary>
		///  Gets the blocks name.
		/// </summary>
		public string Name
		{
			get { return m_Name; }
		}
		
		/// <summary>
		///  Gets or sets the selection state.
		/// </summary>
		public bool Selected
		{
			get { return m_Selected; }
			set { m_Selected = value; }
		}
		
		/// <summary>
		///  Gets the entity list.
		/// </summary>
		public AcadImportEntityList Entities
		{
			get { return m_Entities; }
		}		

		/// <summary>
		///  Gets the entity referneces.
		/// </summary>
		public AcadImportEntityList References
		{
			get { return m_References; }
		}		
		
		/// <summary>
		///  Gets origin of the block.
		/// </summary>
		public Vector3 Origin
		{
			get { return m_Origin; }
		}

		/// <summary>
		///  Gets the block type of this block.
		/// </summary>
		public AcadBlockType BlockType
		{
			get { return m_BlockType; }
		}
		#endregion
				
		#region public methods
		/// <summary>
		///  Copies the values of this instance to the destination block.
		/// </summary>
		/// <param name="destBlock"> The destination block. </param>
		public void CopyValuesTo(AcadImportBlock destBlock)
		{
			if (destBlock == null)
			{
				// A null destination is ignored without an error.
				return;				
			}
			
			destBlock.m_ID = m_ID;
			destBlock.m_Name = m_Name;
			destBlock.m_Selected = m_Selected;
			// deep copies
			destBlock.m_Entities = (AcadImportEntityList)m_Entities.Clone();
			destBlock.m_References = (AcadImportEntityList)m_References.Clone();
			// m_Origin is readonly, so the values are copied into the destination's existing
			// vector instead of replacing it.
			m_Origin.CopyValuesTo(destBlock.m_Origin);
			destBlock.m_BlockType = m_BlockType;
		}
		
		/// <summary>
		///  Copies the values of the source block to this instance.
		/// </summary>
		/// <param name="sourceBlock"> The source block. </param>
		public void CopyValuesFrom(AcadImportBlock sourceBlock)
		{
			if (sourceBlock == null)
			{
				return;
			}				
			// copy to this
			sourceBlock.CopyValuesTo(this);
		}

		/// <summary>
		///  Restores all references.
		/// </summary>
		/// <param name="layers"> The layer list. </param>
		public void RestoreReferences(AcadImportLayerList layers)
		{
			foreach (AcadImportEntity entity in m_Entities)
			{
				if (entity != null)
				{
					entity.RestoreReferences(this, layers);
				}
			}
			foreach (AcadImportEntity reference in m_References)
			{
				if (reference != null)
				{
					reference.RestoreReferences(this, layers);
				}
			}
		}
		#endregion
		
		#region private methods
		/// <summary>
		///  Gets the block type.
		/// </summary>
		/// <returns> The block type. </returns>
		private AcadBlockType GetBlockType()
		{
			// The comparison ignores case, so *model_space also counts as model space; a null name
			// ends up as CustomBlock.
			if (String.Compare(m_Name, "*MODEL_SPACE", true) == 0)
			{
				return AcadBlockType.ModelSpaceBlock;
			}
			if (String.Compare(m_Name, "*PAPER_SPACE", true) == 0)
			{
				return AcadBlockType.PaperSpaceBlock;
			}
			return AcadBlockType.CustomBlock;
		}
		#endregion
		
		#region overrides of Object
		/// <summary>
		///  Gets the <see cref="AcadImportBlock.Name"/> as string.
		/// </summary>
		/// <returns>
		///  The <see cref="AcadImportBlock.Name"/> as string.
		/// </returns>
		public override string ToString()
		{
			return m_Name;
		}
		#endregion
			
		#region private member variables
		private long m_ID;
		private string m_Name;
		private bool m_Selected;
		private AcadImportEntityList m_Entities;
		private AcadImportEntityList m_References;
		/// <summary>
		/// Only constructors assign this field; CopyValuesTo changes its contents instead.
		/// </summary>
		private readonly Vector3 m_Origin;
		private AcadBlockType m_BlockType;
		#endregion

		#region block names
		// these names are given by the ACAD dxf documentation
		private const string MODEL_SPACE_TEST = "*MODEL_SPACE";
		private const string PAPER_SPACE_TEST = "*PAPER_SPACE";
		#endregion
	}
}
