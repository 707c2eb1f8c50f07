using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Security;
using Tao.OpenGl;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

namespace Torvolio.CyVisu
{
    public sealed class Tesselator
    {
		#region Public Objects

   		public Tesselator()
		{

		}

		/// <summary>
		/// Used by the Tesselator to perform a node welding of close points to avoid some artifacts.
		/// </summary>
		private static double NodeWeldTolerance = 0.0001;
		
		#endregion

        #region Public Methods

        /// <summary>
        /// Tesselates a Poly, which can have holes, into a list of VertexTriangle3s. Colors will be taken into account, so that the resulting triangles retain the original color of the Poly. Normals and texture coordinates will be lost.
        /// </summary>
        /// <remarks>
        /// If the Poly is guaranteed to have no holes, use the other overloads as they are less computationally heavy.
        /// </remarks>
        /// <param name="ThePoly">The Poly to tesselate.</param>
        /// <returns>A list of triangles which build up the Poly.</returns>
		public static VertexTriangle3List Tesselate(Torvolio.CyMath.Geo3D.VertexPoly3Ex ThePoly)
        {
            if (ThePoly == null) { throw new BaseArgumentNullException("ThePoly"); }
    		
            // Only the first contour is checked for size; later contours reach GLU as they are.
            if (ThePoly.ContourCount == 0 || ThePoly.Contours[0].PointCount < 3) { return new VertexTriangle3List(); }

    		
			GluTesselation aTesselator = new GluTesselation();
			return aTesselator.Tesselate(ThePoly);
        }
		
        
		/// <summary>
		/// Tesselates a Poly into a list of VertexTriangle3s. Colors will be taken into account so that the resulting triangles retain the original color of the Poly. Normals and texture coordinates will be lost.
		/// </summary>
		/// <param name="ThePoly">The Poly to tesselate.</param>
		/// <returns>A list of triangles which build up the Poly.</returns>
		public static VertexTriangle3List Tesselate(Torvolio.CyMath.Geo3D.VertexPoly3 ThePoly)
        {
            if (ThePoly == null) { throw new BaseArgumentNullException("ThePoly"); }
            
            if (ThePoly.PointCount < 3) { return new VertexTriangle3List(); }
    		
    		// The single outline is wrapped as a one-contour polygon so all overloads share the
    		// same tesselation path.
    		Torvolio.CyMath.Geo3D.VertexPoly3Ex aPoly = new Torvolio.CyMath.Geo3D.VertexPoly3Ex();
			aPoly.AddContour(ThePoly);
			
			GluTesselation aTesselator = new GluTesselation();
			return aTesselator.Tesselate(aPoly);
        }

		/// <summary>
		/// Tesselates a Poly, which can have holes, into a list of Triangle3s. Normals and texture coordinates will be lost. Colors are taken as the average of the original color of the Poly. Nodes that are closer than 10^-4 to its preceeding node are removed from the Poly if present to avoid artifacts.
		/// </summary>
		/// <remarks>
		/// If the Poly is guaranteed to have no holes, use the other overloads as they are less computationally heavy.
		/// </remarks>
		/// <param name="ThePoly">The Poly to tesselate.</param>
		/// <returns>A list of triangles which build up the Poly.</returns>
		public static Triangle3List Tesselate(Torvolio.CyMath.Geo3D.Poly3Ex ThePoly)
		{
			// Data that makes the tesselator fail returns an empty list instead of crashing.
            try
            {
                if (ThePoly == null) { throw new BaseArgumentNullException("ThePoly"); }

                if (ThePoly.ContourCount == 0 || ThePoly.Contours[0].PointCount < 3) { return new Triangle3List(); }

                // A lone triangle is returned directly without calling GLU.
                if (ThePoly.ContourCount == 1 && ThePoly.Contours[0].PointCount == 3)
                {
                    Triangle3List aTempTris = new Triangle3List();
                    Triangle3 aTriangle = new Triangle3()
                    {
                        p1 = new Vector3(ThePoly.Contours[0].Points[0]),
                        p2 = new Vector3(ThePoly.Contours[0].Points[1]),
                        p3 = new Vector3(ThePoly.Contours[0].Points[2])
                    };
                    int aTemp = aTempTris.Add(aTriangle);
                    return aTempTris;
                }

                VertexPoly3Ex aPoly = new VertexPoly3Ex();

                // Consecutive points no farther apart than NodeWeldTolerance are dropped,
                // comparing each point with the last one kept. With points at x = 0, 0.00005 and
                // 0.0002, the second is dropped and the third is kept, being 0.0002 from the
                // first.
                foreach (Poly3 aContour in ThePoly.Contours)
                {
                    Vertex3 aPreVertex = null;
                    VertexPoly3 aVertexPoly = new VertexPoly3();
                    foreach (Vector3 aVector in aContour.Points)
                    {
                        if (aPreVertex != null)
                        {
                            double aDistX = aPreVertex.Position.x - aVector.x;
                            double aDistY = aPreVertex.Position.y - aVector.y;
                            double aDistZ = aPreVertex.Position.z - aVector.z;
                            double aDist = Math.Sqrt((aDistX * aDistX) + (aDistY * aDistY) + (aDistZ * aDistZ));

                            if (aDist > NodeWeldTolerance)
                            {
                                // Normals and texture coordinates are set to zero, so the output
                                // carries only positions.
                                Vertex3 aVertex = new Vertex3(aVector.x, aVector.y, aVector.z, 0.0d, 0.0d, 0.0d, 0.0d, 0.0d);
                                int aTemp = aVertexPoly.Points.Add(aVertex);
                                aPreVertex = aVertex;
                            }
                        }
                        else
                        {
                            Vertex3 aVertex = new Vertex3(aVector.x, aVector.y, aVector.z, 0.0d, 0.0d, 0.0d, 0.0d, 0.0d);
                            int aTemp = aVertexPoly.Points.Add(aVertex);
                            aPreVertex = aVertex;
                        }
                    }
                    // Contours left with fewer than three points after welding are skipped, and so
                    // are holes that shrink that far.
                    if (aVertexPoly.Points.Count > 2) // A triangle minimum
                    {
                        aPoly.AddContour(aVertexPoly);
                    }
                }

                // Every contour collapsed during welding, so there is nothing to tesselate.
                if (aPoly.ContourCount < 1) { return new Triangle3List(); }

                GluTesselation aTesselator = new GluTesselation();
                VertexTriangle3List aTempTriangles = aTesselator.Tesselate(aPoly);

                Triangle3List aTriangles = new Triangle3List();
                foreach (VertexTriangle3 aTempTri in aTempTriangles)
                {
                    Triangle3 aTri = new Triangle3();
                    aTempTri.CopyValuesTo(aTri);
                    int aTemp = aTriangles.Add(aTri);
                }
                return aTriangles;
            }
            catch
            {
                return new Triangle3List();
            }
        }

        /// <summary>
        /// Tesselates a Poly into a list of Triangle3s. Normals and texture coordinates will be lost. Colors will be taken as the average of the original color of the Poly. Nodes that are closer than 10^-4 to its preceeding node are removed from the Poly if present to avoid artifacts.
        /// </summary>
        /// <param name="ThePoly">The Poly to tesselate.</param>
        /// <returns>A list of triangles which build up the Poly.</returns>
		public static Triangle3List Tesselate(Torvolio.CyMath.Geo3D.Poly3 ThePoly)
        {
            if (ThePoly == null) { throw new BaseArgumentNullException("ThePoly"); }

            if (ThePoly.PointCount < 3) { return new Triangle3List(); }

            Vertex3 aPreVertex = null;
            Torvolio.CyMath.Geo3D.VertexPoly3Ex aPoly = new Torvolio.CyMath.Geo3D.VertexPoly3Ex();
            Torvolio.CyMath.Geo3D.VertexPoly3 aVertexPoly = new Torvolio.CyMath.Geo3D.VertexPoly3();

            foreach (Vector3 aVector in ThePoly.Points)
            {
                if (aPreVertex != null)
                {
                    double aDistX = aPreVertex.Position.x - aVector.x;
                    double aDistY = aPreVertex.Position.y - aVector.y;
                    double aDistZ = aPreVertex.Position.z - aVector.z;
                    double aDist = Math.Sqrt((aDistX * aDistX) + (aDistY * aDistY) + (aDistZ * aDistZ));

                    if (aDist > NodeWeldTolerance)
                    {
                        Vertex3 aVertex = new Vertex3(aVector.x, aVector.y, aVector.z, 0.0d, 0.0d, 0.0d, 0.0d, 0.0d);
                        int aTemp = aVertexPoly.Points.Add(aVertex);
                        aPreVertex = aVertex;
                    }
                }
                else
                {
                    Vertex3 aVertex = new Vertex3(aVector.x, aVector.y, aVector.z, 0.0d, 0.0d, 0.0d, 0.0d, 0.0d);
                    aVertexPoly.Points.Add(aVertex);
                    aPreVertex = aVertex;
                }
            }

            // Welding can reduce a valid input below three points, for example a triangle whose
            // corners all lie within the tolerance.
            if (aVertexPoly.Points.Count < 3) { return new Triangle3List(); }

            aPoly.AddContour(aVertexPoly);

            GluTesselation aTesselator = new GluTesselation();
            VertexTriangle3List aTempTriangles = aTesselator.Tesselate(aPoly);

            Triangle3List aTriangles = new Triangle3List();
            foreach (VertexTriangle3 aTempTri in aTempTriangles)
            {
                Triangle3 aTriangle = new Triangle3();
                aTempTri.CopyValuesTo(aTriangle);
                int aTemp = aTriangles.Add(aTriangle);
            }
            return aTriangles;
        }

        /// <summary>
        /// Tesselates a Poly2Ex, which can have holes, into a list of Triangle2s.
        /// </summary>
        /// <remarks>
        /// If the Poly is guaranteed to have no holes, use the other overload as it is less computationally heavy.
        /// </remarks>
        /// <param name="ThePoly">The Poly to tesselate.</param>
        /// <returns>A list of triangles which build up the Poly.</returns>
        public static Triangle2List Tesselate(Torvolio.CyMath.Geo2D.Poly2Ex ThePoly)
        {
            if (ThePoly == null) { throw new BaseArgumentNullException("ThePoly"); }

            if (ThePoly.ContourCount == 0 || ThePoly.Contours[0].PointCount < 3) { return new Triangle2List(); }

            VertexPoly3Ex aPoly = new VertexPoly3Ex();
            foreach (Torvolio.CyMath.Geo2D.Poly2 aContour in ThePoly.Contours)
            {
                VertexPoly3 aVertexPoly = new VertexPoly3();
                foreach (Vector2 aVector in aContour.Points)
                {
                    // Flat points get z = 0 so the 3D tesselator can work on them; the z is
                    // discarded when copied back to Triangle2.
                    Vertex3 aVertex = new Vertex3(aVector.x, aVector.y, 0.0d, 0.0d, 0.0d, 0.0d, 0.0d, 0.0d);
                    int aTemp = aVertexPoly.Points.Add(aVertex);
                }

                aPoly.AddContour(aVertexPoly);
            }

            GluTesselation aTesselator = new GluTesselation();
            VertexTriangle3List aTempTriangles = aTesselator.Tesselate(aPoly);

            Triangle2List aTriangles = new Triangle2List();
            foreach (VertexTriangle3 aTempTri in aTempTriangles)
            {
                Triangle2 aTriangle = new Triangle2();
                aTempTri.CopyValuesTo(aTriangle);
                int aTemp = aTriangles.Add(aTriangle);
            }
            return aTriangles;
        }

        /// <summary>
        /// Tesselates a Poly2 into a list of Triangle2s.
        /// </summary>
        /// <param name="ThePoly">The Poly to tesselate.</param>
        /// <returns>A list of triangles which build up the Poly.</returns>
        public static Triangle2List Tesselate(Torvolio.CyMath.Geo2D.Poly2 ThePoly)
        {
            if (ThePoly == null) { throw new BaseArgumentNullException("ThePoly"); }

            if (ThePoly.PointCount < 3) { return new Triangle2List(); }

            VertexPoly3Ex aPoly = new VertexPoly3Ex();
            VertexPoly3 aVertexPoly = new VertexPoly3();
            foreach (Vector2 aVector in ThePoly.Points)
            {
                Vertex3 aVertex = new Vertex3(aVector.x, aVector.y, 0.0d, 0.0d, 0.0d, 0.0d, 0.0d, 0.0d);
                int aTemp = aVertexPoly.Points.Add(aVertex);
            }
            aPoly.AddContour(aVertexPoly);

            GluTesselation aTesselator = new GluTesselation();
            VertexTriangle3List aTempTriangles = aTesselator.Tesselate(aPoly);

            Triangle2List aTriangles = new Triangle2List();
            foreach (VertexTriangle3 aTempTri in aTempTriangles)
            {
                Triangle2 aTriangle = new Triangle2();
                aTempTri.CopyValuesTo(aTriangle);
                int aTemp = aTriangles.Add(aTriangle);
            }
            return aTriangles;
        }

        #endregion

		#region Private Objects

        internal sealed class GluTesselation
        {
        	// Delegates.
        	internal delegate void CombineCallback([In] IntPtr coords, [In]  IntPtr vertex_data, [In] IntPtr weight, [Out] IntPtr[] outData);
        	internal delegate void VertexCallback([In] IntPtr vertex_data);

        	// Prototypes, not declared in Tao meaning that we must define in our class.
        	private static void TessCallback(Glu.GLUtesselator TheTesselator, int TheWhich, CombineCallback TheCallback) { Glu.gluTessCallback(TheTesselator, TheWhich, TheCallback); }
        	/// <summary>
        	/// One overload per delegate type; the callback signature gluTessCallback expects depends
        	/// on which callback slot is set.
        	/// </summary>
        	private static void TessCallback(Glu.GLUtesselator TheTesselator, int TheWhich, VertexCallback TheCallback) { Glu.gluTessCallback(TheTesselator, TheWhich, TheCallback); }

        	// Members.
			private static CombineCallback combineCallback;
			private static VertexCallback vertexCallback;

    		/// <summary>
    		/// Set by OnBegin and read by OnEnd to decide how the collected vertices form
    		/// triangles.
    		/// </summary>
    		private int primitiveType = 0;
        	private Vertex3List vertices = new Vertex3List();
    		/// <summary>
    		/// Filled across every batch of one call and never cleared, so each GluTesselation
    		/// instance must be used for a single Tesselate call; the public methods always create
    		/// a new one.
    		/// </summary>
    		private VertexTriangle3List triangles = new VertexTriangle3List();
    		/// <summary>
    		/// Arrays whose addresses are handed to GLU stay pinned until the polygon is finished.
    		/// </summary>
    		private System.Collections.Generic.List<GCHandle> pinnedData = new System.Collections.Generic.List<GCHandle>();

    		private static unsafe double Blend(double** TheData, float* TheWeights, int TheIndex)
    		{
    			double aSum = 0.0d;
    			for (int k = 0; k < 4; k++)
    			{
    				if (TheData[k] != null) { aSum += TheWeights[k] * TheData[k][TheIndex]; }
    			}
    			return aSum;
    		}

			// Constructor.
			public GluTesselation()
			{

			}

        	// Methods.
			internal VertexTriangle3List Tesselate(Torvolio.CyMath.Geo3D.VertexPoly3Ex ThePoly)
        	{
        		vertices.Clear();

        		Glu.GLUtesselator aTesselator = Glu.gluNewTess();
        		CombineCallback aCBCombine = new CombineCallback(this.OnCombine);
        		VertexCallback aCBVertex = new VertexCallback(this.OnVertex);
        		Glu.TessBeginCallback aBegCB = new Glu.TessBeginCallback(this.OnBegin);
        		Glu.TessEndCallback aEndCB = new Glu.TessEndCallback(this.OnEnd);
        		Glu.TessErrorCallback aErrCB = new Glu.TessErrorCallback(OnError);

        		// Prevents from garbage collection.
        		combineCallback = aCBCombine;
        		vertexCallback = aCBVertex;

        		TessCallback(aTesselator, Glu.GLU_TESS_COMBINE, combineCallback);
        		TessCallback(aTesselator, Glu.GLU_TESS_VERTEX, vertexCallback);
        		Glu.gluTessCallback(aTesselator, Glu.GLU_TESS_BEGIN, aBegCB);
        		Glu.gluTessCallback(aTesselator, Glu.GLU_TESS_END, aEndCB);
        		Glu.gluTessCallback(aTesselator, Glu.GLU_TESS_ERROR, aErrCB);

        		// Zero asks for filled triangles rather than only the outline edges, which is what
        		// OnEnd expects to receive.
        		Glu.gluTessProperty(aTesselator, Glu.GLU_TESS_BOUNDARY_ONLY, 0.0d);

        		Glu.gluTessBeginPolygon(aTesselator, IntPtr.Zero);
        		try
        		{

        		for (int i = 0; i < ThePoly.ContourCount; i++)
        		{
        			Glu.gluTessBeginContour(aTesselator);
        			for (int j = 0; j < ThePoly.Contours[i].PointCount; j++)
					{
					    // A fresh eight-double array per vertex: GLU keeps the pointer and passes
					    // it back to OnVertex after gluTessEndPolygon, so one shared buffer would
					    // make every output vertex read the last values written. The layout is
					    // position x,y,z, normal x,y,z, texture u,v, and OnCombine and OnVertex
					    // read these same offsets.
					    double[] aData = new double[8];
					    aData[0] = ThePoly.Contours[i].Points[j].Position.x;
					    aData[1] = ThePoly.Contours[i].Points[j].Position.y;
					    aData[2] = ThePoly.Contours[i].Points[j].Position.z;
					    aData[3] = ThePoly.Contours[i].Points[j].Normal.x;
					    aData[4] = ThePoly.Contours[i].Points[j].Normal.y;
					    aData[5] = ThePoly.Contours[i].Points[j].Normal.z;
					    aData[6] = ThePoly.Contours[i].Points[j].TextureCoordinate.x;
					    aData[7] = ThePoly.Contours[i].Points[j].TextureCoordinate.y;
					    // The same array is passed as coordinates and as vertex data; GLU reads
					    // the first three doubles as the position.
					    GCHandle aHandle = GCHandle.Alloc(aData, GCHandleType.Pinned);
					    pinnedData.Add(aHandle);
					    Glu.gluTessVertex(aTesselator, aData, aData);
					}
					Glu.gluTessEndContour(aTesselator);
				}
      			// Triangles are collected by the callbacks during this call, so the result list is
      			// complete only after it returns.
      			Glu.gluTessEndPolygon(aTesselator);
        		}
        		finally
        		{
      			// The native tesselator object is deleted even when a callback throws.
      			Glu.gluDeleteTess(aTesselator);
      			foreach (GCHandle aPinned in pinnedData) { aPinned.Free(); }
      			pinnedData.Clear();
        		}

      			return triangles;
        	}

        	/// <summary>
        	/// Called when the tesselator starts a new batch of vertices.
        	/// </summary>
        	private void OnBegin(int ThePrimitiveType)
        	{
        		// GLU may deliver several batches per polygon, each with its own primitive type,
        		// so the vertex list starts empty for each.
        		primitiveType = ThePrimitiveType;
        		vertices.Clear();
        	}

			/// <summary>
			/// Called when the tesselator needs to create a new vertex where edges intersect.
			/// </summary>
			[HandleProcessCorruptedStateExceptions]
			private unsafe void OnCombine(IntPtr TheCoords, IntPtr TheVertexData, IntPtr TheWeights, IntPtr[] TheOutData)
        	{
        		try
        		{
            		double* p1 = (double*)TheCoords;
            		double** p2 = (double**)TheVertexData;
            		float* w = (float*)TheWeights;

    				double[] pData = new double[8];
    				pData[0] = p1[0];
    				pData[1] = p1[1];
    				pData[2] = p1[2];
    				// Each weight multiplies its own neighbouring vertex's data, so the result is a
    				// blend of the neighbours; absent neighbours are skipped.
    				pData[3] = Blend(p2, w, 3);
    				pData[4] = Blend(p2, w, 4);
    				pData[5] = Blend(p2, w, 5);

					double aNorm = Math.Sqrt((pData[3] * pData[3]) + (pData[4] * pData[4]) + (pData[5] * pData[5]));
					// Renormalise only when the length is not zero, so a zero normal stays zero
					// instead of becoming NaN.
					if (aNorm > double.Epsilon) { pData[3] /= aNorm; pData[4] /= aNorm; pData[5] /= aNorm; }

            		pData[6] = Blend(p2, w, 6);
            		pData[7] = Blend(p2, w, 7);

					// The pointer handed back to GLU points into a managed array that stays
					// pinned until the polygon is finished, as GLU reads it later in OnVertex.
					GCHandle aHandle = GCHandle.Alloc(pData, GCHandleType.Pinned);
					pinnedData.Add(aHandle);
					TheOutData[0] = aHandle.AddrOfPinnedObject();
            	}
				catch (AccessViolationException E)
				{
    				Logging.Log(null, E.Message);
					throw E;
				}
        	}
			
			/// <summary>
			/// Called when the tesselator adds a vertex.
			/// </summary>
			[HandleProcessCorruptedStateExceptions]
			private unsafe void OnVertex(IntPtr TheVertexData)
			{
				Vertex3 aVertex = new Vertex3();

				try
				{
            		double* p = (double*)TheVertexData;
            		// Reads the eight doubles written either by the contour loop or by OnCombine.
            		aVertex.SetValues(p[0], p[1], p[2], p[3], p[4], p[5], p[6], p[7]);
				}
				catch (AccessViolationException E)
				{
    				Logging.Log(null, E.Message);
    				aVertex = null;
				}
				
        		if (aVertex != null) { int aTemp = vertices.Add(aVertex); }
			}

			/// <summary>
			/// Called when the vertexes added need to be saved in triangle format.
			/// </summary>
			private void OnEnd() 
			{
            	// An empty batch produces no triangles.
            	if (vertices.Count == 0) { return; }

				if (primitiveType == Gl.GL_TRIANGLES)
				{
				    if (vertices.Count >= 3)
					{
						// For each triplet create a new triangle.
						for (int i = 0; i < vertices.Count; i += 3)
						{
							Vertex3 aVertex1 = vertices[i];
							Vertex3 aVertex2 = vertices[i + 1];
							Vertex3 aVertex3 = vertices[i + 2];
							int aTemp = triangles.Add(new VertexTriangle3(aVertex1, aVertex2, aVertex3));
						}
					}
				}
				else if (primitiveType == Gl.GL_TRIANGLE_STRIP)
				{
					// Create a new triangle for every point, taking the current vertex plus the last two.
					for (int i = 2, j = 0; i < vertices.Count; i++, j++)
					{
					    Vertex3 aVertex1 = null;
					    Vertex3 aVertex2 = null;
					    Vertex3 aVertex3 = null;
						// Odd steps swap the last two vertices so every strip triangle keeps the
						// same winding. With vertices 0..4, steps give (0,1,2), (1,3,2), (2,3,4).
						if ((i % 2) != 0)
						{
						    aVertex1 = vertices[j];
						    aVertex2 = vertices[j + 2];
						    aVertex3 = vertices[j + 1];
						}
						else
						{
						    aVertex1 = vertices[j];
						    aVertex2 = vertices[j + 1];
						    aVertex3 = vertices[j + 2];
						}
						int aTemp = triangles.Add(new VertexTriangle3(aVertex1, aVertex2, aVertex3));
					}
				}
				else if (primitiveType == Gl.GL_TRIANGLE_FAN)
				{
					// First point remains constant.
					Vertex3 aVertex1 = vertices[0];
					// A fan of n vertices gives n-2 triangles sharing vertex 0; for 5 vertices:
					// (0,1,2), (0,2,3), (0,3,4).
					for (int i = 2; i < vertices.Count; i++)
					{
						Vertex3 aVertex2 = vertices[i - 1];
						Vertex3 aVertex3 = vertices[i];
						int aTemp = triangles.Add(new VertexTriangle3(aVertex1, aVertex2, aVertex3));
					}
				}
			}

            /// <summary>
            /// Called when the tesselator encounters an error.
            /// </summary>
            private void OnError(int TheError)
            {
                // The exception leaves gluTessEndPolygon by unwinding; only the Poly3Ex overload
                // catches it and returns an empty list.
                throw new InvalidOperationException(Glu.gluErrorString(TheError));
            }
        }

		#endregion
    }
}
