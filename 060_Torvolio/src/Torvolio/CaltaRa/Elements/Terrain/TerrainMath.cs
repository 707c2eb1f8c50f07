/*
 * Static geometry helpers for terrain: widening a path into a closed band polygon, Lagrange
 * polynomial interpolation, Delaunay triangulation of vertices, and a cubic spline step between
 * four points. The triangulation works as an incremental sweep. It encloses the points in a large
 * triangle and inserts each vertex by deleting every triangle whose circumcircle contains it. It
 * then joins the boundary of the resulting hole to the new vertex, and at the end drops the
 * triangles that touch the enclosing corners. CircumCircle and the private IEDGE and ITRIANGLE
 * index structs serve only that triangulation, and no method keeps state between calls.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using ViewManTopView=Torvolio.CyCore.ViewManTopView;

namespace Torvolio.CaltaRa.Elements.Terrain
{
    [Serializable]
    public sealed class TerrainMath
    {
        /// <summary>
        /// Tolerance for near-equal y values and for the inside-circle and finished-triangle tests
        /// of the triangulation.
        /// </summary>
        private const double EPSILON = 1E-06;
        /// <summary>
        /// Scales the neighbour differences used as tangents in CatmullRoomInterpolate.
        /// </summary>
        private const double CATMULLROM_TENSION = 0.7;

        /// <summary>
        /// Builds the outline of a band of the given total width around an open path of at least
        /// two points, offsetting each point by half the width to each side. Example: path (0,0) to
        /// (10,0) with width 2 gives left points (0,1) and (10,1) and right points (0,-1) and
        /// (10,-1). The right side is reversed and appended, which yields a clockwise outline that
        /// the final step reverses.
        /// </summary>
        public static Poly3 ExtrudePathToPolygon( Poly3 path, double width )
        {
            width /= 2;

            Poly3 left = new Poly3();
            Poly3 right = new Poly3();

            Vector3 half;

            // The end cap uses the first segment reversed, crossed with +Z, which points to the
            // left of travel: travel along +x gives +y.
            half = path.Points[ 0 ] - path.Points[ 1 ];
            half.Normalize();
            half = half.CrossProduct( Vector3.unitZ );
            half.Scale( width, width, width );
            left.Points.Add( path.Points[ 0 ] + half );
            right.Points.Add( path.Points[ 0 ] - half );

            for( int i = 1; i < path.PointCount - 1; i++ )
            {
                Vector3 dir1 = path.Points[ i ] - path.Points[ i - 1 ];
                Vector3 dir2 = path.Points[ i ] - path.Points[ i + 1 ];
                // When Normalize reports a length below double.Epsilon, as with a duplicate point,
                // there is no direction and the point is skipped.
                if( dir1.Normalize() < double.Epsilon ||
                    dir2.Normalize() < double.Epsilon )
                    continue;

                // dir1 points along the incoming segment and dir2 points back from the next point,
                // so their average lies on the corner's bisector. On a straight run they cancel
                // and the point is skipped, which loses nothing because the point lies on the
                // straight edge.
                half.x = dir1.x + ( dir2.x - dir1.x ) / 2;
                half.y = dir1.y + ( dir2.y - dir1.y ) / 2;
                half.z = 0;
                if( half.Normalize() < double.Epsilon )
                    continue;

                Vector3 perpendicular = dir1.CrossProduct( Vector3.unitZ );
                double angle = half.GetAngleTo( perpendicular );

                // Dividing by the cosine of the angle between the bisector and the segment normal
                // keeps both edges at half width from the path. At a right-angle corner that angle
                // is 45 degrees and the offset is half width times about 1.414; the offset grows
                // without bound as the turn tightens.
                double hypotenuse = Math.Abs( width / Math.Cos( angle ) );
                half.Scale( hypotenuse, hypotenuse, hypotenuse );

                // The sign of the turn decides which way the bisector faces. Example: (0,0),
                // (10,0), (10,10) with width 2 gives half (1,-1) and a cross product z of -1, so
                // half becomes (-1,1). The left point is then the inner corner (9,1) and the right
                // point is (11,-1).
                if( dir1.CrossProduct( dir2 ).z < 0 )
                    half.Invert();

                left.Points.Add( path.Points[ i ] + half );
                right.Points.Add( path.Points[ i ] - half );
            }

            half = path.Points[ path.PointCount - 2 ] - path.Points[ path.PointCount - 1 ];
            half.Normalize();
            half = half.CrossProduct( Vector3.unitZ );
            half.Scale( width, width, width );
            left.Points.Add( path.Points[ path.PointCount - 1 ] + half );
            right.Points.Add( path.Points[ path.PointCount - 1 ] - half );

            right.Revert();
            left.Points.AddRange( right.Points );
            left.Closed = true;

            // A clockwise outline is reversed here.
            if( left.Winding == Util.WindingRule.Clockwise )
                left.Revert();

            return left;
        }

        /// <summary>
        /// Evaluates at x the polynomial through all control points, summing each y times its
        /// Lagrange basis product. Example: points (0,0), (1,1), (2,4) at x = 3 give basis values
        /// 1, -3 and 3, so the result is 0 - 3 + 12 = 9. The x values must be distinct, since equal
        /// ones divide by zero; an empty array returns 0.
        /// </summary>
        public static double LagrangeInterpolate( Vector2[] controlPoints, double x )
        {
            double interpolatedPoint = 0.0;

            for( int i = 0; i < controlPoints.Length; ++i )
            {
                double dividend = 1.0;

                for( int j = 0; j < controlPoints.Length; ++j )
                    if( j != i )
                        dividend *= ( x - controlPoints[ j ].x ) / ( controlPoints[ i ].x - controlPoints[ j ].x );

                interpolatedPoint += dividend * controlPoints[ i ].y;
            }

            return interpolatedPoint;
        }

        /// <summary>
        /// Finds the circumcentre where the perpendicular bisectors of edges 1-2 and 2-3, with
        /// slopes m1 and m2, cross. Reports whether (xp, yp) lies inside or on the circle, within
        /// EPSILON of the squared radius. rsqr receives the square root of that squared radius,
        /// which is the radius itself.
        /// </summary>
        private static bool CircumCircle( double xp, double yp, double x1, double y1, double x2, double y2, double x3, double y3, out double xc, out double yc, out double rsqr )
        {
            xc = 0;
            yc = 0;
            rsqr = 0;

            double m1, m2, mx1, mx2, my1, my2;
            double dx, dy, drsqr;

            /* Check for coincident points */
            if( Math.Abs( y1 - y2 ) < EPSILON && Math.Abs( y2 - y3 ) < EPSILON )
                return false;

            // A horizontal edge 1-2 has a vertical bisector, so the centre's x is that edge's
            // midpoint and y comes from the other bisector. Example: (0,0), (2,0), (0,2) gives m2
            // = 1, centre (1,1) and radius sqrt 2.
            if( Math.Abs( y2 - y1 ) < EPSILON )
            {
                m2 = -( x3 - x2 ) / ( y3 - y2 );
                mx2 = ( x2 + x3 ) / 2.0;
                my2 = ( y2 + y3 ) / 2.0;
                xc = ( x2 + x1 ) / 2.0;
                yc = m2 * ( xc - mx2 ) + my2;
            }
            else if( Math.Abs( y3 - y2 ) < EPSILON )
            {
                m1 = -( x2 - x1 ) / ( y2 - y1 );
                mx1 = ( x1 + x2 ) / 2.0;
                my1 = ( y1 + y2 ) / 2.0;
                xc = ( x3 + x2 ) / 2.0;
                yc = m1 * ( xc - mx1 ) + my1;
            }
            else
            {
                m1 = -( x2 - x1 ) / ( y2 - y1 );
                m2 = -( x3 - x2 ) / ( y3 - y2 );
                mx1 = ( x1 + x2 ) / 2.0;
                mx2 = ( x2 + x3 ) / 2.0;
                my1 = ( y1 + y2 ) / 2.0;
                my2 = ( y2 + y3 ) / 2.0;
                xc = ( m1 * mx1 - m2 * mx2 + my2 - my1 ) / ( m1 - m2 );
                yc = m1 * ( xc - mx1 ) + my1;
            }

            dx = x2 - xc;
            dy = y2 - yc;
            drsqr = dx * dx + dy * dy;
            rsqr = Math.Sqrt( drsqr );

            dx = xp - xc;
            dy = yp - yc;

            return ( ( dx * dx + dy * dy ) <= drsqr + EPSILON );
        }

        /// <summary>
        /// Fewer than three points throw. Returns null when the triangle store fills up or when no
        /// triangle remains after those touching the enclosing corners are removed.
        /// </summary>
        public static VertexTriangle3List DelauneyTriangulate( Vertex3List points )
        {
            if( points == null )
                throw new BaseArgumentNullException( "points" );

            if( points.Count < 3 )
                throw new BaseArgumentOutOfRangeException( "points" );

            int nv = points.Count;

            // The sweep works on a sorted clone, with three extra vertices at indexes nv to nv + 2
            // for the enclosing triangle. The finished-triangle test below relies on vertices
            // arriving in increasing x order.
            Vertex3List vertices = (Vertex3List)points.Clone();
            vertices.Sort();
            vertices.Add( new Vertex3() ); //nv + 0
            vertices.Add( new Vertex3() ); //nv + 1
            vertices.Add( new Vertex3() ); //nv + 2

            // True marks a triangle whose circumcircle lies wholly left of the current vertex.
            // Later vertices cannot fall inside it, so it is never tested again.
            bool[] triangleIsOpen = null;

            IEDGE[] BigEdges;
            int EdgesInBigEdges = 0;
            int triangleCount;
            int maxTriangles;
            int PMAX = 200;

            // Room for 4 triangles per input point, for example 12 slots for 3 points; reaching
            // that limit makes the method return null.
            maxTriangles = 4 * nv;
            triangleIsOpen = new bool[ maxTriangles ];
            ITRIANGLE[] triangles = new ITRIANGLE[ maxTriangles ];
            // The edge buffer starts at 200 entries and grows by 100 whenever the next three edges
            // might not fit.
            BigEdges = new IEDGE[ PMAX ];

            double xmin = vertices[ 0 ].Position.x;
            double xmax = xmin;
            double ymin = vertices[ 0 ].Position.y;
            double ymax = ymin;
            for( int i = 1; i < nv; i++ )
            {
                if( vertices[ i ].Position.x < xmin )
                    xmin = vertices[ i ].Position.x;
                if( vertices[ i ].Position.x > xmax )
                    xmax = vertices[ i ].Position.x;
                if( vertices[ i ].Position.y < ymin )
                    ymin = vertices[ i ].Position.y;
                if( vertices[ i ].Position.y > ymax )
                    ymax = vertices[ i ].Position.y;
            }

            double dx = xmax - xmin;
            double dy = ymax - ymin;
            // Example: points spanning 0 to 10 in x and y give dmax 10 and centre (5,5). The
            // corners are then (-195,-5), (5,205) and (205,-5), enclosing every point.
            double dmax = dx > dy ? dx : dy;
            double xmid = ( xmax + xmin ) / 2.0;
            double ymid = ( ymax + ymin ) / 2.0;

            // Create big triangle in first vertex-field:
            vertices[ nv + 0 ].Position.x = xmid - 20 * dmax;
            vertices[ nv + 0 ].Position.y = ymid - dmax;
            vertices[ nv + 0 ].Position.z = 0.0;
            vertices[ nv + 1 ].Position.x = xmid;
            vertices[ nv + 1 ].Position.y = ymid + 20 * dmax;
            vertices[ nv + 1 ].Position.z = 0.0;
            vertices[ nv + 2 ].Position.x = xmid + 20 * dmax;
            vertices[ nv + 2 ].Position.y = ymid - dmax;
            vertices[ nv + 2 ].Position.z = 0.0;

            triangles[ 0 ].p1 = nv;
            triangles[ 0 ].p2 = nv + 1;
            triangles[ 0 ].p3 = nv + 2;
            triangleIsOpen[ 0 ] = false;
            triangleCount = 1;

            // Insert vertices one by one from left to right
            for( int i = 0; i < nv; ++i )
            {
                double xp = vertices[ i ].Position.x;
                double yp = vertices[ i ].Position.y;
                EdgesInBigEdges = 0;

                for( int j = 0; j < triangleCount; j++ )
                    if( triangleIsOpen[ j ] == false )
                    {
                        double x1 = vertices[ triangles[ j ].p1 ].Position.x;
                        double y1 = vertices[ triangles[ j ].p1 ].Position.y;
                        double x2 = vertices[ triangles[ j ].p2 ].Position.x;
                        double y2 = vertices[ triangles[ j ].p2 ].Position.y;
                        double x3 = vertices[ triangles[ j ].p3 ].Position.x;
                        double y3 = vertices[ triangles[ j ].p3 ].Position.y;
                        double xc;
                        double yc;
                        double r;
                        bool inCircle = CircumCircle( xp, yp, x1, y1, x2, y2, x3, y3, out xc, out yc, out r );

                        // The circle's rightmost x, plus EPSILON, lies left of the current vertex.
                        if( xc + r + EPSILON < xp )
                            triangleIsOpen[ j ] = true;

                        // A triangle whose circle holds the vertex is deleted: its three edges go
                        // to BigEdges and the last triangle moves into slot j. j is then
                        // decremented so that slot is checked again.
                        if( inCircle )
                        {
                            if( EdgesInBigEdges + 3 >= PMAX )
                            {
                                IEDGE[] temp = new IEDGE[ PMAX + 100 ];
                                Array.Copy( BigEdges, temp, PMAX );
                                PMAX += 100;
                                BigEdges = temp;
                            }

                            BigEdges[ EdgesInBigEdges ].p1 = triangles[ j ].p1;
                            BigEdges[ EdgesInBigEdges ].p2 = triangles[ j ].p2;
                            BigEdges[ EdgesInBigEdges + 1 ].p1 = triangles[ j ].p2;
                            BigEdges[ EdgesInBigEdges + 1 ].p2 = triangles[ j ].p3;
                            BigEdges[ EdgesInBigEdges + 2 ].p1 = triangles[ j ].p3;
                            BigEdges[ EdgesInBigEdges + 2 ].p2 = triangles[ j ].p1;
                            EdgesInBigEdges += 3;
                            triangles[ j ] = triangles[ triangleCount - 1 ];
                            triangleIsOpen[ j ] = triangleIsOpen[ triangleCount - 1 ];
                            triangleCount--;
                            j--;
                        }
                    }

                // An edge listed twice, in either direction, was shared by two deleted triangles
                // and lies inside the hole, so both copies are marked -1. The remaining edges form
                // the hole's boundary.
                for( int j = 0; j < EdgesInBigEdges - 1; j++ )
                    for( int l = j + 1; l < EdgesInBigEdges; l++ )
                    {
                        if( BigEdges[ j ].p1 == BigEdges[ l ].p2 && BigEdges[ j ].p2 == BigEdges[ l ].p1 )
                        {
                            BigEdges[ j ].p1 = -1;
                            BigEdges[ j ].p2 = -1;
                            BigEdges[ l ].p1 = -1;
                            BigEdges[ l ].p2 = -1;
                        }
                        if( BigEdges[ j ].p1 == BigEdges[ l ].p1 && BigEdges[ j ].p2 == BigEdges[ l ].p2 )
                        {
                            BigEdges[ j ].p1 = -1;
                            BigEdges[ j ].p2 = -1;
                            BigEdges[ l ].p1 = -1;
                            BigEdges[ l ].p2 = -1;
                        }
                    }

                // Each surviving boundary edge is joined to vertex i to form a new triangle.
                for( int j = 0; j < EdgesInBigEdges; j++ )
                    if( BigEdges[ j ].p1 >= 0 && BigEdges[ j ].p2 >= 0 )
                    {
                        if( triangleCount >= maxTriangles )
                            return null;

                        triangles[ triangleCount ].p1 = BigEdges[ j ].p1;
                        triangles[ triangleCount ].p2 = BigEdges[ j ].p2;
                        triangles[ triangleCount ].p3 = i;
                        triangleIsOpen[ triangleCount ] = false;
                        triangleCount++;
                    }
            }

            // Triangles that use any of the three enclosing corners are removed with the same
            // swap-with-last step.
            for( int i = 0; i < triangleCount; i++ )
                if( triangles[ i ].p1 >= nv || triangles[ i ].p2 >= nv || triangles[ i ].p3 >= nv )
                {
                    triangles[ i ] = triangles[ triangleCount - 1 ];
                    triangleCount--;
                    i--;
                }

            if( triangleCount <= 0 )
                return null;

            VertexTriangle3List resultList = new VertexTriangle3List( triangleCount );

            // Vertices are taken in p3, p2, p1 order, reversing the order stored in ITRIANGLE.
            for( int i = 0; i < triangleCount; i++ )
                resultList.Add( new VertexTriangle3( vertices[ triangles[ i ].p3 ], vertices[ triangles[ i ].p2 ], vertices[ triangles[ i ].p1 ] ) );

            return resultList;
        }

        /// <summary>
        /// Cubic Hermite curve from p1 at mu 0 to p2 at mu 1. The tangent at p1 is 0.7 times p2 -
        /// p0 and the tangent at p2 is 0.7 times p3 - p1; mu0 to mu3 are the basis weights.
        /// Example: x values 0, 1, 2, 3 at mu 0.5 give weights 0.5, 0.5, 0.125 and -0.125 with both
        /// tangents 1.4, so x = 1.5.
        /// </summary>
        public static Vector3 CatmullRoomInterpolate(Vector3 p0, Vector3 p1, Vector3 p2, Vector3 p3, double mu)
        {
            Vector3 d0 = (p2-p0)*CATMULLROM_TENSION;
            Vector3 d1 = (p3-p1)*CATMULLROM_TENSION;

            double mu0, mu1, mu2, mu3;
            double mu2p = mu*mu;
            double mu3p = mu*mu*mu;

            mu0 = 2*mu3p - 3*mu2p + 1;
            mu1 = -2*mu3p + 3*mu2p;
            mu2 = mu3p - 2*mu2p + mu;
            mu3 = mu3p - mu2p;

            return new Vector3( mu0*p1.x + mu1*p2.x + mu2*d0.x + mu3*d1.x,
             mu0*p1.y + mu1*p2.y + mu2*d0.y + mu3*d1.y,
             mu0*p1.z + mu1*p2.z + mu2*d0.z + mu3*d1.z );
        }

        /// <summary>
        /// Edge between two vertex indexes; -1 in both fields marks an edge cancelled as interior.
        /// </summary>
        private struct IEDGE
        {
            public int p1;
            public int p2;
        }

        /// <summary>
        /// Triangle given by three indexes into the working vertex list; indexes of nv and above
        /// are the enclosing corners.
        /// </summary>
        private struct ITRIANGLE
        {
            public int p1;
            public int p2;
            public int p3;
        }
    }
}
