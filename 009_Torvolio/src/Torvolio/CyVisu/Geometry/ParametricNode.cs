using System.Linq;
using Torvolio.CyVisu.Geometry;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyVisu.Geometry
{
	/// <summary>
	/// Base class for primitives which tesselate themselves
	/// </summary>
	public class ParametricNode : GeometryNode
	{
		#region Construction

		/// <summary>
		/// Creates a new instance.
		/// </summary>
		/// <param name="creator">Factory creating the instance</param>
		public ParametricNode(ISceneNodeFactory creator)
			: base(creator)
		{
		}
		
		#endregion
		#region Properties
		
		/// <summary>
		/// Determines wether the node is drawable
		/// </summary>
		public override bool Drawable
		{
			get
			{
				// Geometry is rebuilt on demand, so a dirty node is tessellated before its
				// drawability or display list is read.
				if (dirty)
				{
					Tesselate();
				}
				return base.Drawable;
			}
		}

		/// <summary>
		/// Gets the display list used for caching 
		/// </summary>
		public override IDisplayList DisplayList
		{
			get
			{
				if (dirty)
				{
					Tesselate();
				}
				return base.DisplayList;
			}
		}
		#endregion
		#region Methods	
		
		/// <summary>
		/// Copies property values from another object.
		/// </summary>
		/// <param name="sourceNode">Source object</param>
		/// <param name="cloneMaterials">Flag, wether materials will be cloned or shared</param>
		/// <param name="cloneTextures">Flag, wether textures will be cloned or shared</param>
		public override void CopyFrom(ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures)
		{
			if (! (sourceNode is ParametricNode))
				throw new BaseInvalidOperationException("sourceNode");
			base.CopyFrom(sourceNode, cloneMaterials, cloneTextures);
		    // Copied parameters invalidate the geometry, so the next read tessellates again.
		    this.dirty = true;
			this.inside = false;
		}		

		/// <summary>
		/// Deletes all cached geometry
		/// </summary>
		public override void ClearGeometry()
		{
            // Geometry edits pass through only between BeginConstruct and EndConstruct, so outside
            // callers cannot change the tessellated result.
            if (!inside)
                return;
			base.ClearGeometry();
		}
		
		/// <summary>
		/// Adds a new vertex to the outer skin
		/// </summary>
		/// <param name="x">x component of vertex position</param>
		/// <param name="y">y component of vertex position</param>
		/// <param name="z">z component of vertex position</param>
		/// <param name="nx">x component of vertex normal</param>
		/// <param name="ny">y component of vertex normal</param>
		/// <param name="nz">z component of vertex normal</param>
		/// <param name="u">x component of texture coordinate</param>
		/// <param name="v">y component of texture coordinate</param>
		public override void AddVertex(double x, double y, double z, double nx, double ny,
			double nz, double u, double v)
		{
            if (!inside)
                return;
			base.AddVertex(x, y, z, nx, ny, nz, u, v);
		}

		/// <summary>
		/// Adds a new vertex to one of the holes
		/// </summary>
		/// <param name="HoleIdx">Hole number</param>
		/// <param name="x">x component of vertex position</param>
		/// <param name="y">y component of vertex position</param>
		/// <param name="z">z component of vertex position</param>
		/// <param name="nx">x component of vertex normal</param>
		/// <param name="ny">y component of vertex normal</param>
		/// <param name="nz">z component of vertex normal</param>
		/// <param name="u">x component of texture coordinate</param>
		/// <param name="v">y component of texture coordinate</param>
		public override void AddHoleVertex(int HoleIdx, double x, double y, double z, double nx,
			double ny, double nz, double u, double v)
		{
            if (!inside)
                return;
			base.AddHoleVertex(HoleIdx, x, y, z, nx, ny, nz, u, v);
		}
		

		/// <summary>
		/// Triangulates and closes the front face
		/// </summary>
		public override void AddFace()
		{
            if (!inside)
                return;
			base.AddFace();
		}
		#endregion
		#region Fields

		private bool dirty = true;

	    #endregion
	    #region Methods
        /// <summary>
        /// Gets the value of the dirty flag
        /// </summary>
        protected virtual bool GetDirty()
        {
            return dirty;
        }

        /// <summary>
        /// Sets the value of the dirty flag
        /// </summary>
        protected virtual void SetDirty(bool newState)
        {
            dirty = newState;
        }

        /// <summary>
        /// Starts tesselation
        /// </summary>
        protected virtual void BeginConstruct()
        {
            inside = true;
        }

        /// <summary>
        /// Ends tesselation
        /// </summary>
        protected virtual void EndConstruct()
        {
            inside = false;
        }

        /// <summary>
        /// Tesselates the object (i.e. converts it into a triangular geometry)
        /// </summary>
        public virtual void Tesselate()
        {
            // The order matters: the construction flag must be set before clearing and rebuilding,
            // or the guarded edits are ignored; the dirty flag is cleared only after the rebuild.
            if (!GetDirty())
                return;
            BeginConstruct();
            ClearGeometry();
            UpdateGeometry();
            EndConstruct();
            SetDirty(false);
            // Fit bounds to computed object
            InvalidateBounds(true);
        }

		/// <summary>
		/// Updates the geometry
		/// </summary>
		protected virtual void UpdateGeometry()
		{
		}
		/// <summary>
		/// Starts false, so geometry edits are ignored until Tesselate opens construction.
		/// </summary>
		private bool inside;

		#endregion
	}
}
