using System;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyCore;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyCore.V2D;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;

using Torvolio.CaltaRa.Model;
using static Torvolio.CaltaRa.Model.BTerrain;

namespace Torvolio.CaltaRa.Elements.Terrain
{
	#region CLASS TerrainFormHeightLine

	/// <summary>
	/// A 'TerrainFormHeightLine'.
	/// </summary>
	[Serializable]
	public class TerrainFormHeightLine : BaseTerrainShaper
	{
		#region Constructors

        /// <summary>
		/// Initializes a TerrainFormHeightLine instance.
		/// </summary>
		/// <param name="doc">The Document to use.</param>
		/// <param name="defaultProperties">The properties to copy for the new object.</param>
		public TerrainFormHeightLine( Document doc, TerrainFormHeightLineProperties defaultProperties):
		base(doc)
		{
				// Clone the default properties
			TerrainFormHeightLineProperties newProps = (TerrainFormHeightLineProperties)((CyDialogData)defaultProperties).Clone();
			this.objectProps.Add( newProps);
		}

		internal TerrainFormHeightLine(TerrainFormHeightLineProperties props )
			: base((Document)null)
		{
			this.objectProps.Add( props );
		}

		/// <summary>
		/// Initializes a TerrainFormHeightLine instance.
		/// </summary>
		/// <param name="source">The TerrainFormHeightLine to use.</param>
		public TerrainFormHeightLine( TerrainFormHeightLine source): base(source)
		{
		}

		#region Serialization
		/// <summary>
		/// Initializes a TerrainFormHeightLine instance.
		/// </summary>
		/// <param name="info">The SerializationInfo to use.</param>
		/// <param name="context">The StreamingContext to use.</param>
		protected TerrainFormHeightLine( SerializationInfo info, StreamingContext context): base( info, context)
		{

        }
		#endregion //Serialization
		#endregion Constructors

		#region Methods

		/// <summary>
        /// For internal use only.
		/// </summary>
		/// <param name="viewMan"></param>
		public override void Insert2DRep(ViewMan2D viewMan )
		{
            TerrainFormHeightLineProperties polyLineProps = this.Props;
            if (polyLineProps == null)
                return;

			if( viewMan is ViewManTopView)
			{
                // copy control points
                Vector3List controlPoints = polyLineProps.Points;
                // At least two control points are needed to build the end tangents below; with
                // fewer, nothing is drawn.
                if (controlPoints == null || controlPoints.Count < 2)
                    return;

                // add dummy at both ends
                Poly3 pDummy = new Poly3();
                Poly3 pResult = new Poly3();
                // A point mirrored through the first point gives the first span its outer
                // neighbour: for points (0,0) and (1,0) it is (-1,0).
                pDummy.Points.Add(controlPoints[0] + (controlPoints[0] - controlPoints[1]));
                pDummy.Points.AddRange(controlPoints);
                // The same mirroring at the other end: for last two points (4,0) and (5,0) the
                // dummy is (6,0).
                pDummy.Points.Add(controlPoints[controlPoints.Count - 1] + (controlPoints[controlPoints.Count - 1] - controlPoints[controlPoints.Count - 2]));

                // Generate interpolated line.
                int segPerSpan = 16;
                double t;
                double t_inc = 1.0 / ((double)segPerSpan);

                // Each span between two real points needs a neighbour on both sides, so with n
                // control points (n+2 points in all) there are n-1 spans.
                for (int i = 1; i < pDummy.PointCount - 2; i++)
                {
                    Vector3 P1 = pDummy.Points[i - 1];
                    Vector3 P2 = pDummy.Points[i];
                    Vector3 P3 = pDummy.Points[i + 1];
                    Vector3 P4 = pDummy.Points[i + 2];

                    t = 0;
                    // t runs from 0 up to just under 1 and never reaches 1, so the last control
                    // point itself is not added to the line.
                    for (int j = 0; j < segPerSpan; j++)
                    {
                        Vector3 v = TerrainMath.CatmullRoomInterpolate(P1, P2, P3, P4, t);
                        pResult.Points.Add(v);
                        t += t_inc;
                    }
                }

				// Insert poly
                viewMan.InsertPoly3(this, pResult,
					polyLineProps.LineProps,
					HatchFillProperties.Empty,
					V2DObjectBehaviorFlags.Default);
			}
		}

		/// <summary>
		/// For internal use only.
		/// </summary>
		/// <param name="viewMan"></param>
		public override void Insert3DRep(ViewMan3D viewMan )
		{
		}

		/// <summary>
        /// For internal use only.
		/// </summary>
		public override Poly2 GetPoly2D(ViewMan2D viewMan)
		{
			TerrainFormHeightLineProperties props = this.Props;
             // A null view is handled the same way as the top view.
             if (viewMan == null || viewMan is ViewManTopView)
             {
				if( props != null && props.Points != null && props.Points.Count > 1)
					return new Poly2( props.Points, false);
            }

			return base.GetPoly2D(viewMan);
		}

        /// <summary>
		/// Creates a copy of the 'TerrainFormHeightLine' instance.
		/// <remarks>Note that <see cref="CyCore.BaseObject.objectGuid" /> of the returned object is not the same 
		/// as the one of this object.</remarks>
		/// </summary>
		/// <returns>A new 'TerrainFormHeightLine'.</returns>
		public override object Clone()
		{
			TerrainFormHeightLine pMWCopy = new TerrainFormHeightLine(this);

			// Set guid after cloning, so that it should not be cloned
			pMWCopy.objectGuid = Guid.NewGuid();

			return pMWCopy;
		}

		/// <summary>
		/// Creates a copy of the 'TerrainFormHeightLine' instance.
		/// <remarks>Note that <see cref="CyCore.BaseObject.objectGuid"/> of the returned object is the same 
		/// as the one of this object.</remarks>
		/// </summary>
		/// <returns>A new 'TerrainFormHeightLine'.</returns>
		public override object CloneUndo()
		{
			return new TerrainFormHeightLine(this);
		}

		/// <summary>
        /// Get the type name of the domain type.
		/// </summary>
		/// <param name="nameCase">The name case to be used.</param>
		/// <returns>A string containing the type name</returns>
		public override string GetTypeName( TypeNameCase nameCase)
		{
			if( nameCase == TypeNameCase.Singular)
				return ResourceHelper.GetString("strTerrainFormHeightLine" );
			else if( nameCase == TypeNameCase.Plural)
				return ResourceHelper.GetString("strTerrainFormHeightLinePlural");
			else
				return base.GetTypeName( nameCase);
		}

		/// <summary>
        /// Handles the data pages for the 'TerrainFormHeightLine' object.
		/// </summary>
		/// <param name="args">Provides the dialog and it's handling object</param>
		public override System.Collections.IList PreparePageDialog(CyDialogPageArgs args)
		{
			if( args == null)
				return null;

			// Prepare the dialog
			args.PageDialog.Text = ResourceHelper.GetString("strTerrainDlgTitle");
			System.Collections.IList l = this.AddDialogPages( args);

			// Page changes are reported through events, including each value change.
			args.PageDialog.DataEventHandling = PageEventHandlingType.Event | PageEventHandlingType.EventValueChanged;

			return l;
		}

        /// <summary>
        /// Get a representation of the object for visualization.
        /// </summary>
        /// <returns>The representation will be insert into a
        /// parent node.</returns>
        public override ISceneNode GetVisualizationObject()
        {
            return this.visualizationObject;
        }

        /// <summary>
        /// Constructs the objects solid geometry.
        /// </summary>
        public override void ConstructSolidGeometry()
        {
        }


		/// <summary>
        /// Moves the 'TerrainFormHeightLine' a specified distance.
		/// </summary>
		/// <param name="translation">The translation distance.</param>
		/// <param name="createUndoEntry">Determines whether to create a undo entry.</param>
		public override void Move(Vector3 translation, bool createUndoEntry)
		{
			// Points are moved in place, so the properties and the object change together before
			// the base class applies the move.
			foreach( Vector3 p in this.Props.Points)
			{
				p.Translate( translation);
			}
			this.ConstructSolidGeometry();

			// Apply modifications to object
			base.Move( translation, createUndoEntry);
		}

		public override void OnReconstructReferences()
		{
			base.OnReconstructReferences();
		}


		/// <summary>
		/// Called when solid geometry reconstruction is required.
		/// </summary>
		public override void OnReconstructSolidGeometry()
		{
			base.OnReconstructSolidGeometry();
		}
		#endregion Methods

		#region Properties
		public override Vertex3List HeightPoints
		{
			get
			{
				// If the properties or points are missing, an empty list is returned instead of
				// null.
				Vertex3List ret = new Vertex3List(1);
				

				TerrainFormHeightLineProperties polyLineProps = this.Props;
				if (polyLineProps == null)
					return ret;

				// copy control points
				Vector3List controlPoints = polyLineProps.Points;
				if (controlPoints == null || controlPoints.Count < 2)
					return ret;

				// Create a new one
				Poly3 cp = new Poly3();

				// add dummy at both ends
				cp.Points.Add(controlPoints[0] + (controlPoints[0] - controlPoints[1]));
				cp.Points.AddRange(controlPoints);
				cp.Points.Add(controlPoints[controlPoints.Count - 1] + (controlPoints[controlPoints.Count - 1] - controlPoints[controlPoints.Count - 2]));

				// Generate interpolated line.
				int segPerSpan = polyLineProps.Segments;
				double t;
				double t_inc	 = 1.0 / ((double)segPerSpan);

				for (int i = 1; i < cp.PointCount - 2; i++)
				{
					Vector3 P1 = cp.Points[i - 1];
					Vector3 P2 = cp.Points[i];
					Vector3 P3 = cp.Points[i + 1];
					Vector3 P4 = cp.Points[i + 2];

					t = 0;
					for (int j = 0; j < segPerSpan; j++)
					{
						Vector3 v = TerrainMath.CatmullRoomInterpolate(P1, P2, P3, P4, t);
						// Each vertex gets an upward normal and uses its plan x and y as texture
						// coordinates.
						Vertex3 v3 = new Vertex3();
						v3.Position.CopyValuesFrom( v);
						v3.Normal.SetValues( 0, 0, 1);
						v3.TextureCoordinate.SetValues( v.x,v.y);
						ret.Add(v3);
						t += t_inc;
					}
					
				}

				return ret;
			}
		}

		/// <summary>
		/// Calculates a mutation origin for the object.
		/// </summary>
		/// <param name="modification">
		///		Indicates the type of modification.
		/// </param>
		/// <returns>
		///		An origin that can be used to perform the mutation.
		/// </returns>
		public override Vector3 GetMutationOrigin(Modifications modification)
		{
			// Throws if Props is null or there are fewer than two points; the result depends only
			// on the transformation.
			Vector3List controlPoints = this.Props.Points;
			// add dummy at both ends
			Poly3 cp = new Poly3();
			cp.Points.Add(controlPoints[0] + (controlPoints[0] - controlPoints[1]));
			cp.Points.AddRange(controlPoints);
			cp.Points.Add(controlPoints[controlPoints.Count - 1] + (controlPoints[controlPoints.Count - 2] - controlPoints[controlPoints.Count - 1]));

			return this.transformation.ExtractTranslate();
		}

		/// <summary>
		/// Gets the mode in which the object is combined with others.
		/// </summary>
		public override TerrainOp CombineMode
		{
			// A height line always combines with the terrain by insertion; no other mode can be
			// set.
			get { return TerrainOp.Insert; }
		}

        /// <summary>
        /// Gets the properties object.
        /// </summary>
        public TerrainFormHeightLineProperties Props
        {
            get
            {
                // Returns null when no properties of this type are attached; callers check for
                // that.
                return this.objectProps.GetTypedObject(typeof(TerrainFormHeightLineProperties)) as TerrainFormHeightLineProperties;
            }
        }
		#endregion Properties

		#region OBJECT BASE MODIFICATION SUPPORT

        /// <summary>
		/// Reshapes this 'TerrainFormHeightLine'.
		/// </summary>
		/// <param name="reshapeData">Contains information about the reshape operation.</param>
		/// <param name="createUndoEntry">Determines whether to create a undo entry.</param>
		/// <exception cref="ReshapeException">
		/// Thrown when a reshape operation could not be performed on the object.
		/// <para>The exception should contain a detailed description of the error.</para>
		/// </exception>
		public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
		{
			// The base reshape runs first; the control points are then replaced by copies of the
			// new geometry.
			base.Reshape( reshapeData, createUndoEntry);

			if(reshapeData != null && reshapeData.newGeo != null)
			{
				
				TerrainFormHeightLineProperties props = this.Props;
				if( props != null)
				{
					// Reshape the polygon
                    Poly3 poly = null;
                    Line3 line = null;
					if( (poly = reshapeData.newGeo as Poly3) != null )
					{
						props.Points.Clear();
						foreach(Vector3 v in poly.Points)
						{
							props.Points.Add( new Vector3(v));
						}
					}
					else if( (line = reshapeData.newGeo as Line3) != null )
					{
						props.Points.Clear();
						props.Points.Add( new Vector3(line.p1));
						props.Points.Add( new Vector3(line.p2));
					}
					this.ConstructSolidGeometry();

					// Apply modifications to the terrain
                    var env = AECManager.GetEnvironment(this.objectDocument);
                    if (env != null)
					    env.Terrain.TerrainObject.Rebuild( false);
				}
			}
		}

		/// <summary>
        /// Gets the object data suitable for geometric calculations.
		/// </summary>
		public override IGeo3D GeometricData
		{
			get
			{
				TerrainFormHeightLineProperties props = this.Props;
				if( props != null)
				{
					// Exactly two points are returned as a line; any other count becomes a closed
					// polygon, even though the drawn curve is open.
					if( props.Points.Count == 2)
						return new Line3( new Vector3(props.Points[0]), new Vector3(props.Points[1]));
					else
					{
						Poly3 ret = new Poly3();
						foreach( Vector3 v in props.Points)
						{
							ret.Points.Add( new Vector3( v) );
						}
						ret.Closed = true;
						return ret;
					}
				}
				return base.GeometricData;
			}
		}
		#endregion
	}
	#endregion CLASS TerrainFormHeightLine
}
