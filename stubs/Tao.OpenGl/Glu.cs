// Stand-in for Tao.OpenGl.Glu (the Tao binding of the GLU library glu32.dll): the members Torvolio.CyVisu calls.
// The polygon tesselator is done here in managed code (ear clipping, holes joined to their outline by bridge
// edges), so it works without glu32.dll and without a GL context; it answers through the same callbacks as GLU,
// always with GL_TRIANGLES. gluPerspective, gluLookAt and gluBuild2DMipmaps go through Gl.
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace Tao.OpenGl
{
    public static class Glu
    {
        public const int GLU_INVALID_ENUM = 100900;
        public const int GLU_INVALID_VALUE = 100901;
        public const int GLU_OUT_OF_MEMORY = 100902;
        public const int GLU_TESS_BEGIN = 100100;
        public const int GLU_TESS_VERTEX = 100101;
        public const int GLU_TESS_END = 100102;
        public const int GLU_TESS_ERROR = 100103;
        public const int GLU_TESS_EDGE_FLAG = 100104;
        public const int GLU_TESS_COMBINE = 100105;
        public const int GLU_TESS_WINDING_RULE = 100140;
        public const int GLU_TESS_BOUNDARY_ONLY = 100141;
        public const int GLU_TESS_TOLERANCE = 100142;
        public const int GLU_TESS_MISSING_BEGIN_POLYGON = 100151;
        public const int GLU_TESS_MISSING_BEGIN_CONTOUR = 100152;
        public const int GLU_TESS_MISSING_END_POLYGON = 100153;
        public const int GLU_TESS_MISSING_END_CONTOUR = 100154;

        public delegate void TessBeginCallback(int type);
        public delegate void TessEndCallback();
        public delegate void TessErrorCallback(int errorCode);

        /// <summary>A tesselation object: the contours given since gluTessBeginPolygon and the callbacks.</summary>
        public sealed class GLUtesselator
        {
            internal readonly Dictionary<int, Delegate> Callbacks = new Dictionary<int, Delegate>();
            internal readonly List<List<TessVertex>> Contours = new List<List<TessVertex>>();
            internal List<TessVertex> Contour;
            internal bool InPolygon;
            internal bool BoundaryOnly;
        }

        internal sealed class TessVertex
        {
            public double X, Y, Z, U, V;
            public object Data;
            public TessVertex(double x, double y, double z, object data) { X = x; Y = y; Z = z; Data = data; }
        }

        #region matrices and textures
        public static void gluPerspective(double fovy, double aspect, double zNear, double zFar)
        {
            double f = 1.0 / Math.Tan(fovy * Math.PI / 360.0);
            double d = zNear - zFar;
            Gl.glMultMatrixd(new double[] {
                f / aspect, 0, 0, 0,
                0, f, 0, 0,
                0, 0, (zFar + zNear) / d, -1,
                0, 0, 2 * zFar * zNear / d, 0 });
        }

        public static void gluLookAt(double eyeX, double eyeY, double eyeZ, double centerX, double centerY, double centerZ,
            double upX, double upY, double upZ)
        {
            double[] f = Normalize(centerX - eyeX, centerY - eyeY, centerZ - eyeZ);
            double[] s = Normalize(f[1] * upZ - f[2] * upY, f[2] * upX - f[0] * upZ, f[0] * upY - f[1] * upX);
            double[] u = { s[1] * f[2] - s[2] * f[1], s[2] * f[0] - s[0] * f[2], s[0] * f[1] - s[1] * f[0] };
            Gl.glMultMatrixd(new double[] {
                s[0], u[0], -f[0], 0,
                s[1], u[1], -f[1], 0,
                s[2], u[2], -f[2], 0,
                0, 0, 0, 1 });
            Gl.glTranslated(-eyeX, -eyeY, -eyeZ);
        }

        private static double[] Normalize(double x, double y, double z)
        {
            double l = Math.Sqrt(x * x + y * y + z * z);
            return l > 0 ? new[] { x / l, y / l, z / l } : new[] { x, y, z };
        }

        /// <summary>Loads the texture image (the driver makes the smaller levels); answers 0 as GLU does on success.</summary>
        public static int gluBuild2DMipmaps(int target, int internalFormat, int width, int height, int format, int type, object data)
        {
            // Unlike GLU, which scales the image to power-of-two sizes and builds and uploads
            // every mipmap level itself, this stub sends only level 0, unscaled, and answers 0
            // even when no context is current.
            Gl.glTexImage2D(target, 0, internalFormat, width, height, 0, format, type, data);
            return 0;
        }

        public static string gluErrorString(int errorCode)
        {
            switch (errorCode)
            {
                case 0: return "no error";
                case GLU_INVALID_ENUM: return "invalid enumerant";
                case GLU_INVALID_VALUE: return "invalid value";
                case GLU_OUT_OF_MEMORY: return "out of memory";
                case GLU_TESS_MISSING_BEGIN_POLYGON: return "gluTessBeginPolygon() must precede a gluTessEndPolygon()";
                case GLU_TESS_MISSING_BEGIN_CONTOUR: return "gluTessBeginContour() must precede a gluTessEndContour()";
                case GLU_TESS_MISSING_END_POLYGON: return "gluTessEndPolygon() must follow a gluTessBeginPolygon()";
                case GLU_TESS_MISSING_END_CONTOUR: return "gluTessEndContour() must follow a gluTessBeginContour()";
                default: return "unknown error " + errorCode;
            }
        }
        #endregion

        #region tesselator
        public static GLUtesselator gluNewTess() { return new GLUtesselator(); }

        public static void gluDeleteTess(GLUtesselator tess)
        {
            if (tess == null) return;
            tess.Contours.Clear();
            tess.Callbacks.Clear();
        }

        public static void gluTessCallback(GLUtesselator tess, int which, TessBeginCallback func) { SetCallback(tess, which, func); }
        public static void gluTessCallback(GLUtesselator tess, int which, TessEndCallback func) { SetCallback(tess, which, func); }
        public static void gluTessCallback(GLUtesselator tess, int which, TessErrorCallback func) { SetCallback(tess, which, func); }
        /// <summary>Any other callback form (vertex and combine callbacks of the caller's own delegate types).</summary>
        public static void gluTessCallback(GLUtesselator tess, int which, Delegate func) { SetCallback(tess, which, func); }

        private static void SetCallback(GLUtesselator tess, int which, Delegate func)
        {
            // Ids up to 100111 also take the edge-flag and *_DATA forms; they are stored, but Emit
            // and Error call only the begin, vertex, end and error ids, whereas GLU also calls
            // edge-flag and *_DATA callbacks.
            if (which < GLU_TESS_BEGIN || which > 100111) { Error(tess, GLU_INVALID_ENUM); return; }
            if (func == null) tess.Callbacks.Remove(which); else tess.Callbacks[which] = func;
        }

        public static void gluTessProperty(GLUtesselator tess, int which, double value)
        {
            // The winding rule and tolerance are accepted and dropped; GLU fills by the winding
            // rule (odd by default), while this stub triangulates without it.
            if (which == GLU_TESS_BOUNDARY_ONLY) tess.BoundaryOnly = value != 0.0;
            else if (which != GLU_TESS_WINDING_RULE && which != GLU_TESS_TOLERANCE) Error(tess, GLU_INVALID_ENUM);
        }

        public static void gluTessBeginPolygon(GLUtesselator tess, IntPtr polygonData)
        {
            if (tess.InPolygon) Error(tess, GLU_TESS_MISSING_END_POLYGON);
            tess.Contours.Clear();
            tess.Contour = null;
            tess.InPolygon = true;
        }

        public static void gluTessBeginContour(GLUtesselator tess)
        {
            if (!tess.InPolygon) { Error(tess, GLU_TESS_MISSING_BEGIN_POLYGON); return; }
            if (tess.Contour != null) Error(tess, GLU_TESS_MISSING_END_CONTOUR);
            tess.Contour = new List<TessVertex>();
        }

        public static void gluTessVertex(GLUtesselator tess, double[] location, object data)
        {
            if (tess.Contour == null) { Error(tess, GLU_TESS_MISSING_BEGIN_CONTOUR); return; }
            tess.Contour.Add(new TessVertex(location[0], location[1], location[2], data));
        }

        public static void gluTessEndContour(GLUtesselator tess)
        {
            if (tess.Contour == null) { Error(tess, GLU_TESS_MISSING_BEGIN_CONTOUR); return; }
            if (tess.Contour.Count > 0) tess.Contours.Add(tess.Contour);
            tess.Contour = null;
        }

        public static void gluTessEndPolygon(GLUtesselator tess)
        {
            if (!tess.InPolygon) { Error(tess, GLU_TESS_MISSING_BEGIN_POLYGON); return; }
            if (tess.Contour != null) gluTessEndContour(tess);
            tess.InPolygon = false;

            // The vertex data stays pinned while the callbacks read it through pointers.
            List<GCHandle> pins = new List<GCHandle>();
            try
            {
                foreach (List<TessVertex> contour in tess.Contours)
                    foreach (TessVertex v in contour)
                        if (v.Data != null && v.Data.GetType().IsArray)
                            pins.Add(GCHandle.Alloc(v.Data, GCHandleType.Pinned));
                if (tess.BoundaryOnly)
                {
                    foreach (List<TessVertex> contour in tess.Contours)
                        Emit(tess, 2 /* GL_LINE_LOOP */, contour);
                }
                else
                {
                    List<TessVertex> triangles = TessTriangulator.Triangulate(tess.Contours);
                    if (triangles.Count > 0) Emit(tess, Gl.GL_TRIANGLES, triangles);
                }
            }
            finally
            {
                foreach (GCHandle pin in pins) pin.Free();
                tess.Contours.Clear();
            }
        }

        private static void Emit(GLUtesselator tess, int type, List<TessVertex> vertices)
        {
            Invoke(tess, GLU_TESS_BEGIN, type);
            Delegate vertex;
            if (tess.Callbacks.TryGetValue(GLU_TESS_VERTEX, out vertex))
            {
                Type parameter = vertex.Method.GetParameters()[0].ParameterType;
                foreach (TessVertex v in vertices)
                {
                    object arg = v.Data;
                    // An array given as vertex data reaches an IntPtr callback as the address of
                    // its first element, pinned in gluTessEndPolygon; GLU passes on the pointer
                    // given to gluTessVertex.
                    if (parameter == typeof(IntPtr) && !(arg is IntPtr))
                        arg = arg == null ? IntPtr.Zero : Marshal.UnsafeAddrOfPinnedArrayElement((Array)arg, 0);
                    Call(vertex, arg);
                }
            }
            Invoke(tess, GLU_TESS_END);
        }

        private static void Error(GLUtesselator tess, int code)
        {
            Invoke(tess, GLU_TESS_ERROR, code);
        }

        private static void Invoke(GLUtesselator tess, int which, params object[] args)
        {
            Delegate callback;
            if (tess.Callbacks.TryGetValue(which, out callback)) Call(callback, args);
        }

        private static void Call(Delegate callback, params object[] args)
        {
            try
            {
                callback.DynamicInvoke(args);
            }
            catch (TargetInvocationException e)
            {
                // The callback's own exception leaves as GLU would let it: unwrapped.
                ExceptionDispatchInfo.Capture(e.InnerException).Throw();
            }
        }
        #endregion
    }
}
