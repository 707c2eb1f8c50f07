/*
 * Builds a small material preview scene out of the children of a group node: a corner backdrop
 * with a checkerboard texture, one preview shape, a positional light and an ambient light. The
 * constructor calls CreateChildren, which creates each child only while its field is still null.
 * The backdrop geometry is cleared and added again on every call. Material and TextureTransform
 * read and write the preview shape rather than this node. Changing ObjectType builds a new shape
 * through SceneManager by its type name and carries the old shape's material and texture transform
 * over to it.
 */
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Geometry;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;


namespace SceneFactories
{
	/// <summary>
	/// Instances of this class provide a simplified interface for
	/// previewing materials.
	/// </summary>
	class MaterialPreviewNode: GroupSceneNode, IMaterialPreviewNode
	{
		#region Construction

		/// <summary>
		/// Creates a new instance.
		/// </summary>
		public MaterialPreviewNode(ISceneNodeFactory creator)
			: base(creator)
		{
			// Create a standard scene
			this.CreateChildren();
		}

		#endregion

		#region Properties

		/// <summary>
		/// Gets/Sets the material of the preview object.
		/// </summary>
		public override IMaterial Material
		{
			get
			{
				// Forwards to the preview shape, so the material stays set across shape changes
				// only because the ObjectType setter copies it to the new shape.
				return this.previewObject.Material;
			}

			set
			{
				this.previewObject.Material = value;
			}
		}

		/// <summary>
		/// Gets the texture transform of the preview object.
		/// </summary>
		public override Transform3D TextureTransform
		{
			get
			{
				return this.previewObject.TextureTransform;
			}
		}

		/// <summary>
		/// Gets/Sets the type of the preview object.
		/// </summary>
		public PreviewObjectType ObjectType
		{
			get
			{
				return this.objectType;
			}

			set
			{
				// Assigning the type already in use does nothing, so the existing shape and its
				// settings are kept.
				if (value != this.objectType)
				{
					// Make new preview object
					ISceneNode obj = null;
					switch (value)
					{
						case PreviewObjectType.Sphere:
							obj = SceneManager.CreateSceneNode("SphereNode");
							break;
						case PreviewObjectType.Cylinder:
							obj = SceneManager.CreateSceneNode("CylinderNode");
							break;
						case PreviewObjectType.Box:
							obj = SceneManager.CreateSceneNode("BoxNode");
							break;
						case PreviewObjectType.Torus:
							obj = SceneManager.CreateSceneNode("TorusNode");
							break;
					}
					// The new shape must take the material and texture transform before the old
					// shape is detached and disposed, because both values are read from the old
					// shape.
					obj.Parent = this;
					obj.Material = this.previewObject.Material;
					obj.TextureTransform.CopyValuesFrom(this.previewObject.TextureTransform);

					// Set state
					this.previewObject.Parent = null;
					SceneManager.DisposeSceneNode(this.previewObject);
					this.previewObject = obj;
					this.objectType = value;
				}
			}
		}

		#endregion
	
		#region Methods

		/// <summary>
		/// Creates the child nodes
		/// </summary>
		protected void CreateChildren()
		{
			// Make checkerboard ground
			if (this.ground == null)
			{
				// Create ground node
				this.ground = SceneManager.CreateGeometryNode();
				this.ground.Parent = this;

				// Create material
				this.ground.Material = SceneManager.CreateBaseMaterial();
				// A white base colour with full diffuse and no specular keeps the backdrop matte,
				// so the checkerboard shows unaltered; two-sided lets the faces render from either
				// side.
				this.ground.Material.BaseColor = new Color4(1, 1, 1);
				this.ground.Material.DiffuseIntensity = 1;
				this.ground.Material.SpecularIntensity = 0;
				this.ground.Material.TwoSided = true;

				// Create texture
				const uint black = 0x000000;
				const uint white = 0xffffff;
				// A 256 by 256 texture with 16-pixel cells gives 16 squares along each side.
				const int size = 256;
				const int grid = 16;
				ITexture tex = SceneManager.CreateBaseTexture();
				tex.CreateNew(size, size);
				uint c1 = black;
				uint c2 = white;
				int by = 0;
				int checkY = 0;
				while (by < size)
				{
					// The starting colour flips every 16 rows and the current colour flips every
					// 16 columns; for example pixel (0,0) is black, (16,0) and (0,16) are white,
					// and (16,16) is black again.
					if (checkY >= grid)
					{
						uint temp = c1;
						c1 = c2;
						c2 = temp;
						checkY = 0;
					}
					uint c3 = c1;
					uint c4 = c2;
					int bx = 0;
					int checkX = 0;
					while (bx < size)
					{
						if (checkX >= grid)
						{
							uint temp = c3;
							c3 = c4;
							c4 = temp;
							checkX = 0;
						}
						// Pixels are stored row by row, so position (bx, by) maps to index by *
						// 256 + bx.
						tex.Pixels[by * size + bx] = c3;
						bx++;
						checkX++;
					}
					by++;
					checkY++;
				}

				// Add texture to material
				this.ground.Material.BaseTexture = tex;
			}
			
			// Recompute geometry
			this.ground.ClearGeometry();
			// A half-extent of 1 puts every face on a 2-unit cube spanning -1 to 1 on each axis.
			double gsize = 2;
			double lx = gsize / 2;
			double ly = gsize / 2;
			double lz = gsize / 2;
			// Floor at z = -1 facing +z; each face maps the whole texture once through uv 0 to 1,
			// and AddFace closes the four vertices just added.
			this.ground.AddVertex(lx, -lz, -ly, 0, 0, 1, 1, 1);
			this.ground.AddVertex(lx, lz, -ly, 0, 0, 1, 0, 1);
			this.ground.AddVertex(-lx, lz, -ly, 0, 0, 1, 0, 0);
			this.ground.AddVertex(-lx, -lz, -ly, 0, 0, 1, 1, 0);
			this.ground.AddFace();
			// Back wall at y = 1 facing -y.
			this.ground.AddVertex(lx, lz, ly, 0, -1, 0, 0, 0);
			this.ground.AddVertex(-lx, lz, ly, 0, -1, 0, 1, 0);
			this.ground.AddVertex(-lx, lz, -ly, 0, -1, 0, 1, 1);
			this.ground.AddVertex(lx, lz, -ly, 0, -1, 0, 0, 1);
			this.ground.AddFace();
			// Side wall at x = -1 facing +x, so the three faces form an open corner around the
			// origin.
			this.ground.AddVertex(-lx, lz, ly, 1, 0, 0, 0, 0);
			this.ground.AddVertex(-lx, -lz, ly, 1, 0, 0, 1, 0);
			this.ground.AddVertex(-lx, -lz, -ly, 1, 0, 0, 1, 1);
			this.ground.AddVertex(-lx, lz, -ly, 1, 0, 0, 0, 1);
			this.ground.AddFace();
		
			// Make preview object of default type
			if (this.previewObject == null)
			{
				// Uses the current value of objectType, which before any assignment is the enum's
				// default value.
				switch (this.objectType)
				{
					case PreviewObjectType.Sphere:
						this.previewObject = SceneManager.CreateSceneNode("SphereNode");
						break;
					case PreviewObjectType.Cylinder:
						this.previewObject = SceneManager.CreateSceneNode("CylinderNode");
						break;
					case PreviewObjectType.Box:
						this.previewObject = SceneManager.CreateSceneNode("BoxNode");
						break;
					case PreviewObjectType.Torus:
						this.previewObject = SceneManager.CreateSceneNode("TorusNode");
						break;
				}
				this.previewObject.Parent = this;
			}

			// Create light sources
			if (this.sunLight == null)
			{
				this.sunLight = SceneManager.CreatePositionalLight();
				this.sunLight.Parent = this;
				// At (2, -1, 2) the light sits above the floor on the open side of the corner,
				// opposite both walls.
				this.sunLight.Position = new Vector3(gsize, -lz, gsize);
				this.sunLight.Enabled = true;
				this.sunLight.LightColor = new Color4(1, 1, 1, 0);
				this.sunLight.CastsShadows = true;
			}
			if (this.ambientLight == null)
			{
				this.ambientLight = SceneManager.CreateAmbientLight();
				this.ambientLight.Parent = this;
				this.ambientLight.Enabled = true;
				this.ambientLight.LightColor = new Color4(0.8, 0.8, 0.8, 0);
				this.ambientLight.Intensity = 1;
				this.ambientLight.AmbientIntensity = 0.75;
			}
		}

		#endregion
		#region Fields

		/// <summary>
		/// Child nodes held by this preview. CreateChildren sets each of them, and the ObjectType
		/// setter replaces previewObject.
		/// </summary>
		IGeometryNode ground;
		ISceneNode previewObject;
		ILightNode sunLight;
		ILightNode ambientLight;
		PreviewObjectType objectType;

		#endregion
	}
}
