/*
 * Builds a bank-shaped terrain form along a line as a square grid of Segments*3 by Segments*3
 * vertices. Each height is props.Height times a profile along the line (v) times a profile across
 * it (w), both sampled by Lagrange interpolation over the fixed seven-point bump built in init,
 * plus the terrain top level. ConstructSolidGeometry fills verts, which HeightPoints, GetClipPoly,
 * the top-view 2D rep and GetVisualizationObject all read; the copy and deserialization
 * constructors leave verts null until it runs. Move, Reshape, applied dialog data and
 * OnReconstructSolidGeometry call it again. GetVisualizationObject, used only while EditInDialog
 * is set, triangulates verts into a grass surface and lays a flat ground layer at the top level.
 */
using System;
using System.Collections.Generic;

using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyVisu.Public;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;

using Torvolio.CaltaRa.Model;
using System.Runtime.Serialization;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	[Serializable]
	public class TerrainFormBank : BaseTerrainShaper
	{
		#region --- data members ---
		/// <summary>
		/// Row-major grid: index i*segments+j, where i runs along the line and j across it.
		/// </summary>
		private Vertex3List verts;
		/// <summary>
		/// Bump profile: 0 at x 0 and 1, rising to 1 at x 0.5; it is sampled only with parameters
		/// from 0 to 1.
		/// </summary>
		private Vector2[] pointList;
		//-----------------------------------------------------------------------------------------------------------------------
		#endregion // data members

		#region --- constructor / destructor ---
		public TerrainFormBank( Document doc , TerrainFormBankProperties defaultProperties) : base( doc)
		{
			// Works on a clone so the default properties stay unchanged, and gives the element its
			// own visualization materials.
			TerrainFormBankProperties tp = (TerrainFormBankProperties)defaultProperties.Clone();
			objectProps.Add( tp);

			// generate a copy of all material from outlet props
			tp.Materials.CloneOrInstantiateVisuMaterials();

			init();

			ConstructSolidGeometry();
		}

		/// <summary>
		/// Without a document the top level stays 0 and the given properties are used directly, not
		/// cloned.
		/// </summary>
		internal TerrainFormBank( TerrainFormBankProperties tp) : base((Document)null)
		{
			objectProps.Add( tp);

			// generate a copy of all material from outlet props
			tp.Materials.InstantiateVisuMaterials( true);

			init();

			ConstructSolidGeometry();
		}

		/// <summary>
		/// Initializes a new instance of the TerrainFormBank class
		/// that is a copy of the specified TerrainFormBank.
		/// </summary>
		/// <param name="source">The TerrainFormBank to copy.</param>
		public TerrainFormBank( TerrainFormBank source) : base( source)
		{
			// Only the profile is rebuilt here; verts stays null until ConstructSolidGeometry
			// runs.
			init();
		}
		//-----------------------------------------------------------------------------------------------------------------------
		protected TerrainFormBank( SerializationInfo b, StreamingContext c) : base( b, c)
		{
			init();
		}

		private void init()
		{
			int n = 7;
			pointList = new Vector2[n];

			pointList[0] = new Vector2( -0.25 , 0.0);
			pointList[1] = new Vector2( 0.0 , 0.0);
			pointList[2] = new Vector2( 0.25 , 0.5);
			pointList[3] = new Vector2( 0.5 , 1.0);
			pointList[4] = new Vector2( 0.75 , 0.5);
			pointList[5] = new Vector2( 1.0 , 0.0);
			pointList[6] = new Vector2( 1.25 , 0.0);
		}
		#endregion // constructor / destructor

		#region --- methods ---
		public override void Insert2DRep( ViewMan2D viewMan)
		{
			// The top view draws the convex hull of the grid's xy positions, the same outline
			// GetClipPoly returns, with the property line and fill styles.
			if( viewMan is ViewManTopView)
			{
				Vector2List list = new Vector2List();
				foreach( Vertex3 v in verts)
					list.Add( new Vector2( v.Position.x , v.Position.y));

				viewMan.InsertPoly2( this , Poly2.ConvexHull( list) , Props.LineProps , Props.FillProps , V2DObjectBehaviorFlags.Default);
			}
			else
				base.Insert2DRep( viewMan);
		}

		public override void Insert3DRep( ViewMan3D viewMan)
		{
		}

		public override object Clone()
		{
			TerrainFormBank clone = new TerrainFormBank( this);
			// Clone gets a fresh GUID, while CloneUndo keeps whatever the copy constructor set.
			clone.objectGuid = Guid.NewGuid();

			return clone;
		}

		public override object CloneUndo()
		{
			return new TerrainFormBank( this);
		}

		protected override void OnAppliedData( AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData( eventArgs);

			// Without dialog event args the geometry and the visualization are rebuilt as if the
			// data were applied.
			if( eventArgs == null || eventArgs.EventArgs == null)
			{
				ConstructSolidGeometry();
				visualizationObject = CreateVisualizationObject();
				return;
			}

			switch( eventArgs.EventArgs.Reason)
			{
				case DialogChangeReason.CancelDialog:
					break;

				// Temporary data only refreshes the visualization and leaves verts as they are;
				// only DataApplied rebuilds the grid.
				case DialogChangeReason.TempDataApplied:
					UpdateVisualizationObject();
					break;

				case DialogChangeReason.DataApplied:
					ConstructSolidGeometry();
					visualizationObject = CreateVisualizationObject();
					break;
			}
		}

		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			// Only the x and y of the translation move the line; the grid is rebuilt before the
			// base move runs.
			Props.Line.Translate(new Vector2(translation.x, translation.y));

			ConstructSolidGeometry();

			base.Move (translation, createUndoEntry);
		}

		public override string GetTypeName( TypeNameCase nameCase)
		{
			if( nameCase == TypeNameCase.UpperCase)
				return( ResourceHelper.GetString( "strTerrainFormBank"));

			return( base.GetTypeName( nameCase));
		}

		public override System.Collections.IList PreparePageDialog( CyDialogPageArgs args)
		{
			if( args == null)
				return( null);

			args.PageDialog.Text = ResourceHelper.GetString( "strTerrainDlgTitle");

			System.Collections.IList pages = AddDialogPages( args);
			args.PageDialog.DataEventHandling = PageEventHandlingType.Exclusive;

			return( pages);
		}

		public override ISceneNode GetVisualizationObject()
		{
			TerrainFormBankProperties props = Props;
			// Outside dialog editing no scene node is produced.
			if( props == null || props.EditInDialog == false)
				return( null);

			// Built once with two geometry children, 0 for the grass surface and 1 for the ground
			// layer; later calls clear and refill the same nodes.
			if( this.visualizationObject == null)
			{
				visualizationObject = SceneManager.CreateGroupNode();
				visualizationObject.AddChild( SceneManager.CreateGeometryNode());
				visualizationObject.AddChild( SceneManager.CreateGeometryNode());

				visualizationObject.GetChild(0).Material = SceneManager.LoadMaterial( "*\\AEC\\Grass01.mat");
				visualizationObject.GetChild(1).Material = SceneManager.LoadMaterial( "*\\AEC\\Ground01.mat");
			}

			IGeometryNode geoTerrain = visualizationObject.GetChild(0) as IGeometryNode;
			IGeometryNode geoClippping = visualizationObject.GetChild(1) as IGeometryNode;

			if( geoTerrain != null)
				geoTerrain.ClearGeometry();

			if( geoClippping != null)
				geoClippping.ClearGeometry();

			// Must match the segments count in ConstructSolidGeometry so the indexes hit verts;
			// for Segments 2, n is 6, giving 36 vertices and 25 cells.
			int n = props.Segments * 3;
			double topLevel = 0.0;

			if( this.Document != null)
				topLevel = AECManager.GetEnvironment( Document).Terrain.TopLevel;

			List<VertexTriangle3> triangles = TerrainMath.DelauneyTriangulate( verts);

			foreach( VertexTriangle3 t in triangles)
			{
				if( geoTerrain != null)
				{
					geoTerrain.AddVertex( t.p1);
					geoTerrain.AddVertex( t.p2);
					geoTerrain.AddVertex( t.p3);
					geoTerrain.AddFace();
				}
			}

			// One quad per grid cell, flattened to the top level with normal (0, 0, -1) and
			// texture coordinates equal to x and y, added in the order v1, v4, v3, v2.
			for( int i = 0; i < (n-1); i++)
			{
				for( int j = 0; j < (n-1); j++)
				{
					Vector3 v1 = verts[(i+0)*n+(j+0)].Position;
					Vector3 v2 = verts[(i+1)*n+(j+0)].Position;
					Vector3 v3 = verts[(i+1)*n+(j+1)].Position;
					Vector3 v4 = verts[(i+0)*n+(j+1)].Position;

					if( geoClippping != null)
					{
						geoClippping.AddVertex( v1.x , v1.y , topLevel , 0.0 , 0.0 , -1.0 , v1.x , v1.y);
						geoClippping.AddVertex( v4.x , v4.y , topLevel , 0.0 , 0.0 , -1.0 , v4.x , v4.y);
						geoClippping.AddVertex( v3.x , v3.y , topLevel , 0.0 , 0.0 , -1.0 , v3.x , v3.y);
						geoClippping.AddVertex( v2.x , v2.y , topLevel , 0.0 , 0.0 , -1.0 , v2.x , v2.y);
						geoClippping.AddFace();
					}
				}
			}

			return( visualizationObject);
		}

		public override void ConstructSolidGeometry()
		{
			// Disposing the old visualization makes GetVisualizationObject rebuild its nodes from
			// the new grid.
			ClearSolidGeometry();

			if( visualizationObject != null)
				DisposeVisualizationObject( true);

			TerrainFormBankProperties props = Props;
			// Without properties it returns with verts unchanged.
			if( props == null)
				return;

			double topLevel = 0.0;
			if( this.Document != null)
				topLevel = AECManager.GetEnvironment( Document).Terrain.TopLevel;

			double h = props.Height;
			int segments = props.Segments * 3;

			int n = 0;
			// Horizontal run of each bank side, Height times the tangent of Slope in radians; for
			// Height 2 and Slope π/4 the run is 2.
			double slope = props.Height * Math.Tan( props.Slope);
			double length = props.Line.Length;

			double[] x = new double[segments];
			double[] v = new double[segments];

			// x holds three runs of Segments samples: the run-up from -slope with the first half
			// of the profile, the flat part along the line with v 1, and the run-down from length
			// with the second half. For Segments 2, slope 2 and length 10, x is -2, -1, 0, 5, 10,
			// 11 and v is 0, 1, 1, 1, 1, 0.
			double start = -slope;
			double inc = slope / props.Segments;
			for( int i = 0; i < props.Segments; i++)
			{
				// With a single segment the divisor is kept at one, so f stays finite.
				double f = (double)i / (double)Math.Max( 1 , props.Segments - 1);
				x[n] = start + i * inc;
				v[n] = TerrainMath.LagrangeInterpolate( pointList , f * 0.5);
				n++;
			}

			start = 0.0;
			inc = length / props.Segments;
			for( int i = 0; i < props.Segments; i++)
			{
				x[n] = start + i * inc;
				v[n] = 1.0;
				n++;
			}

			start = length;
			inc = slope / props.Segments;
			for( int i = 0; i < props.Segments; i++)
			{
				double f = (double)i / (double)Math.Max( 1 , props.Segments - 1);
				x[n] = start + i * inc;
				v[n] = TerrainMath.LagrangeInterpolate( pointList , f * 0.5 + 0.5);
				n++;
			}

			double[] y = new double[segments];
			double[] w = new double[segments];

			start = -slope;
			// Across the line, y starts at -slope and steps by 2*slope/segments, so the last
			// sample is slope minus one step; w samples the whole profile, 0 at both edges.
			inc = 2 * slope / segments;

			for( int j = 0; j < segments; j++)
			{
				double f = (double)j / (double)(segments - 1);
				y[j] = start + j * inc;
				w[j] = TerrainMath.LagrangeInterpolate( pointList , f);
			}

			verts = new Vertex3List( segments * segments);

			double angle = props.Line.Angle;

			// c is reused and mutated by Rotate and Translate, so both coordinates are reassigned
			// each time before it is rotated by the line angle and moved to p1.
			Vector2 c = new Vector2();
			for( int i = 0; i < segments; i++)
			{
				for( int j = 0; j < segments; j++)
				{
					c.x = x[i];
					c.y = y[j];
					c.Rotate( angle);
					c.Translate( props.Line.p1);

					double q = h * v[i] * w[j] + topLevel;
					verts.Add( new Vertex3( c.x , c.y , q , c.x , c.y , 0 , 0 , 0));
					// The vertex just added sits at i*segments+j; its position is then moved by
					// the element's transformation matrix.
					verts[i*segments+j].Position.Transform( transformation.Matrix);
				}
			}

			// Each cell's face normal, from the edge toward the next i crossed with the edge
			// toward the next j, is added to its four corners; the next loop normalizes the sums.
			for( int i = 0; i < (segments-1); i++)
			{
				for( int j = 0; j < (segments-1); j++)
				{
					Vector3 v1 = verts[(i+0)*segments+(j+0)].Position;
					Vector3 v2 = verts[(i+1)*segments+(j+0)].Position;
					Vector3 v3 = verts[(i+0)*segments+(j+1)].Position;

					Vector3 vec1 = v2 - v1;
					Vector3 vec2 = v3 - v1;

					Vector3 normal = Vector3.CrossProduct( vec1 , vec2);
					normal.Normalize();

					verts[(i+0)*segments+j+0].Normal.Translate( normal);
					verts[(i+1)*segments+j+0].Normal.Translate( normal);
					verts[(i+1)*segments+j+1].Normal.Translate( normal);
					verts[(i+0)*segments+j+1].Normal.Translate( normal);
				}
			}

			for( int i = 0; i < segments; i++)
			{
				for( int j = 0; j < segments; j++)
				{
					// Border vertices lie at the top level before the transformation, because v or
					// w is 0 there, so they get a straight-up normal instead of the summed one.
					if( i == 0 || i == (segments-1) || j == 0 || j == (segments-1))
						verts[i*segments+j].Normal.SetValues( 0 , 0 , 1);

					verts[i*segments+j].Normal.Normalize();
				}
			}
		}

		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();
			ConstructSolidGeometry();
		}

		//-----------------------------------------------------------------------------------------------------------------------
		#endregion // methods

		#region --- properties ---
		public override Vertex3List HeightPoints
		{
			// Null until ConstructSolidGeometry has run.
			get { return( verts); }
		}

		public override TerrainOp CombineMode
		{
			get { return( Props.CombineMode); }
		}

		public override Poly2 GetClipPoly()
		{
			Vector2List list = new Vector2List();
			foreach( Vertex3 v in verts)
				list.Add( new Vector2( v.Position.x , v.Position.y));

			return( Poly2.ConvexHull( list));
		}

		public TerrainFormBankProperties Props
		{ 
			// Looked up on each access; null if no TerrainFormBankProperties is attached.
			get{ return( objectProps.GetTypedObject( typeof( TerrainFormBankProperties)) as TerrainFormBankProperties);}
		}
		//-----------------------------------------------------------------------------------------------------------------------
		#endregion // properties

		#region --- update related ---
		public override void Reshape( BaseObjectEventDataReshaped reshapeData , bool createUndoEntry)
		{
			// Only a Line3 reshape is used; its z values are dropped, the grid is rebuilt, and the
			// environment's whole terrain is rebuilt so that it reflects the new bank.
			base.Reshape( reshapeData , createUndoEntry);

			if( reshapeData != null && reshapeData.newGeo != null)
			{
				TerrainFormBankProperties props = this.Props;
				Line3 l = reshapeData.newGeo as Line3;

				if( l != null && props != null)
				{
					props.Line.p1 = new Vector2( l.p1.x , l.p1.y);
					props.Line.p2 = new Vector2( l.p2.x , l.p2.y);

					ConstructSolidGeometry();

					BEnvironment env = AECManager.GetEnvironment( objectDocument);
					if( env != null)
						env.Terrain.TerrainObject.Rebuild( false);
				}
			}
		}

		public override IGeo3D GeometricData
		{
			get 
			{
				TerrainFormBankProperties props = this.Props;
				if( props != null)
					return( new Line3( props.Line));
			
				return( base.GeometricData);
			}
		}
		//-----------------------------------------------------------------------------------------------------------------------
		#endregion //update related
	}
	//-----------------------------------------------------------------------------------------------------------------------
}
