/*
 * Wraps the solid-modelling kernel's entry points in static methods that pass solids around as
 * IntPtr handles. A handle comes from CreateSolid or CopySolid. It is then passed to the
 * construction, Boolean, transform and query methods, and it ends with DisposeSolid, which also
 * zeroes the caller's variable. Each method that takes a handle checks it, some check their
 * reference arguments too, and a missing value throws ArgumentNullException before the kernel is
 * reached. Lengths are multiplied by facIn on the way in, and volumes and areas by powers of
 * facOut on the way out, so callers work in units ten times larger than the kernel's. Failures are
 * passed on to the caller, except in IntegrityTest.
 */
namespace Torvolio.CyOpenSolid
{
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyMath.Collections;
    using System;
    using System.Runtime.InteropServices;

    public sealed class Adapter
    {
        /// <summary>
        /// Kernel units per caller unit: a caller length of 1.5 reaches the kernel as 15.
        /// </summary>
        private static double facIn = 10.0;
        /// <summary>
        /// Static initializers run in textual order, so facIn must stay above this line; below it,
        /// facIn would still be 0.0 here and facOut would become positive infinity.
        /// </summary>
        private static double facOut = 1.0 / facIn;
        /// <summary>
        /// Uniform scaling by facIn, applied to polygons and sweep vectors; it also needs facIn
        /// initialized first, or it would scale everything by zero.
        /// </summary>
        private static Matrix4 scalIn = Matrix4.Scaling(facIn, facIn, facIn);

        /// <summary>
        /// Private so the class cannot be instantiated; every member is static.
        /// </summary>
        private Adapter()
        {
        }

        public static IntPtr CreateSolid()
        {
            IntPtr ptr;
            try
            {
                unsafe
                {
                    // The kernel returns its solid as an int pointer; wrapping it in IntPtr lets
                    // managed callers hold and pass it without unsafe code.
                    int* numPtr = KernelEntryPoints.Solid();
                    ptr = new IntPtr((void*)numPtr);
                }
                return ptr;
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static IntPtr CopySolid(IntPtr solid)
        {
            IntPtr ptr;
            try
            {
                // A zero handle is refused here, as in every method below, so the kernel is never
                // handed a null pointer.
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    int* numPtr = (int*) solid.ToPointer();
                    // The handle for the copy comes back from the kernel and is returned to the
                    // caller; solid itself is passed in unchanged.
                    int* numPtr2 = KernelEntryPoints.Copy(numPtr);
                    ptr = new IntPtr((void*) numPtr2);
                    return ptr;
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void ClearSolid(IntPtr solid)
        {
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException("solid");
                }
                unsafe
                {
                    KernelEntryPoints.Clear((int*)solid.ToPointer());
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        /// <summary>
        /// The handle is taken by ref so the caller's variable can be zeroed; calling again with
        /// the same variable then fails the zero check instead of passing a disposed pointer to the
        /// kernel.
        /// </summary>
        public static void DisposeSolid(ref IntPtr solid)
        {
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException("solid");
                }
                unsafe
                {
                    KernelEntryPoints.Dispose((int*)solid.ToPointer());
                }
                // Reached only if the kernel call returned normally; if Dispose throws, the caller
                // keeps the original handle.
                solid = IntPtr.Zero;
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void SolidBox(IntPtr solid, Vector3 diag, int topSf, int bottomSf, int lateralSf)
        {
            Exception exception = null;
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // Each diagonal component is a length and is scaled, so diag (1, 2, 3) reaches
                    // the kernel as (10, 20, 30); the three Sf values pass unchanged.
                    KernelEntryPoints.Box((int*)solid.ToPointer(), diag.x * facIn, diag.y * facIn, diag.z * facIn, topSf, bottomSf, lateralSf);
                }
            }
            catch (Exception exception2)
            {
                exception = exception2;
                throw exception;
            }
        }

        public static void SolidSphere(IntPtr solid, double radius, int verticalSegments, int horizontalSegments, int Sf)
        {
            Exception exception = null;
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // Only the radius is a length: radius 0.5 becomes 5, while the segment counts
                    // and Sf pass through.
                    KernelEntryPoints.Sphere((int*)solid.ToPointer(), facIn * radius, verticalSegments, horizontalSegments, Sf);
                }
            }
            catch (Exception exception4)
            {
                exception = exception4;
                throw exception;
            }
        }

        public static void SolidCylinder(IntPtr solid, double radius, double height, int Segments, int topSf, int bottomSf, int lateralSf)
        {
            Exception exception = null;
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // Radius and height are scaled by facIn; Segments and the Sf values are counts
                    // or numbers, not lengths.
                    KernelEntryPoints.Cylinder((int*)solid.ToPointer(), facIn * radius, facIn * height, Segments, topSf, bottomSf, lateralSf);
                }
            }
            catch (Exception exception2)
            {
                exception = exception2;
                throw exception;
            }
        }

        public static void SolidTorus(IntPtr solid, double radius1, double radius2, int segmentsRadius1, int segmentsRadius2, int Sf)
        {
            Exception exception = null;
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // Both radii are lengths and are scaled; the two segment counts are not.
                    KernelEntryPoints.Torus((int*)solid.ToPointer(), facIn * radius1, facIn * radius2, segmentsRadius1, segmentsRadius2, Sf);
                }
            }
            catch (Exception exception4)
            {
                exception = exception4;
                throw exception;
            }
        }

        public static void SolidFrustrum(IntPtr solid, double bottomRadius, double topRadius, double height, int Segments, int topSf, int bottomSf, int lateralSf)
        {
            Exception exception = null;
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // Both radii and the height are scaled by facIn: bottomRadius 1, topRadius 0.5
                    // and height 2 reach the kernel as 10, 5 and 20.
                    KernelEntryPoints.Frustrum((int*)solid.ToPointer(), facIn * bottomRadius, facIn * topRadius, facIn * height, Segments, topSf, bottomSf, lateralSf);
                }
            }
            catch (Exception exception2)
            {
                exception = exception2;
                throw exception;
            }
        }

        public static void SolidSweep(IntPtr solid, Poly3Ex basePolygon, Vector3 sweepVector, int topSf, int bottomSf, int lateralSf)
        {
            Poly3Ex ex;
            Exception exception = null;
            try
            {
                // The solid, the polygon and the sweep vector must all be present; if any is
                // missing the method throws before a polygon is built.
                if (!(((solid != IntPtr.Zero) && (basePolygon != null)) && (sweepVector != null)))
                {
                    throw new ArgumentNullException();
                }
                ex = new Poly3Ex(basePolygon);
                // The kernel receives ex, built from basePolygon and then scaled by scalIn, so its
                // vertices are in kernel units.
                ex.Transform(scalIn);
                unsafe
                {
                    // The sweep vector is a length too, so a sweep of (0, 0, 2) becomes (0, 0,
                    // 20).
                    KernelEntryPoints.SweepComplex((int*)solid.ToPointer(), ex, sweepVector.Transformed(scalIn), topSf, bottomSf, lateralSf);
                }
            }
            catch (Exception exception2)
            {
                exception = exception2;
                throw exception;
            }
        }

        /// <summary>
        /// As with the other entry points, any failure here, including a null argument, is
        /// passed on to the caller.
        /// </summary>
        public static void SolidSweep(IntPtr solid, Poly3 basePolygon, Vector3 sweepVector, int topSf, int bottomSf, int lateralSf)
        {
            try
            {
                if (!(((solid != IntPtr.Zero) && (basePolygon != null)) && (sweepVector != null)))
                {
                    throw new ArgumentNullException();
                }
                // Scaled the same way as the Poly3Ex overload, but the kernel's simple sweep is
                // called instead of the complex one.
                Poly3 poly = new Poly3(basePolygon);
                poly.Transform(scalIn);
                Vector3 vector = sweepVector.Transformed(scalIn);
                unsafe
                {
                    KernelEntryPoints.SweepSimple((int*)solid.ToPointer(), poly, vector, topSf, bottomSf, lateralSf);
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void SolidRotational(IntPtr solid, Poly3 basePolygon, int nFaces, int matSf)
        {
            Poly3 polygon;
            Exception exception = null;
            try
            {
                if ((solid == IntPtr.Zero) || (basePolygon == null))
                {
                    throw new ArgumentNullException();
                }
                // Only the profile polygon is scaled; nFaces is a count and matSf is passed as
                // given.
                polygon = new Poly3(basePolygon);
                polygon.Transform(scalIn);
                unsafe
                {
                    KernelEntryPoints.SweepRotational((int*)solid.ToPointer(), polygon, nFaces, matSf);
                }
            }
            catch (Exception exception2)
            {
                exception = exception2;
                throw exception;
            }
        }

        public static void SolidSplit(IntPtr solid, Plane plane, IntPtr solidAbove, IntPtr solidBelow, int sectionSf)
        {
            Plane plane2;
            Exception exception = null;
            try
            {
                // The source and both output handles must be nonzero, so the two outputs have to
                // exist as solids before the split.
                if ((((solid == IntPtr.Zero) || (plane == null)) || (solidAbove == IntPtr.Zero)) || (solidBelow == IntPtr.Zero))
                {
                    throw new ArgumentNullException();
                }
                plane2 = new Plane(plane);
                // The normal is a direction and stays as it is; only the offset D is a length. A D
                // of 2 becomes 20, which keeps the plane in the same place relative to the scaled
                // solid.
                plane2.D = plane.D * facIn;
                unsafe
                {
                    KernelEntryPoints.Split((int*)solid.ToPointer(), plane2, (int*)solidAbove.ToPointer(), (int*)solidBelow.ToPointer(), sectionSf);
                }
            }
            catch (Exception exception2)
            {
                exception = exception2;
                throw exception;
            }
        }

        public static void SolidConstruct(IntPtr solid, Poly3List polygons, int areaSf)
        {
            try
            {
                if ((solid == IntPtr.Zero) || (polygons == null))
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // One areaSf applies to every polygon here; the int[] overload takes one per
                    // polygon.
                    KernelEntryPoints.Construct((int*)solid.ToPointer(), polygons, areaSf);
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void SolidConstructEx(IntPtr solid, VertexPoly3List polygons, int areaSf)
        {
            try
            {
                if ((solid == IntPtr.Zero) || (polygons == null))
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // Same checks as SolidConstruct; the list type decides which kernel entry
                    // point is called.
                    KernelEntryPoints.ConstructEx((int*)solid.ToPointer(), polygons, areaSf);
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Like SolidConstruct with one area surface number per polygon (areaSfs[i] for polygons[i]).
        /// </summary>
        public static void SolidConstruct(IntPtr solid, Poly3List polygons, int[] areaSfs)
        {
            try
            {
                if ((solid == IntPtr.Zero) || (polygons == null) || (areaSfs == null))
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    KernelEntryPoints.Construct((int*)solid.ToPointer(), polygons, areaSfs);
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void SolidConstructEx(IntPtr solid, VertexPoly3List polygons, int[] areaSfs)
        {
            try
            {
                if ((solid == IntPtr.Zero) || (polygons == null) || (areaSfs == null))
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    KernelEntryPoints.ConstructEx((int*)solid.ToPointer(), polygons, areaSfs);
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void Union(IntPtr solidOperand1, IntPtr solidOperand2)
        {
            try
            {
                if ((solidOperand1 == IntPtr.Zero) || (solidOperand2 == IntPtr.Zero))
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // The Boolean operations take no lengths, so both handles go straight to the
                    // kernel without unit conversion.
                    KernelEntryPoints.Union((int*)solidOperand1.ToPointer(), (int*)solidOperand2.ToPointer());
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void Intersection(IntPtr solidOperand1, IntPtr solidOperand2)
        {
            try
            {
                if ((solidOperand1 == IntPtr.Zero) || (solidOperand2 == IntPtr.Zero))
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    KernelEntryPoints.Intersection((int*)solidOperand1.ToPointer(), (int*)solidOperand2.ToPointer());
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Exceptions, including a zero handle, are passed on to the caller.
        /// </summary>
        public static void Difference(IntPtr solidOperand1, IntPtr solidOperand2)
        {
            try
            {
                if ((solidOperand1 == IntPtr.Zero) || (solidOperand2 == IntPtr.Zero))
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    KernelEntryPoints.Difference((int*)solidOperand1.ToPointer(), (int*)solidOperand2.ToPointer());
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void Merge(IntPtr solidOperand1, IntPtr solidOperand2)
        {
            try
            {
                if ((solidOperand1 == IntPtr.Zero) || (solidOperand2 == IntPtr.Zero))
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    KernelEntryPoints.Merge((int*)solidOperand1.ToPointer(), (int*)solidOperand2.ToPointer());
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void OptimizeSolid(IntPtr solid)
        {
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException("solid");
                }
                unsafe
                {
                    KernelEntryPoints.Optimize((int*)solid.ToPointer());
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void Rotate(IntPtr solid, double rotationX, double rotationY, double rotationZ)
        {
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // Rotation angles are not lengths, and rotating about the origin commutes with
                    // uniform scaling, so they pass without facIn.
                    KernelEntryPoints.Rotate((int*)solid.ToPointer(), rotationX, rotationY, rotationZ);
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void Scale(IntPtr solid, double scaleFactor)
        {
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // The factor is a ratio and is the same in both unit systems, so it is not
                    // multiplied by facIn: a factor of 2 doubles the solid either way.
                    KernelEntryPoints.Scale((int*)solid.ToPointer(), scaleFactor);
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void Translate(IntPtr solid, double translationX, double translationY, double translationZ)
        {
            Exception exception = null;
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // Translations are lengths: (1, 0, -0.5) reaches the kernel as (10, 0, -5).
                    KernelEntryPoints.Translate((int*)solid.ToPointer(), facIn * translationX, facIn * translationY, facIn * translationZ);
                }
            }
            catch (Exception exception2)
            {
                exception = exception2;
                throw exception;
            }
        }

        /// <summary>
        /// Only the translation part is a length and is scaled by facIn; the rest of the matrix
        /// passes through unchanged.
        /// </summary>
        public static void Transform(IntPtr solid, Matrix4 transformation)
        {
            try
            {
                if ((solid == IntPtr.Zero) || (transformation == null))
                {
                    throw new ArgumentNullException();
                }
                Matrix4 matrix = new Matrix4(transformation);
                // Runs for i = 0 to 2 only, so matrix[3, 3] is left alone, while the first three
                // entries of the fourth row and the fourth column are multiplied. A translation
                // row of (1, 2, 3) becomes (10, 20, 30).
                for (int i = 0; i < 3; i++)
                {
                    matrix[3, i] = matrix[3, i] * facIn;
                    matrix[i, 3] = matrix[i, 3] * facIn;
                }
                unsafe
                {
                    KernelEntryPoints.Transform((int*)solid.ToPointer(), matrix);
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void Revert(IntPtr solid)
        {
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    KernelEntryPoints.Revert((int*)solid.ToPointer());
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        /// <summary>
        /// min and max are filled in place by the kernel, already in the caller's units, so no facOut
        /// is applied here.
        /// </summary>
        public static void GetBounds(IntPtr solid, Vector3 min, Vector3 max)
        {
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    KernelEntryPoints.GetBounds((int*)solid.ToPointer(), min, max);
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static Face[] GetGeometry(IntPtr solid)
        {
            Face[] faces;
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                // faces must be definitely assigned before it can be passed by ref; the kernel
                // stores the array it builds there, and that array is returned as is.
                faces = null;
                unsafe
                {
                    KernelEntryPoints.GetGeometry((int*)solid.ToPointer(), ref faces);
                }
            }
            catch (Exception exception)
            {
                throw;
            }
            return faces;
        }

        public static double Volume(IntPtr solid)
        {
            Exception exception = null;
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    double vol = KernelEntryPoints.Volume((int*) solid.ToPointer());
                    // Volume scales with the cube of length. A cube of side 1 in caller units is
                    // 10 per side in the kernel, which reports 1000, and 1000 * 0.1 * 0.1 * 0.1
                    // gives 1 up to rounding.
                    return vol * (facOut * (facOut * facOut));
                }
            }
            catch (Exception exception2)
            {
                exception = exception2;
                throw exception;
            }
        }

        public static double Area(IntPtr solid)
        {
            Exception exception = null;
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    double area = KernelEntryPoints.Area((int*) solid.ToPointer());
                    // Area scales with the square: the same cube's surface is 600 in kernel units,
                    // and 600 * 0.1 * 0.1 gives 6.
                    return area * (facOut * facOut);
                }
            }
            catch (Exception exception2)
            {
                exception = exception2;
                throw exception;
            }
        }

        /// <summary>
        /// Declares the return value as a one-byte boolean for interop callers.
        /// </summary>
        [return: MarshalAs(UnmanagedType.U1)]
        public static bool IsEmpty(IntPtr solid)
        {
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    return KernelEntryPoints.IsEmpty((int*)solid.ToPointer());
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        [return: MarshalAs(UnmanagedType.U1)]
        public static bool IntegrityTest(IntPtr solid)
        {
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    return KernelEntryPoints.IntegrityTest((int*)solid.ToPointer());
                }
            }
            catch (Exception)
            {
                // Unlike the other methods, any failure here, a zero handle included, comes back
                // as false instead of being thrown.
                return false;
            }
        }

        public static int GetSurfaceNb(IntPtr solid)
        {
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    // The surface number is a plain integer and passes between caller and kernel
                    // without unit conversion.
                    return KernelEntryPoints.GetSurfaceNb((int*) solid.ToPointer());
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public static void SetSurfaceNb(IntPtr solid, int surfaceNb)
        {
            try
            {
                if (solid == IntPtr.Zero)
                {
                    throw new ArgumentNullException();
                }
                unsafe
                {
                    KernelEntryPoints.SetSurfaceNb((int*) solid.ToPointer(), surfaceNb);
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }
    }
}
