/*
 * Box mesh centred on the local origin and built from three edge lengths. The size setters and
 * CopyFrom only store values and call SetDirty; the mesh itself is built in UpdateGeometry. That
 * method emits six four-corner faces, each closed by AddFace, and then replaces the snap points
 * with the eight corners. Width runs along x, Depth along y and Height along z.
 */
using Torvolio.CyMath;
using Torvolio.CyVisu.Geometry;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using System;


namespace SceneFactories {
	[Serializable]
	sealed class BoxNode : ParametricNode {
		#region Properties

		/// <summary>
		/// Full extent along x; the setter performs no range check, so zero or negative values are
		/// stored as given.
		/// </summary>
		public double Width {
			get {
				return this.width;
			}
			set {
				this.width = value;
				this.SetDirty( true );
			}
		}


		/// <summary>
		/// Full extent along z, not y: UpdateGeometry passes half of it as the third vertex
		/// coordinate.
		/// </summary>
		public double Height {
			get {
				return this.height;
			}
			set {
				this.height = value;
				this.SetDirty( true );
			}
		}


		public double Depth {
			get {
				return this.depth;
			}
			set {
				this.depth = value;
				this.SetDirty( true );
			}
		}

		#endregion

		/// <summary>
		/// The type check comes first, so a foreign node throws before base or size state is
		/// touched.
		/// </summary>
		public override void CopyFrom( ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures ) {
			if( !( sourceNode is BoxNode ) ) {
				throw new BaseInvalidOperationException( "sourceNode" );
			}

			base.CopyFrom( sourceNode , cloneMaterials, cloneTextures );

			// Fields are written directly rather than through the setters; the single SetDirty
			// below covers all three.
			this.width = ( (BoxNode)sourceNode ).Width;
			this.height = ( (BoxNode)sourceNode ).Height;
			this.depth = ( (BoxNode)sourceNode ).Depth;

			this.SetDirty( true );
		}

		#region Attributes

		double width = 1;
		double height = 1;
		double depth = 1;

		#endregion

		/// <summary>
		/// Field initializers have already run, so Tesselate sees the 1 by 1 by 1 defaults.
		/// </summary>
		public BoxNode( ISceneNodeFactory creator ) : base( creator ) {
			this.Tesselate( );
		}


		protected override void UpdateGeometry( ) {
			base.UpdateGeometry( );

			// Half extents centre the box: Width 2 puts x at -1 and 1. Each AddVertex takes a
			// position, then the face normal, then two texture coordinates.
			double halfWidth = this.width / 2;
			double halfHeight = this.height / 2;
			double halfDepth = this.depth / 2;

			// front face
			this.AddVertex( -halfWidth, -halfDepth, halfHeight, 0, 0, 1, 0, 0 );
			this.AddVertex( halfWidth, -halfDepth, halfHeight, 0, 0, 1, 0, 1 );
			this.AddVertex( halfWidth, halfDepth, halfHeight, 0, 0, 1, 1, 1 );
			this.AddVertex( -halfWidth, halfDepth, halfHeight, 0, 0, 1, 1, 0 );
			// In every face the corners turn counterclockwise seen from outside, so the right-hand
			// rule over them gives the same outward direction as the normal passed in.
			this.AddFace( );


			// backface
			this.AddVertex( -halfWidth, -halfDepth, -halfHeight, 0, 0, -1, 1, 0 );
			this.AddVertex( -halfWidth, halfDepth, -halfHeight, 0, 0, -1, 0, 0 );
			this.AddVertex( halfWidth, halfDepth, -halfHeight, 0, 0, -1, 0, 1 );
			this.AddVertex( halfWidth, -halfDepth, -halfHeight, 0, 0, -1, 1, 1 );
			this.AddFace( );


			// top face
			this.AddVertex( halfWidth, halfDepth, -halfHeight, 0, 1, 0, 0, 1 );
			this.AddVertex( -halfWidth, halfDepth, -halfHeight, 0, 1, 0, 1, 1 );
			this.AddVertex( -halfWidth, halfDepth, halfHeight, 0, 1, 0, 1, 0 );
			this.AddVertex( halfWidth, halfDepth, halfHeight, 0, 1, 0, 0, 0 );
			this.AddFace( );


			// bottom face
			this.AddVertex( halfWidth, -halfDepth, -halfHeight, 0, -1, 0, 1, 1 );
			this.AddVertex( halfWidth, -halfDepth, halfHeight, 0, -1, 0, 1, 0 );
			this.AddVertex( -halfWidth, -halfDepth, halfHeight, 0, -1, 0, 0, 0 );
			this.AddVertex( -halfWidth, -halfDepth, -halfHeight, 0, -1, 0, 0, 1 );
			this.AddFace( );


			// left face
			this.AddVertex( -halfWidth, halfDepth, -halfHeight, -1, 0, 0, 0, 1 );
			this.AddVertex( -halfWidth, -halfDepth, -halfHeight, -1, 0, 0, 1, 1 );
			this.AddVertex( -halfWidth, -halfDepth, halfHeight, -1, 0, 0, 1, 0 );
			this.AddVertex( -halfWidth, halfDepth, halfHeight, -1, 0, 0, 0, 0 );
			this.AddFace( );


			// right face
			this.AddVertex( halfWidth, -halfDepth, -halfHeight, 1, 0, 0, 0, 1 );
			this.AddVertex( halfWidth, halfDepth, -halfHeight, 1, 0, 0, 1, 1 );
			this.AddVertex( halfWidth, halfDepth, halfHeight, 1, 0, 0, 1, 0 );
			this.AddVertex( halfWidth, -halfDepth, halfHeight, 1, 0, 0, 0, 0 );
			this.AddFace( );


			// Update snapping points
			this.SnapPoints.Clear( );
			// Clearing first keeps repeated rebuilds from piling up points; these are the eight
			// corners, using the same x, y, z mapping as the vertices.
			this.SnapPoints.Add( new Vector3( -halfWidth, halfDepth, -halfHeight ) );
			this.SnapPoints.Add( new Vector3( -halfWidth, -halfDepth, -halfHeight ) );
			this.SnapPoints.Add( new Vector3( -halfWidth, -halfDepth, halfHeight ) );
			this.SnapPoints.Add( new Vector3( -halfWidth, halfDepth, halfHeight ) );
			this.SnapPoints.Add( new Vector3( halfWidth, -halfDepth, -halfHeight ) );
			this.SnapPoints.Add( new Vector3( halfWidth, halfDepth, -halfHeight ) );
			this.SnapPoints.Add( new Vector3( halfWidth, halfDepth, halfHeight ) );
			this.SnapPoints.Add( new Vector3( halfWidth, -halfDepth, halfHeight ) );
		}
	}
}
