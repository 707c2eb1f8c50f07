using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CyOpenSolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.SceneGraph;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Torvolio.CySolid
{
	/// <summary>
	/// Owns one kernel handle in the field solid. Dispose frees it at once, while the finalizer
	/// frees it only whenever the garbage collector runs, so code that creates many temporary
	/// solids, as the dissection and sweep code here does, disposes each one explicitly.
	/// </summary>
	[Serializable]
	public class Solid : IDisposable, ICloneable, ISerializable, IDeserializationCallback
	{
		/// <summary>
		/// Chooses how PolyBox orients its faces. CenterOnly reverts every face whose plane has the
		/// midpoint between the two polygon centres on its positive side. The two winding options
		/// keep that test for the top and bottom faces only and orient each side face from the
		/// winding normal of the named polygon instead.
		/// </summary>
		public enum PolyBoxAutoFaceOrientation
		{
			CenterOnly,
			CenterAndBottomPolyWinding,
			CenterAndTopPolyWinding
		}

		/// <summary>
		/// Bit flags kept in the field flags; IgnoreIntegrity makes IsComputable skip the kernel
		/// integrity test and check only for emptiness.
		/// </summary>
		[Flags]
		public enum SolidFlags
		{
			None = 0,
			IgnoreIntegrity = 1
		}

		/// <summary>
		/// Result of GetGeometryType. Complex covers every face set that matches none of the other
		/// patterns; only TriangularPrism and RectangularPrism pieces are considered for re-merging
		/// in MergeNextPrimitives.
		/// </summary>
		private enum SolidGeometryType
		{
			Complex,
			TriangularPrism,
			RectangularPrism,
			Pyramid,
			NegativePyramid,
			Tetrahedron
		}

		/// <summary>
		/// Per-level state of the DissectSolid recursion. It is a struct passed by value, so a
		/// level that sets SwapXY changes only its own copy and the children it creates afterwards
		/// through the copying constructor.
		/// </summary>
		private struct DissectionData
		{
			public bool OptimizeLocation;

			public int RecursionDepth;

			public bool SwapXY;

			/// <summary>
			/// Starting state for the top level: depth 0, X cuts before Y cuts, and the solid moved
			/// into its own frame when optimizeLocation is true.
			/// </summary>
			public DissectionData(bool optimizeLocation)
			{
				this.OptimizeLocation = optimizeLocation;
				this.RecursionDepth = 0;
				this.SwapXY = false;
			}

			/// <summary>
			/// State for one level deeper: the depth grows by one, SwapXY is inherited and
			/// OptimizeLocation is always false, so below the top level the solid is moved only at
			/// depth 2, where DissectSolid tests the depth itself.
			/// </summary>
			public DissectionData(Solid.DissectionData source)
			{
				this.OptimizeLocation = false;
				this.RecursionDepth = source.RecursionDepth + 1;
				this.SwapXY = source.SwapXY;
			}

			public override string ToString()
			{
				return string.Format("OptimizeLocation({0}) ; RecursionDepth({1}) ; SwapXY({2})", this.OptimizeLocation, this.RecursionDepth, this.SwapXY);
			}
		}

		/// <summary>
		/// Holds kernel copies of both operands of a boolean operation when
		/// GlobalConfig.BackupSolids is set, and zero handles otherwise. Callers keep it in a
		/// local, call Restore after a kernel exception and Dispose in a finally block, so on
		/// success the unused copies are freed and on failure the handles the kernel left behind
		/// are freed.
		/// </summary>
		private struct SolidOperationBackup
		{
			public IntPtr Operand1;

			public IntPtr Operand2;

			public SolidOperationBackup(IntPtr solid1, IntPtr solid2)
			{
				if (GlobalConfig.BackupSolids)
				{
					this.Operand1 = Adapter.CopySolid(solid1);
					this.Operand2 = Adapter.CopySolid(solid2);
					return;
				}
				this.Operand1 = IntPtr.Zero;
				this.Operand2 = IntPtr.Zero;
			}

			/// <summary>
			/// Swaps rather than copies: the caller's handle gets the backup and the backup slot
			/// takes the handle the failed operation left, so each handle still has one owner and
			/// the following Dispose frees the failed one. With backups off both slots are zero and
			/// the caller's handles stay as the kernel left them.
			/// </summary>
			public void Restore(ref IntPtr solid1, ref IntPtr solid2)
			{
				if (this.Operand1 != IntPtr.Zero)
				{
					IntPtr operand = solid1;
					solid1 = this.Operand1;
					this.Operand1 = operand;
				}
				if (this.Operand2 != IntPtr.Zero)
				{
					IntPtr operand2 = solid2;
					solid2 = this.Operand2;
					this.Operand2 = operand2;
				}
			}

			/// <summary>
			/// Frees whatever the two slots hold; an exception from the kernel is logged so that it
			/// does not escape the finally block this runs in and replace the outcome of the
			/// operation.
			/// </summary>
			public void Dispose()
			{
				try
				{
					if (this.Operand1 != IntPtr.Zero)
					{
						Adapter.DisposeSolid(ref this.Operand1);
					}
					if (this.Operand2 != IntPtr.Zero)
					{
						Adapter.DisposeSolid(ref this.Operand2);
					}
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
			}
		}

		/// <summary>
		/// Face snapshot of one solid for the dissection merge passes: its face polygons, their
		/// bounding box and its classification, computed once and stored in the solid's tag. Each
		/// face polygon's Tag is set to its plane, and that plane's Tag to the inverted normal, so
		/// FacePolyNormal and FacePolyNormalInverted read precomputed vectors instead of rebuilding
		/// planes in the nested face loops.
		/// </summary>
		private class FaceData
		{
			public readonly Poly3ExList FacesPolys;

			public readonly BBox3 Bounds;

			public readonly Solid.SolidGeometryType GeometryType;

			public FaceData(Solid solid)
			{
				this.FacesPolys = solid.FacesPolys();
				this.Bounds = this.FacesPolys.GetBBox();
				foreach (Poly3Ex localPoly3Ex in this.FacesPolys)
				{
					Plane localPlane = localPoly3Ex.GetPolygonPlane();
					localPlane.Tag = localPlane.Normal.Inverted();
					localPoly3Ex.Tag = localPlane;
				}
				// Runs after the tags are set, so GetGeometryType finds each face's plane in its
				// Tag instead of computing it again.
				this.GeometryType = solid.GetGeometryType(this.FacesPolys);
			}

			/// <summary>
			/// Returns null when the face is null or its Tag is not a Plane, which is the case for
			/// polygons that did not pass through the FaceData constructor.
			/// </summary>
			public static Vector3 FacePolyNormal(Poly3Ex facePoly)
			{
				if (facePoly != null)
				{
					Plane localPlane = facePoly.Tag as Plane;
					if (localPlane != null)
					{
						return localPlane.Normal;
					}
				}
				return null;
			}

			/// <summary>
			/// Same lookup as FacePolyNormal, but returns the inverted normal stored in the plane's
			/// Tag; a face of one prism touches a face of another when one's normal equals the
			/// other's inverted normal.
			/// </summary>
			public static Vector3 FacePolyNormalInverted(Poly3Ex facePoly)
			{
				if (facePoly != null)
				{
					Plane localPlane = facePoly.Tag as Plane;
					if (localPlane != null)
					{
						return localPlane.Tag as Vector3;
					}
				}
				return null;
			}
		}

		/// <summary>
		/// Segment count used by the short overloads of Sphere, Cylinder, Torus and Frustrum.
		/// </summary>
		public const int DefaultNumberOfSegments = 32;

		/// <summary>
		/// Kernel handle; IntPtr.Zero means no kernel solid exists, and nearly every member throws
		/// InvalidSolidException then. It is passed by ref to the kernel's dispose call and to
		/// SolidOperationBackup.Restore, which may replace it.
		/// </summary>
		protected IntPtr solid = IntPtr.Zero;

		private const double PointTolerance = 0.001;

		private const double HoleOffset = 0.01;

		private const double MinSweepExtension = 10.0;

		/// <summary>
		/// Set by the first Dispose call, even when no handle existed, so later calls and the
		/// finalizer do nothing.
		/// </summary>
		private bool disposed;

		/// <summary>
		/// Opaque value carried along for callers; the copy constructor shares the reference, and
		/// no geometry method here reads it.
		/// </summary>
		private object materialInfo;

		/// <summary>
		/// Caller data that VisualizationObject copies onto the scene node it returns. During
		/// dissection it is taken over to cache a FaceData, and pieces returned from an enabled
		/// dissection of a non-primitive solid end with a null tag.
		/// </summary>
		private object tag;

		/// <summary>
		/// Inverse of the texture frame; PolyBox sets it from the first two bottom points. When
		/// present, VisualizationObject derives texture coordinates per face through
		/// GetTextureMatrix instead of using the kernel's u and v. The copy constructor clones it.
		/// </summary>
		private Matrix34 textureMatrixInverted;

		/// <summary>
		/// Stored as the enum but edited as an int through FlagSet in IgnoreIntegrity.
		/// </summary>
		private Solid.SolidFlags flags;

		/// <summary>
		/// Set only by the deserialization constructor and read once in OnDeserialization; a
		/// readonly field can be assigned there because that is a constructor.
		/// </summary>
		private readonly Poly3ExList serializedFaces;

		public object MaterialInfo
		{
			get
			{
				return this.materialInfo;
			}
			set
			{
				this.materialInfo = value;
			}
		}

		public object Tag
		{
			get
			{
				return this.tag;
			}
			set
			{
				this.tag = value;
			}
		}

		public Matrix34 TextureMatrixInverted
		{
			get
			{
				return this.textureMatrixInverted;
			}
			set
			{
				this.textureMatrixInverted = value;
			}
		}

		/// <summary>
		/// Returns true both for a zero handle and when the kernel call throws, since result starts
		/// as true, so callers treat a failing solid as empty rather than seeing an exception.
		/// </summary>
		public bool IsEmpty
		{
			get
			{
				if (this.solid == IntPtr.Zero)
				{
					return true;
				}
				bool result = true;
				try
				{
					result = Adapter.IsEmpty(this.solid);
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
				return result;
			}
		}

		/// <summary>
		/// Unlike IsEmpty, throws on a zero handle. A kernel exception is reported as a failed
		/// test, not passed on.
		/// </summary>
		public bool IntegrityTest
		{
			get
			{
				if (this.solid == IntPtr.Zero)
				{
					throw new InvalidSolidException("External solid is null.");
				}
				bool result = true;
				try
				{
					result = Adapter.IntegrityTest(this.solid);
				}
				catch (Exception)
				{
					result = false;
				}
				return result;
			}
		}

		/// <summary>
		/// The literal 1 passed to FlagSet is the value of SolidFlags.IgnoreIntegrity; setting or
		/// clearing it leaves other bits as they are.
		/// </summary>
		public bool IgnoreIntegrity
		{
			get
			{
				return FlagSet.AllFlagsSet(this.flags, Solid.SolidFlags.IgnoreIntegrity);
			}
			set
			{
				int flagBits = (int)this.flags;
				if (value)
				{
					FlagSet.SetFlag(ref flagBits, 1);
				}
				else
				{
					FlagSet.RemoveFlag(ref flagBits, 1);
				}
				this.flags = (Solid.SolidFlags)flagBits;
			}
		}

		/// <summary>
		/// Fetches and classifies all faces on every read, so each read costs a full geometry read
		/// from the kernel.
		/// </summary>
		public bool IsPrimitve
		{
			get
			{
				return this.GetGeometryType(null) != Solid.SolidGeometryType.Complex;
			}
		}

		/// <summary>
		/// IsEmpty runs first so that the &amp;&amp; stops before IntegrityTest, which would throw
		/// on a zero handle; with IgnoreIntegrity set the kernel test is skipped entirely.
		/// </summary>
		public bool IsComputable
		{
			get
			{
				if (this.IgnoreIntegrity)
				{
					return !this.IsEmpty;
				}
				return !this.IsEmpty && this.IntegrityTest;
			}
		}

		/// <summary>
		/// A kernel exception is only logged here; the zero check after it turns that failure, or a
		/// zero result, into InvalidSolidException, so a constructed instance always holds a
		/// handle.
		/// </summary>
		public Solid()
		{
			try
			{
				this.solid = Adapter.CreateSolid();
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Constructor", ex.Message, LoggingType.Error);
			}
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("Creation of external solid failed.");
			}
		}

		/// <summary>
		/// Makes an independent kernel copy of the source geometry and clones the texture matrix,
		/// while materialInfo and tag are shared references. Flags are not copied, so a copy starts
		/// with IgnoreIntegrity off.
		/// </summary>
		public Solid(Solid source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			if (source.solid == IntPtr.Zero)
			{
				throw new BaseArgumentException("Parameter 'source' not a valid solid. External solid is null.");
			}
			this.textureMatrixInverted = null;
			if (source.TextureMatrixInverted != null)
			{
				this.textureMatrixInverted = (Matrix34)source.TextureMatrixInverted.Clone();
			}
			try
			{
				this.solid = Adapter.CopySolid(source.solid);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Copy-Constructor", ex.Message, LoggingType.Error);
			}
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("creation of external solid failed");
			}
			this.materialInfo = source.materialInfo;
			this.tag = source.tag;
		}

		/// <summary>
		/// Takes ownership of an existing kernel handle without copying it; the new instance frees
		/// it on Dispose, so the caller must not free it as well.
		/// </summary>
		private Solid(IntPtr externalSolid)
		{
			if (externalSolid == IntPtr.Zero)
			{
				throw new BaseArgumentException("Parameter 'externalSolid' not a valid solid. External solid is null.");
			}
			this.solid = externalSolid;
		}

		/// <summary>
		/// Chains to the default constructor for a fresh empty handle and only stores the face
		/// list; the geometry is built in OnDeserialization because, with ISerializable, objects
		/// read from the stream may not be fully populated while constructors run.
		/// </summary>
		protected Solid(SerializationInfo info, StreamingContext context)
			: this()
		{
			this.serializedFaces = (Poly3ExList)info.GetValue("Faces", typeof(Poly3ExList));
		}

		/// <summary>
		/// Frees the kernel handle if Dispose was never called.
		/// </summary>
		~Solid()
		{
			this.Dispose(false);
		}

		/// <summary>
		/// Clears the kernel solid before releasing the handle. Kernel exceptions are logged
		/// because this also runs on the finalizer thread, where an escaping exception would end
		/// the process. The disposing flag does not change what is freed, since the only resource
		/// is the kernel handle.
		/// </summary>
		private void Dispose(bool disposing)
		{
			if (!this.disposed && this.solid != IntPtr.Zero)
			{
				try
				{
					this.Clear();
					Adapter.DisposeSolid(ref this.solid);
				}
				catch (Exception ex)
				{
					Logging.Log(this, "Dispose", ex.Message, LoggingType.Error);
				}
			}
			this.disposed = true;
		}

		public void Dispose()
		{
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Returns a full kernel copy through the copy constructor, so the clone can be changed or
		/// disposed independently.
		/// </summary>
		public object Clone()
		{
			return new Solid(this);
		}

		/// <summary>
		/// Only the face polygons are written; material IDs, flags, tag, materialInfo and the
		/// texture matrix are not, so a deserialized solid has the single material 0 and no texture
		/// frame.
		/// </summary>
		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("Faces", this.FacesPolys());
		}

		/// <summary>
		/// Rebuilds from the outer contour of each stored face only, so holes in faces are dropped;
		/// an empty or missing list leaves the fresh handle empty.
		/// </summary>
		public virtual void OnDeserialization(object sender)
		{
			if (this.serializedFaces == null || this.serializedFaces.Count <= 0)
			{
				return;
			}
			Poly3List localPoly3List = new Poly3List(this.serializedFaces.Count);
			foreach (Poly3Ex item in this.serializedFaces)
			{
				localPoly3List.Add(item.Contours[0]);
			}
			this.Construct(localPoly3List);
		}

		/// <summary>
		/// The operators go through the static methods, which work on copies of both operands, so
		/// neither operand changes and the caller must dispose the result.
		/// </summary>
		public static Solid operator +(Solid lhs, Solid rhs)
		{
			return Solid.Union(lhs, rhs);
		}

		public static Solid operator *(Solid lhs, Solid rhs)
		{
			return Solid.Intersection(lhs, rhs);
		}

		public static Solid operator -(Solid lhs, Solid rhs)
		{
			return Solid.Difference(lhs, rhs);
		}

		/// <summary>
		/// Builds a box from a diagonal vector with separate top, bottom and side materials; a
		/// kernel exception is logged and the solid keeps whatever the kernel left.
		/// </summary>
		public void Box(Vector3 boxDiagonal, int topMaterialID, int bottomMaterialID, int lateralMaterialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (boxDiagonal == null)
			{
				throw new BaseArgumentNullException("boxDiagonal");
			}
			try
			{
				Adapter.SolidBox(this.solid, boxDiagonal, topMaterialID, bottomMaterialID, lateralMaterialID);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Box", ex.Message, LoggingType.Error);
			}
		}

		public void Box(Vector3 boxDiagonal)
		{
			this.Box(boxDiagonal, 0, 0, 0);
		}

		/// <summary>
		/// Builds a solid between two polygons with equal point counts of at least three, joining
		/// bottom edge i to top edge i with a four-point side face, so both polygons must list
		/// their corners in corresponding order. Both polygons are changed in place: they are
		/// closed, may be reverted, and become faces of the solid. Faces go to Construct as all
		/// side faces, then bottom, then top, with the material IDs in the same order.
		/// </summary>
		public void PolyBox(Poly3 bottomPoly, Poly3 topPoly, Solid.PolyBoxAutoFaceOrientation autoFaceOrientation, int topMaterialID, int bottomMaterialID, int lateralMaterialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (bottomPoly == null)
			{
				throw new BaseArgumentNullException("bottomPoly");
			}
			if (topPoly == null)
			{
				throw new BaseArgumentNullException("topPoly");
			}
			if (bottomPoly.PointCount != topPoly.PointCount || bottomPoly.PointCount < 3)
			{
				throw new BaseInvalidOperationException("Invalid solid contour.");
			}
			bottomPoly.Closed = true;
			topPoly.Closed = true;
			Poly3List localPoly3List = new Poly3List();
			ArrayList localArrayList = new ArrayList();
			// Stays null for CenterOnly, so no side face receives a winding tag.
			Vector3 windingNormal = null;
			if (autoFaceOrientation == Solid.PolyBoxAutoFaceOrientation.CenterAndBottomPolyWinding)
			{
				windingNormal = bottomPoly.GetPolygonPlane().Normal;
			}
			else if (autoFaceOrientation == Solid.PolyBoxAutoFaceOrientation.CenterAndTopPolyWinding)
			{
				windingNormal = topPoly.GetPolygonPlane().Normal;
			}
			Line3List bottomEdges = bottomPoly.GetEdges();
			Line3List topEdges = topPoly.GetEdges();
			for (int i = 0; i < bottomEdges.Count; i++)
			{
				Poly3 localPoly = new Poly3();
				localPoly.Closed = true;
				localPoly.Points.Add(bottomEdges[i].p1);
				localPoly.Points.Add(bottomEdges[i].p2);
				localPoly.Points.Add(topEdges[i].p2);
				localPoly.Points.Add(topEdges[i].p1);
				if (windingNormal != null)
				{
					if (autoFaceOrientation == Solid.PolyBoxAutoFaceOrientation.CenterAndBottomPolyWinding)
					{
						// The tag holds the winding normal crossed with the edge direction. For a
						// counter-clockwise unit square in the XY plane with normal +Z and its
						// edge from (0,0) to (1,0), this is (0,0,1) × (1,0,0) = (0,1,0), pointing
						// into the square; the orientation pass below reverts a side face whose
						// normal nearly equals it.
						Vector3 vector = windingNormal.CrossProduct(bottomEdges[i].GetDirection(true));
						localPoly.Tag = vector;
					}
					else if (autoFaceOrientation == Solid.PolyBoxAutoFaceOrientation.CenterAndTopPolyWinding)
					{
						Vector3 vector2 = windingNormal.CrossProduct(topEdges[i].GetDirection(true));
						localPoly.Tag = vector2;
					}
				}
				localPoly3List.Add(localPoly);
				localArrayList.Add(lateralMaterialID);
			}
			localPoly3List.Add(bottomPoly);
			localArrayList.Add(bottomMaterialID);
			localPoly3List.Add(topPoly);
			localArrayList.Add(topMaterialID);
			Vector3 center = bottomPoly.GetCenter();
			// A point on the line between the top and bottom centres at parameter 0.5; it lies
			// between the two caps and serves as the inside reference for the plane-side tests.
			Vector3 midPoint = new Line3(topPoly.GetCenter(), center).CreateCollinearPointEx(0.5);
			foreach (Poly3 item in localPoly3List)
			{
				Plane polygonPlane = item.GetPolygonPlane();
				PlaneSide planeSide = polygonPlane.GetPlaneSide(midPoint);
				// In CenterOnly every face, the sides included, is reverted when the reference
				// point lies on its positive side, so all face normals end up facing away from it.
				if (autoFaceOrientation != Solid.PolyBoxAutoFaceOrientation.CenterAndBottomPolyWinding && autoFaceOrientation != Solid.PolyBoxAutoFaceOrientation.CenterAndTopPolyWinding)
				{
					if (planeSide == PlaneSide.Positive)
					{
						item.Revert();
					}
				}
				else if (object.ReferenceEquals(item, bottomPoly) || object.ReferenceEquals(item, topPoly))
				{
					if (planeSide == PlaneSide.Positive)
					{
						item.Revert();
					}
				}
				else
				{
					// Side faces in the winding modes are compared with their tag at tolerance
					// 1E-05; a face with no tag or with a normal that does not match keeps its
					// winding.
					Vector3 vector3 = item.Tag as Vector3;
					if (vector3 != null && polygonPlane.Normal.NearEqual(vector3, 1E-05))
					{
						item.Revert();
					}
				}
			}
			// The ArrayList holds boxed ints; CopyTo unboxes them into the int array that
			// Construct expects.
			int[] array = new int[localArrayList.Count];
			localArrayList.CopyTo(array);
			this.Construct(localPoly3List, array);
			// Taken after the orientation pass, so the first two points reflect any reversal of
			// the bottom polygon.
			this.textureMatrixInverted = new Matrix34(bottomPoly.Points[0], bottomPoly.Points[1], true);
		}

		public void PolyBox(Poly3 bottomPoly, Poly3 topPoly, int topMaterialID, int bottomMaterialID, int lateralMaterialID)
		{
			this.PolyBox(bottomPoly, topPoly, Solid.PolyBoxAutoFaceOrientation.CenterOnly, topMaterialID, bottomMaterialID, lateralMaterialID);
		}

		public void PolyBox(Poly3 bottomPoly, Poly3 topPoly)
		{
			this.PolyBox(bottomPoly, topPoly, 0, 0, 0);
		}

		/// <summary>
		/// Builds one extrusion per contour. Counter-clockwise contours are solids and are united,
		/// and the others are holes and are subtracted. At least one counter-clockwise contour must
		/// come first, or outlineSolids[0] does not exist.
		/// </summary>
		public void PolyBoxWithHoles(Poly2List contours, double level, double height, int topMaterialID, int bottomMaterialID, int lateralMaterialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (contours == null)
			{
				throw new BaseArgumentNullException("contours");
			}
			if (contours.Count == 0)
			{
				throw new BaseArgumentException("Given contour list is empty.");
			}
			// Each extrusion is a temporary solid owned by one of these two lists and disposed at
			// the end of the method.
			SolidCollList outlineSolids = new SolidCollList();
			SolidCollList holeSolids = new SolidCollList();
			for (int i = 0; i < contours.Count; i++)
			{
				Solid extrusion = new Solid();
				if (contours[i].Winding == WindingRule.CounterClockwise)
				{
					extrusion.PolyBox(new Poly3(contours[i], level), new Poly3(contours[i], level + height), Solid.PolyBoxAutoFaceOrientation.CenterAndTopPolyWinding, topMaterialID, bottomMaterialID, lateralMaterialID);
					outlineSolids.Add(extrusion);
				}
				else
				{
					// Holes reach 0.01 below the base and above the top so that their caps do not
					// lie in the same planes as the outline's caps during the difference.
					extrusion.PolyBox(new Poly3(contours[i], level - 0.01), new Poly3(contours[i], level + height + 0.01), Solid.PolyBoxAutoFaceOrientation.CenterAndTopPolyWinding, topMaterialID, bottomMaterialID, lateralMaterialID);
					holeSolids.Add(extrusion);
				}
			}
			// All outlines are united into the first one and every hole is then subtracted from
			// it, in place; the kernel result therefore lives in outlineSolids[0] until it is
			// copied below.
			for (int j = 1; j < outlineSolids.Count; j++)
			{
				outlineSolids[0].Union(outlineSolids[j]);
			}
			for (int k = 0; k < holeSolids.Count; k++)
			{
				outlineSolids[0].Difference(holeSolids[k]);
			}
			try
			{
				// The result is copied into this instance, replacing its previous kernel solid.
				IntPtr copy = Adapter.CopySolid(outlineSolids[0].solid);
				Adapter.DisposeSolid(ref this.solid);
				this.solid = copy;
			}
			catch (Exception ex)
			{
				Logging.Log(this, "PolyBoxWithHoles", ex.Message, LoggingType.Error);
			}
			// ClearAndDispose frees outlineSolids[0] too, which is why the result was copied into
			// this instance first.
			outlineSolids.ClearAndDispose();
			holeSolids.ClearAndDispose();
			// If the copy threw, the old handle had not yet been freed, so this instance keeps its
			// previous geometry and the check passes; the exception comes only when the handle
			// ended up zero.
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid creation failed.");
			}
		}

		public void PolyBoxWithHoles(Poly2List contours, double level, double height)
		{
			this.PolyBoxWithHoles(contours, level, height, 0, 0, 0);
		}

		/// <summary>
		/// Kernel sphere with the given vertical and horizontal segment counts and one material;
		/// failures are logged, not thrown.
		/// </summary>
		public void Sphere(double radius, int verticalSegments, int horizontalSegments, int materialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.SolidSphere(this.solid, radius, verticalSegments, horizontalSegments, materialID);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Sphere", ex.Message, LoggingType.Error);
			}
		}

		public void Sphere(double radius)
		{
			this.Sphere(radius, DefaultNumberOfSegments, DefaultNumberOfSegments, 0);
		}

		public void Cylinder(double radius, double height, int segments, int topMaterialID, int bottomMaterialID, int lateralMaterialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.SolidCylinder(this.solid, radius, height, segments, topMaterialID, bottomMaterialID, lateralMaterialID);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Cylinder", ex.Message, LoggingType.Error);
			}
		}

		public void Cylinder(double radius, double height)
		{
			this.Cylinder(radius, height, DefaultNumberOfSegments, 0, 0, 0);
		}

		public void Torus(double radius1, double radius2, int segmentsRadius1, int segmentsRadius2, int materialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.SolidTorus(this.solid, radius1, radius2, segmentsRadius1, segmentsRadius2, materialID);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Torus", ex.Message, LoggingType.Error);
			}
		}

		public void Torus(double radius1, double radius2)
		{
			this.Torus(radius1, radius2, DefaultNumberOfSegments, DefaultNumberOfSegments, 0);
		}

		/// <summary>
		/// Kernel frustum between a bottom and a top circle of the given radii, approximated with
		/// the given number of segments; failures are logged.
		/// </summary>
		public void Frustrum(double bottomRadius, double topRadius, double height, int segments, int topMaterialID, int bottomMaterialID, int lateralMaterialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.SolidFrustrum(this.solid, bottomRadius, topRadius, height, segments, topMaterialID, bottomMaterialID, lateralMaterialID);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Frustrum", ex.Message, LoggingType.Error);
			}
		}

		public void Frustrum(double bottomRadius, double topRadius, double height)
		{
			this.Frustrum(bottomRadius, topRadius, height, DefaultNumberOfSegments, 0, 0, 0);
		}

		/// <summary>
		/// Straight extrusion of the polygon along sweepVector, done by the kernel with separate
		/// cap and side materials.
		/// </summary>
		public void Sweep(Poly3 basePolygon, Vector3 sweepVector, int topMaterialID, int bottomMaterialID, int lateralMaterialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (basePolygon == null)
			{
				throw new BaseArgumentNullException("basePolygon");
			}
			if (sweepVector == null)
			{
				throw new BaseArgumentNullException("sweepVector");
			}
			try
			{
				Adapter.SolidSweep(this.solid, basePolygon, sweepVector, topMaterialID, bottomMaterialID, lateralMaterialID);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Sweep(Poly3, Vector3, int, int, int)", ex.Message, LoggingType.Error);
			}
		}

		public void Sweep(Poly3 basePolygon, Vector3 sweepVector)
		{
			this.Sweep(basePolygon, sweepVector, 0, 0, 0);
		}

		/// <summary>
		/// Same as the Poly3 form, but for a polygon with holes, passed to the kernel's overload
		/// for Poly3Ex.
		/// </summary>
		public void Sweep(Poly3Ex basePolygon, Vector3 sweepVector, int topMaterialID, int bottomMaterialID, int lateralMaterialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (basePolygon == null)
			{
				throw new BaseArgumentNullException("basePolygon");
			}
			if (sweepVector == null)
			{
				throw new BaseArgumentNullException("sweepVector");
			}
			try
			{
				Adapter.SolidSweep(this.solid, basePolygon, sweepVector, topMaterialID, bottomMaterialID, lateralMaterialID);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Sweep(Poly3Ex, Vector3, int, int, int)", ex.Message, LoggingType.Error);
			}
		}

		public void Sweep(Poly3Ex basePolygon, Vector3 sweepVector)
		{
			this.Sweep(basePolygon, sweepVector, 0, 0, 0);
		}

		/// <summary>
		/// Sweeps basePolygon along the path sweepPolygon. Each path segment gets its own straight
		/// extrusion along +Z, as long as the segment plus its overlaps, which is turned onto the
		/// segment and then trimmed by the joint planes at its ends; the trimmed pieces are merged
		/// into this solid, which is cleared first. An empty path leaves the solid unchanged, and a
		/// single segment is handled without joints.
		/// </summary>
		public void Sweep(Poly3 basePolygon, Poly3 sweepPolygon, int topMaterialID, int bottomMaterialID, int lateralMaterialID, int sectionMaterialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (basePolygon == null)
			{
				throw new BaseArgumentNullException("basePolygon");
			}
			if (sweepPolygon == null)
			{
				throw new BaseArgumentNullException("sweepPolygon");
			}
			int pointCount = sweepPolygon.PointCount;
			int edgeCount = sweepPolygon.EdgeCount;
			if (edgeCount < 1)
			{
				return;
			}
			if (edgeCount == 1)
			{
				Line3 edge = sweepPolygon.GetEdge(0);
				try
				{
					Adapter.SolidSweep(this.solid, basePolygon, new Vector3(0.0, 0.0, edge.Length), topMaterialID, bottomMaterialID, lateralMaterialID);
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
				// The extrusion runs along +Z from the origin; the fixed rotation about Y followed
				// by the frame built from the edge's two end points places it on the edge.
				Matrix34 matrix = Matrix34.RotationY(0.0, -1.0) * Matrix34.FromTwoPoints(edge.p1, edge.p2);
				this.Transform(new Matrix4(matrix));
				return;
			}
			// One plane per path point. Interior points, and every point of a closed path, get a
			// miter plane that halves the corner; the two ends of an open path get end planes
			// square to their segment. All normals point along the direction of travel: the last
			// end plane is built facing backwards and then inverted.
			Plane[] jointPlanes = new Plane[pointCount];
			for (int i = 0; i < pointCount; i++)
			{
				if (i == 0)
				{
					if (sweepPolygon.Closed)
					{
						jointPlanes[i] = Solid.CreateMiterPlane(sweepPolygon.Points[pointCount - 1], sweepPolygon.Points[0], sweepPolygon.Points[1]);
					}
					else
					{
						jointPlanes[i] = Solid.CreateEndPlane(sweepPolygon.Points[0], sweepPolygon.Points[1]);
					}
				}
				else if (i == pointCount - 1)
				{
					if (sweepPolygon.Closed)
					{
						jointPlanes[i] = Solid.CreateMiterPlane(sweepPolygon.Points[i - 1], sweepPolygon.Points[i], sweepPolygon.Points[0]);
					}
					else
					{
						jointPlanes[i] = Solid.CreateEndPlane(sweepPolygon.Points[i], sweepPolygon.Points[i - 1]);
						jointPlanes[i].Normal.Invert();
					}
				}
				else
				{
					jointPlanes[i] = Solid.CreateMiterPlane(sweepPolygon.Points[i - 1], sweepPolygon.Points[i], sweepPolygon.Points[i + 1]);
				}
			}
			// Segments are lengthened by overlap = max(10, larger of the base polygon's
			// bounding-box width and height), so each extrusion reaches beyond its joint planes
			// before it is cut: a 4 by 2 base gives 10, a 30 by 5 base gives 30. The first and
			// last segments of an open path are lengthened at one end only.
			Line3[] segmentLines = new Line3[edgeCount];
			BBox3 bBox = basePolygon.GetBBox();
			double overlap = Util.Max(10.0, Util.Max(bBox.Width, bBox.Height));
			for (int j = 0; j < edgeCount; j++)
			{
				segmentLines[j] = sweepPolygon.GetEdge(j);
				if (j == 0 && !sweepPolygon.Closed)
				{
					segmentLines[j].Extend(0.0, overlap);
				}
				else if (j == edgeCount - 1 && !sweepPolygon.Closed)
				{
					segmentLines[j].Extend(overlap, 0.0);
				}
				else
				{
					segmentLines[j].Extend(overlap, overlap);
				}
			}
			Solid[] segmentSolids = new Solid[edgeCount];
			for (int k = 0; k < edgeCount; k++)
			{
				Line3 localLine = segmentLines[k];
				segmentSolids[k] = new Solid();
				try
				{
					Adapter.SolidSweep(segmentSolids[k].solid, basePolygon, new Vector3(0.0, 0.0, localLine.Length), topMaterialID, bottomMaterialID, lateralMaterialID);
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
				Matrix34 matrix2 = Matrix34.RotationY(0.0, -1.0) * Matrix34.FromTwoPoints(localLine.p1, localLine.p2);
				segmentSolids[k].Transform(new Matrix4(matrix2));
				int nearJoint = k;
				// For a closed path the last segment's far joint wraps to index 0: with three
				// points and three segments, segment 2 ends at joint 0.
				int farJoint = (k + 1) % pointCount;
				// Trimming keeps the part ahead of the near joint and behind the far joint. The
				// first segment of an open path has only a far joint and the last only a near one;
				// Split fills the two fresh solids and the parts not kept are disposed at once.
				if (k == 0 && !sweepPolygon.Closed)
				{
					Solid above = new Solid();
					Solid below = new Solid();
					segmentSolids[k].Split(jointPlanes[farJoint], above, below, sectionMaterialID);
					segmentSolids[k].Dispose();
					above.Dispose();
					segmentSolids[k] = below;
				}
				else if (k == edgeCount - 1 && !sweepPolygon.Closed)
				{
					Solid above = new Solid();
					Solid below = new Solid();
					segmentSolids[k].Split(jointPlanes[nearJoint], above, below, sectionMaterialID);
					segmentSolids[k].Dispose();
					below.Dispose();
					segmentSolids[k] = above;
				}
				else
				{
					Solid above = new Solid();
					Solid below = new Solid();
					segmentSolids[k].Split(jointPlanes[nearJoint], above, below, sectionMaterialID);
					segmentSolids[k].Dispose();
					below.Dispose();
					segmentSolids[k] = above;
					above = new Solid();
					below = new Solid();
					segmentSolids[k].Split(jointPlanes[farJoint], above, below, sectionMaterialID);
					segmentSolids[k].Dispose();
					above.Dispose();
					segmentSolids[k] = below;
				}
			}
			// Pieces are combined with Merge here, while the Poly2 overload below uses Union; each
			// piece is disposed after it has been added.
			this.Clear();
			for (int l = 0; l < edgeCount; l++)
			{
				this.Merge(segmentSolids[l]);
				segmentSolids[l].Dispose();
			}
		}

		/// <summary>
		/// Sweeps a 2D profile along a path, using planes to give each segment its up direction:
		/// planes[k] for segment k, or planes[0] when there are fewer planes than segments. planes
		/// must hold at least one plane whenever the path has an edge. Joint planes, overlaps and
		/// trimming work as in the Poly3 path overload.
		/// </summary>
		public void Sweep(Poly2 basePolygon, Poly3 sweepPolygon, BaseList<Plane> planes, int topMaterialID, int bottomMaterialID, int lateralMaterialID, int sectionMaterialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (basePolygon == null)
			{
				throw new BaseArgumentNullException("basePolygon");
			}
			if (sweepPolygon == null)
			{
				throw new BaseArgumentNullException("sweepPolygon");
			}
			bool counterClockwise = basePolygon.Winding == WindingRule.CounterClockwise;
			Poly3 localPoly = new Poly3(basePolygon);
			// Moves the profile into the YZ plane: a point (x, y) becomes (0, -x, y), so (2, 3)
			// becomes (0, -2, 3). A counter-clockwise profile is then reverted before the
			// extrusion along +X.
			foreach (Vector3 item in localPoly.Points)
			{
				item.z = item.y;
				item.y = (0.0 - item.x);
				item.x = 0.0;
			}
			if (counterClockwise)
			{
				localPoly.Revert();
			}
			int pointCount = sweepPolygon.PointCount;
			int edgeCount = sweepPolygon.EdgeCount;
			if (edgeCount < 1)
			{
				return;
			}
			if (edgeCount == 1)
			{
				Line3 edge = sweepPolygon.GetEdge(0);
				try
				{
					Adapter.SolidSweep(this.solid, localPoly, new Vector3(edge.Length, 0.0, 0.0), topMaterialID, bottomMaterialID, lateralMaterialID);
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
				Vector3 onedWithDirection = edge.GetDirection(true);
				Vector3 normal = planes[0].Normal;
				Vector3 lateral = normal.CrossProduct(onedWithDirection);
				Matrix4 matrix = new Matrix4();
				// Frame for the segment: origin at the edge start, X along the edge, Z along the
				// plane normal and Y their cross product, so the profile's y coordinate ends up
				// along the plane normal and its x coordinate along the negated lateral axis.
				matrix.SetCoordinateSystem(edge.p1, onedWithDirection, lateral, normal);
				this.Transform(matrix);
				return;
			}
			Plane[] jointPlanes = new Plane[pointCount];
			for (int i = 0; i < pointCount; i++)
			{
				if (i == 0)
				{
					if (sweepPolygon.Closed)
					{
						jointPlanes[i] = Solid.CreateMiterPlane(sweepPolygon.Points[pointCount - 1], sweepPolygon.Points[0], sweepPolygon.Points[1]);
					}
					else
					{
						jointPlanes[i] = Solid.CreateEndPlane(sweepPolygon.Points[0], sweepPolygon.Points[1]);
					}
				}
				else if (i == pointCount - 1)
				{
					if (sweepPolygon.Closed)
					{
						jointPlanes[i] = Solid.CreateMiterPlane(sweepPolygon.Points[i - 1], sweepPolygon.Points[i], sweepPolygon.Points[0]);
					}
					else
					{
						jointPlanes[i] = Solid.CreateEndPlane(sweepPolygon.Points[i], sweepPolygon.Points[i - 1]);
						jointPlanes[i].Normal.Invert();
					}
				}
				else
				{
					jointPlanes[i] = Solid.CreateMiterPlane(sweepPolygon.Points[i - 1], sweepPolygon.Points[i], sweepPolygon.Points[i + 1]);
				}
			}
			Line3[] segmentLines = new Line3[edgeCount];
			// The overlap uses the bounding box of the 2D profile itself; otherwise the rule is
			// the same as in the Poly3 overload.
			BBox2 bBox = basePolygon.GetBBox();
			double overlap = Util.Max(10.0, Util.Max(bBox.Width, bBox.Height));
			for (int j = 0; j < edgeCount; j++)
			{
				segmentLines[j] = sweepPolygon.GetEdge(j);
				if (j == 0 && !sweepPolygon.Closed)
				{
					segmentLines[j].Extend(0.0, overlap);
				}
				else if (j == edgeCount - 1 && !sweepPolygon.Closed)
				{
					segmentLines[j].Extend(overlap, 0.0);
				}
				else
				{
					segmentLines[j].Extend(overlap, overlap);
				}
			}
			Solid[] segmentSolids = new Solid[edgeCount];
			for (int k = 0; k < edgeCount; k++)
			{
				Line3 localLine = segmentLines[k];
				segmentSolids[k] = new Solid();
				try
				{
					Adapter.SolidSweep(segmentSolids[k].solid, localPoly, new Vector3(localLine.Length, 0.0, 0.0), topMaterialID, bottomMaterialID, lateralMaterialID);
				}
				catch (Exception ex)
				{
					Logging.Log(this, ex);
				}
				// Segments beyond the last plane fall back to planes[0]: with planes holding two
				// entries, segment 3 uses planes[0].
				int planeIndex = k;
				if (planeIndex < 0 || planeIndex >= planes.Count)
				{
					planeIndex = 0;
				}
				Vector3 onedWithDirection2 = localLine.GetDirection(true);
				Vector3 normal2 = planes[planeIndex].Normal;
				Vector3 lateral2 = normal2.CrossProduct(onedWithDirection2);
				Matrix4 matrix2 = new Matrix4();
				matrix2.SetCoordinateSystem(localLine.p1, onedWithDirection2, lateral2, normal2);
				segmentSolids[k].Transform(matrix2);
				int nearJoint = k;
				int farJoint = (k + 1) % pointCount;
				if (k == 0 && !sweepPolygon.Closed)
				{
					Solid above = new Solid();
					Solid below = new Solid();
					segmentSolids[k].Split(jointPlanes[farJoint], above, below, sectionMaterialID);
					segmentSolids[k].Dispose();
					above.Dispose();
					segmentSolids[k] = below;
				}
				else if (k == edgeCount - 1 && !sweepPolygon.Closed)
				{
					Solid above = new Solid();
					Solid below = new Solid();
					segmentSolids[k].Split(jointPlanes[nearJoint], above, below, sectionMaterialID);
					segmentSolids[k].Dispose();
					below.Dispose();
					segmentSolids[k] = above;
				}
				else
				{
					Solid above = new Solid();
					Solid below = new Solid();
					segmentSolids[k].Split(jointPlanes[nearJoint], above, below, sectionMaterialID);
					segmentSolids[k].Dispose();
					below.Dispose();
					segmentSolids[k] = above;
					above = new Solid();
					below = new Solid();
					segmentSolids[k].Split(jointPlanes[farJoint], above, below, sectionMaterialID);
					segmentSolids[k].Dispose();
					above.Dispose();
					segmentSolids[k] = below;
				}
			}
			// Pieces are united into the cleared solid one at a time and disposed after use.
			this.Clear();
			for (int l = 0; l < edgeCount; l++)
			{
				this.Union(segmentSolids[l]);
				segmentSolids[l].Dispose();
			}
		}

		/// <summary>
		/// Kernel rotational body from basePolygon with the given segment count and material;
		/// failures are logged.
		/// </summary>
		public void Rotation(Poly3 basePolygon, int segments, int materialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (basePolygon == null)
			{
				throw new BaseArgumentNullException("basePolygon");
			}
			try
			{
				Adapter.SolidRotational(this.solid, basePolygon, segments, materialID);
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Cuts this solid with plane into solidAbove and solidBelow, whose existing handles
		/// receive the parts. The plane's D is negated only for the kernel call and negated back
		/// afterwards; kernel exceptions are caught, so the second negation still runs, but the
		/// caller's plane holds the negated value while the call is in progress.
		/// </summary>
		public void Split(Plane plane, Solid solidAbove, Solid solidBelow, int sectionMaterialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (plane == null)
			{
				throw new BaseArgumentNullException("plane");
			}
			if (solidAbove == null)
			{
				throw new BaseArgumentNullException("solidAbove");
			}
			if (solidBelow == null)
			{
				throw new BaseArgumentNullException("solidBelow");
			}
			plane.D *= -1.0;
			try
			{
				Adapter.SolidSplit(this.solid, plane, solidAbove.solid, solidBelow.solid, sectionMaterialID);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Split", ex.Message, LoggingType.Error);
			}
			plane.D *= -1.0;
		}

		/// <summary>
		/// Builds the solid from face polygons with one material for all faces. A kernel exception
		/// is logged only when GlobalConfig.LoggingLevel is not 0, so at level 0 a failed
		/// construction is silent and shows only through IsEmpty or IsComputable.
		/// </summary>
		public void Construct(Poly3List polygons, int materialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (polygons == null)
			{
				throw new BaseArgumentNullException("polygons");
			}
			try
			{
				Adapter.SolidConstruct(this.solid, polygons, materialID);
			}
			catch (Exception ex)
			{
				if (GlobalConfig.LoggingLevel != 0)
				{
					Logging.Log(this, ex);
				}
			}
		}

		/// <summary>
		/// One material ID per polygon, in polygon order; an array longer than the list passes the
		/// check.
		/// </summary>
		public void Construct(Poly3List polygons, int[] materialIDs)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (polygons == null)
			{
				throw new BaseArgumentNullException("polygons");
			}
			if (materialIDs == null)
			{
				throw new BaseArgumentNullException("materialIDs");
			}
			if (materialIDs.Length < polygons.Count)
			{
				throw new BaseArgumentException("Less material IDs than polygon faces.");
			}
			try
			{
				Adapter.SolidConstruct(this.solid, polygons, materialIDs);
			}
			catch (Exception ex)
			{
				if (GlobalConfig.LoggingLevel != 0)
				{
					Logging.Log(this, ex);
				}
			}
		}

		public void Construct(Poly3List polygons)
		{
			this.Construct(polygons, 0);
		}

		/// <summary>
		/// Same as Construct, but the kernel receives polygons that carry per-vertex data.
		/// </summary>
		public void ConstructEx(VertexPoly3List polygons, int materialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (polygons == null)
			{
				throw new BaseArgumentNullException("polygons");
			}
			try
			{
				Adapter.SolidConstructEx(this.solid, polygons, materialID);
			}
			catch (Exception ex)
			{
				if (GlobalConfig.LoggingLevel != 0)
				{
					Logging.Log(this, ex);
				}
			}
		}

		public void ConstructEx(VertexPoly3List polygons, int[] materialIDs)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (polygons == null)
			{
				throw new BaseArgumentNullException("polygons");
			}
			if (materialIDs == null)
			{
				throw new BaseArgumentNullException("materialIDs");
			}
			if (materialIDs.Length < polygons.Count)
			{
				throw new BaseArgumentException("Less material IDs than polygon faces.");
			}
			try
			{
				Adapter.SolidConstructEx(this.solid, polygons, materialIDs);
			}
			catch (Exception ex)
			{
				if (GlobalConfig.LoggingLevel != 0)
				{
					Logging.Log(this, ex);
				}
			}
		}

		public void ConstructEx(VertexPoly3List polygons)
		{
			this.ConstructEx(polygons, 0);
		}

		/// <summary>
		/// Unites operand into this solid in place. With backups enabled, a kernel exception puts
		/// the pre-operation copies back into both handles; without them the handles stay as the
		/// kernel left them. The zero check afterwards is the only failure the caller sees, since
		/// the kernel exception itself is logged.
		/// </summary>
		public void Union(Solid operand)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (operand == null)
			{
				throw new BaseArgumentNullException("operand");
			}
			if (operand.solid == IntPtr.Zero)
			{
				throw new BaseArgumentException("The operand's external solid is null.");
			}
			// The copies are made before the kernel call, so every boolean operation costs two
			// extra kernel copies while GlobalConfig.BackupSolids is on.
			Solid.SolidOperationBackup solidOperationBackup = new Solid.SolidOperationBackup(this.solid, operand.solid);
			try
			{
				Adapter.Union(this.solid, operand.solid);
			}
			catch (Exception ex)
			{
				solidOperationBackup.Restore(ref this.solid, ref operand.solid);
				Logging.Log(this, ex);
			}
			finally
			{
				solidOperationBackup.Dispose();
			}
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid union failed.");
			}
		}

		/// <summary>
		/// Works on a kernel copy of this solid, so only the returned solid holds the result; the
		/// operand is passed to the kernel just as in Union.
		/// </summary>
		public Solid Unioned(Solid operand)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (operand == null)
			{
				throw new BaseArgumentNullException("operand");
			}
			if (operand.solid == IntPtr.Zero)
			{
				throw new BaseArgumentException("The operand's external solid is null.");
			}
			Solid localSolid = new Solid(this);
			localSolid.Union(operand);
			return localSolid;
		}

		/// <summary>
		/// Keeps only the volume shared with operand, in place, with the same backup and failure
		/// handling as Union.
		/// </summary>
		public void Intersection(Solid operand)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (operand == null)
			{
				throw new BaseArgumentNullException("operand");
			}
			if (operand.solid == IntPtr.Zero)
			{
				throw new BaseArgumentException("The operand's external solid is null.");
			}
			Solid.SolidOperationBackup solidOperationBackup = new Solid.SolidOperationBackup(this.solid, operand.solid);
			try
			{
				Adapter.Intersection(this.solid, operand.solid);
			}
			catch (Exception ex)
			{
				solidOperationBackup.Restore(ref this.solid, ref operand.solid);
				Logging.Log(this, ex);
			}
			finally
			{
				solidOperationBackup.Dispose();
			}
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid intersection failed.");
			}
		}

		/// <summary>
		/// Copy-based form of Intersection; the caller owns and must dispose the returned solid.
		/// </summary>
		public Solid Intersectioned(Solid operand)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (operand == null)
			{
				throw new BaseArgumentNullException("operand");
			}
			if (operand.solid == IntPtr.Zero)
			{
				throw new BaseArgumentException("The operand's external solid is null.");
			}
			Solid localSolid = new Solid(this);
			localSolid.Intersection(operand);
			return localSolid;
		}

		/// <summary>
		/// Removes operand's volume from this solid in place, with the same backup and failure
		/// handling as Union.
		/// </summary>
		public void Difference(Solid operand)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (operand == null)
			{
				throw new BaseArgumentNullException("operand");
			}
			if (operand.solid == IntPtr.Zero)
			{
				throw new BaseArgumentException("The operand's external solid is null.");
			}
			Solid.SolidOperationBackup solidOperationBackup = new Solid.SolidOperationBackup(this.solid, operand.solid);
			try
			{
				Adapter.Difference(this.solid, operand.solid);
			}
			catch (Exception ex)
			{
				solidOperationBackup.Restore(ref this.solid, ref operand.solid);
				Logging.Log(this, ex);
			}
			finally
			{
				solidOperationBackup.Dispose();
			}
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid difference failed.");
			}
		}

		/// <summary>
		/// Copy-based form of Difference; the caller owns the returned solid.
		/// </summary>
		public Solid Differenced(Solid operand)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (operand == null)
			{
				throw new BaseArgumentNullException("operand");
			}
			if (operand.solid == IntPtr.Zero)
			{
				throw new BaseArgumentException("The operand's external solid is null.");
			}
			Solid localSolid = new Solid(this);
			localSolid.Difference(operand);
			return localSolid;
		}

		/// <summary>
		/// Difference that gives up quietly: it returns without change when either solid is not
		/// computable or their bounds do not overlap, and it subtracts a clone so that clipSolid
		/// itself is not passed to the kernel. BaseException from the difference is swallowed;
		/// other exceptions are logged.
		/// </summary>
		public void SubtractSolid(Solid clipSolid)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (clipSolid == null)
			{
				throw new BaseArgumentNullException("operand");
			}
			if (clipSolid.solid == IntPtr.Zero)
			{
				throw new BaseArgumentException("The operand's external solid is null.");
			}
			if (!this.IsComputable || !clipSolid.IsComputable)
			{
				return;
			}
			IBounds bounds = this.GetBounds();
			try
			{
				IBounds bounds2 = clipSolid.GetBounds();
				if (!bounds.IntersectsBounds(bounds2))
				{
					return;
				}
				Solid localSolid = (Solid)clipSolid.Clone();
				this.Difference(localSolid);
				localSolid.Dispose();
			}
			catch (BaseException)
			{
			}
			catch (Exception theException)
			{
				Logging.Log(null, theException);
			}
		}

		/// <summary>
		/// Subtracts each computable clip solid in turn, skipping nulls and those whose bounds miss
		/// this solid; an exception on one does not stop the rest. The bounds are read once before
		/// the loop, which is enough because a difference cannot make the solid larger.
		/// </summary>
		public void SubtractSolids(SolidCollList clipSolids)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (clipSolids == null)
			{
				throw new BaseArgumentNullException("operand");
			}
			if (!this.IsComputable || clipSolids.Count == 0)
			{
				return;
			}
			IBounds bounds = this.GetBounds();
			foreach (Solid current in clipSolids)
			{
				try
				{
					if (current != null && current.IsComputable)
					{
						IBounds bounds2 = current.GetBounds();
						if (!bounds.IntersectsBounds(bounds2))
						{
							continue;
						}
						Solid localSolid = (Solid)current.Clone();
						this.Difference(localSolid);
						localSolid.Dispose();
					}
				}
				catch (BaseException)
				{
				}
				catch (Exception theException)
				{
					Logging.Log(null, theException);
				}
			}
		}

		/// <summary>
		/// Kernel merge of operand into this solid, with the same backup and failure handling as
		/// Union; the sweep along a Poly3 path uses it to join its trimmed pieces.
		/// </summary>
		public void Merge(Solid operand)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (operand == null)
			{
				throw new BaseArgumentNullException("operand");
			}
			if (operand.solid == IntPtr.Zero)
			{
				throw new BaseArgumentException("The operand's external solid is null.");
			}
			Solid.SolidOperationBackup solidOperationBackup = new Solid.SolidOperationBackup(this.solid, operand.solid);
			try
			{
				Adapter.Merge(this.solid, operand.solid);
			}
			catch (Exception ex)
			{
				solidOperationBackup.Restore(ref this.solid, ref operand.solid);
				Logging.Log(this, ex);
			}
			finally
			{
				solidOperationBackup.Dispose();
			}
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid merge failed.");
			}
		}

		/// <summary>
		/// Copy-based form of Merge; the caller owns the returned solid.
		/// </summary>
		public Solid Merged(Solid operand)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (operand == null)
			{
				throw new BaseArgumentNullException("operand");
			}
			if (operand.solid == IntPtr.Zero)
			{
				throw new BaseArgumentException("The operand's external solid is null.");
			}
			Solid localSolid = new Solid(this);
			localSolid.Merge(operand);
			return localSolid;
		}

		/// <summary>
		/// Returns a new solid; both inputs are copied first, so neither changes, and the temporary
		/// copy of rhs is freed by the using block. Both arguments must be non-null, since only
		/// their handles are checked.
		/// </summary>
		public static Solid Union(Solid lhs, Solid rhs)
		{
			if (lhs.solid == IntPtr.Zero || rhs.solid == IntPtr.Zero)
			{
				throw new BaseException("external solid is null");
			}
			Solid localSolid = new Solid(lhs);
			using (Solid operand = new Solid(rhs))
			{
				localSolid.Union(operand);
			}
			if (localSolid.solid == IntPtr.Zero)
			{
				throw new BaseException("'Union' external solid is null");
			}
			return localSolid;
		}

		/// <summary>
		/// Same copy pattern as the static Union, for the intersection.
		/// </summary>
		public static Solid Intersection(Solid lhs, Solid rhs)
		{
			if (lhs.solid == IntPtr.Zero || rhs.solid == IntPtr.Zero)
			{
				throw new BaseException("external solid is null");
			}
			Solid localSolid = new Solid(lhs);
			using (Solid operand = new Solid(rhs))
			{
				localSolid.Intersection(operand);
			}
			if (localSolid.solid == IntPtr.Zero)
			{
				throw new BaseException("'Intersection' external solid is null");
			}
			return localSolid;
		}

		/// <summary>
		/// Same copy pattern as the static Union, for the difference lhs minus rhs.
		/// </summary>
		public static Solid Difference(Solid lhs, Solid rhs)
		{
			if (lhs.solid == IntPtr.Zero || rhs.solid == IntPtr.Zero)
			{
				throw new BaseException("external solid is null");
			}
			Solid localSolid = new Solid(lhs);
			using (Solid operand = new Solid(rhs))
			{
				localSolid.Difference(operand);
			}
			if (localSolid.solid == IntPtr.Zero)
			{
				throw new BaseException("'Difference' external solid is null");
			}
			return localSolid;
		}

		/// <summary>
		/// Same copy pattern as the static Union, for the kernel merge.
		/// </summary>
		public static Solid Merge(Solid lhs, Solid rhs)
		{
			if (lhs.solid == IntPtr.Zero || rhs.solid == IntPtr.Zero)
			{
				throw new BaseException("external solid is null");
			}
			Solid localSolid = new Solid(lhs);
			using (Solid operand = new Solid(rhs))
			{
				localSolid.Merge(operand);
			}
			if (localSolid.solid == IntPtr.Zero)
			{
				throw new BaseException("'difference' external solid is null");
			}
			return localSolid;
		}

		/// <summary>
		/// Builds a rotation about the axis through center and applies it through Transform.
		/// </summary>
		public void Rotate(Vector3 center, Vector3 axis, double angle)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			Matrix4 m = Matrix4.Rotation(center, axis, angle);
			this.Transform(m);
		}

		/// <summary>
		/// Rotation by three angles, done by the kernel; their unit and order are the kernel's.
		/// </summary>
		public void Rotate(double rotationX, double rotationY, double rotationZ)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.Rotate(this.solid, rotationX, rotationY, rotationZ);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Rotate", ex.Message, LoggingType.Error);
			}
		}

		/// <summary>
		/// Copy-based transforms: each builds a kernel copy of this solid and changes only the
		/// copy, which the caller must dispose; after a logged kernel failure the copy is returned
		/// as the kernel left it.
		/// </summary>
		public Solid Rotated(double rotationX, double rotationY, double rotationZ)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			Solid localSolid = new Solid(this);
			try
			{
				Adapter.Rotate(localSolid.solid, rotationX, rotationY, rotationZ);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Rotated", ex.Message, LoggingType.Error);
			}
			return localSolid;
		}

		/// <summary>
		/// Uniform scale done by the kernel; failures are logged.
		/// </summary>
		public void Scale(double scaleFactor)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.Scale(this.solid, scaleFactor);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Scale", ex.Message, LoggingType.Error);
			}
		}

		public Solid Scaled(double scaleFactor)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			Solid localSolid = new Solid(this);
			try
			{
				Adapter.Scale(localSolid.solid, scaleFactor);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Scaled", ex.Message, LoggingType.Error);
			}
			return localSolid;
		}

		public void Translate(double translateX, double translateY, double translateZ)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.Translate(this.solid, translateX, translateY, translateZ);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Translate", ex.Message, LoggingType.Error);
			}
		}

		public Solid Translated(double translateX, double translateY, double translateZ)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			Solid localSolid = new Solid(this);
			try
			{
				Adapter.Translate(localSolid.solid, translateX, translateY, translateZ);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Translated", ex.Message, LoggingType.Error);
			}
			return localSolid;
		}

		public void Translate(Vector3 translationVector)
		{
			this.Translate(translationVector.x, translationVector.y, translationVector.z);
		}

		public Solid Translated(Vector3 translationVector)
		{
			return this.Translated(translationVector.x, translationVector.y, translationVector.z);
		}

		/// <summary>
		/// Applies a 4 by 4 matrix through the kernel; the sweeps use it to place their extruded
		/// segments.
		/// </summary>
		public void Transform(Matrix4 transformation)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.Transform(this.solid, transformation);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Transform", ex.Message, LoggingType.Error);
			}
		}

		public Solid Transformed(Matrix4 transformation)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			Solid localSolid = new Solid(this);
			try
			{
				Adapter.Transform(localSolid.solid, transformation);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Transformed", ex.Message, LoggingType.Error);
			}
			return localSolid;
		}

		/// <summary>
		/// Empties the kernel solid but keeps the handle, so the instance can be filled again;
		/// Dispose calls it before freeing the handle.
		/// </summary>
		public void Clear()
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.ClearSolid(this.solid);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Clear()", ex.Message, LoggingType.Error);
			}
		}

		/// <summary>
		/// Kernel call that reverses the orientation of the solid; failures are logged.
		/// </summary>
		public void Revert()
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.Revert(this.solid);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Revert()", ex.Message, LoggingType.Error);
			}
		}

		/// <summary>
		/// Returns null, not an exception, when the kernel call fails; otherwise the kernel fills
		/// min and max, which become the box.
		/// </summary>
		public IBounds GetBounds()
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Vector3 min = new Vector3();
				Vector3 max = new Vector3();
				Adapter.GetBounds(this.solid, min, max);
				return new BoundingBox(min, max);
			}
			catch (Exception theException)
			{
				Logging.Log(this, theException);
				return null;
			}
		}

		/// <summary>
		/// The caller supplies both vectors for the kernel to fill; after a logged failure they
		/// keep the values they had.
		/// </summary>
		public void GetBounds(Vector3 min, Vector3 max)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.GetBounds(this.solid, min, max);
			}
			catch (Exception theException)
			{
				Logging.Log(this, theException);
			}
		}

		public void Optimize()
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.OptimizeSolid(this.solid);
			}
			catch (Exception theException)
			{
				Logging.Log(this, theException);
			}
		}

		/// <summary>
		/// Reads a fresh Face array from the kernel on each call and converts each face with
		/// FaceToPoly. Faces without a valid contour are dropped, so the result may have fewer
		/// entries than the solid has faces; an empty solid or a failed read gives an empty list.
		/// </summary>
		public Poly3ExList FacesPolys()
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			Face[] array = null;
			try
			{
				array = Adapter.GetGeometry(this.solid);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "FacesPolys()", ex.Message, LoggingType.Error);
			}
			Poly3ExList localPoly3ExList = new Poly3ExList();
			if (array == null || array.Length == 0)
			{
				return localPoly3ExList;
			}
			foreach (Face oFace in array)
			{
				Poly3Ex localPoly3Ex = Solid.FaceToPoly(oFace);
				if (localPoly3Ex != null)
				{
					localPoly3ExList.Add(localPoly3Ex);
				}
			}
			return localPoly3ExList;
		}

		/// <summary>
		/// Filters by kernel surface number: with only true it keeps faces whose number equals
		/// materialID, with only false every other face. For numbers 0, 1 and 2 and materialID 1,
		/// true keeps the faces of 1 and false those of 0 and 2.
		/// </summary>
		public Poly3ExList GetFacesPolysMaterialSpecific(int materialID, bool only)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			Face[] array = null;
			try
			{
				array = Adapter.GetGeometry(this.solid);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "GetFacesPolysMaterialSpecific", ex.Message, LoggingType.Error);
			}
			Poly3ExList localPoly3ExList = new Poly3ExList();
			if (array == null || array.Length == 0)
			{
				return localPoly3ExList;
			}
			foreach (Face localFace in array)
			{
				if ((only && localFace.SurfaceNb != materialID) || (!only && localFace.SurfaceNb == materialID))
				{
					continue;
				}
				Poly3Ex localPoly3Ex = Solid.FaceToPoly(localFace);
				if (localPoly3Ex != null)
				{
					localPoly3ExList.Add(localPoly3Ex);
				}
			}
			return localPoly3ExList;
		}

		/// <summary>
		/// Keeps faces whose outer contour lies in plane, compared by Plane.EqualsEx at tolerance
		/// 1E-05; faces that came back without contours are skipped.
		/// </summary>
		public Poly3ExList GetFacesPolysPlaneSpecific(Plane plane)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			Face[] array = null;
			try
			{
				array = Adapter.GetGeometry(this.solid);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "GetFacesPolysPlaneSpecific", ex.Message, LoggingType.Error);
			}
			Poly3ExList localPoly3ExList = new Poly3ExList();
			if (array == null || array.Length == 0)
			{
				return localPoly3ExList;
			}
			foreach (Face oFace in array)
			{
				Poly3Ex localPoly3Ex = Solid.FaceToPoly(oFace);
				if (localPoly3Ex != null && localPoly3Ex.Contours.Count != 0 && plane.EqualsEx(localPoly3Ex.Contours[0].GetPolygonPlane(), 1E-05))
				{
					localPoly3ExList.Add(localPoly3Ex);
				}
			}
			return localPoly3ExList;
		}

		/// <summary>
		/// Builds a scene node from the kernel faces: one geometry node per material index in use,
		/// each fed with every face of that material. Surface numbers outside the material list
		/// fall back to index 0, so no face is dropped for its material. An empty or unreadable
		/// solid gives an empty geometry node, and a missing or empty material list is replaced by
		/// one base material.
		/// </summary>
		public ISceneNode VisualizationObject(IMaterialList materials)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			Face[] solidFaces = null;
			try
			{
				solidFaces = Adapter.GetGeometry(this.solid);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "VisualizationObject", ex.Message, LoggingType.Error);
			}
			if (solidFaces == null || solidFaces.Length == 0)
			{
				return SceneManager.CreateGeometryNode();
			}
			if (materials == null || materials.Count <= 0)
			{
				materials = new MaterialList();
				materials.Add(SceneManager.CreateBaseMaterial());
			}
			// This first pass only creates and counts the nodes. It also counts materials of faces
			// that the second pass skips for having fewer than three vertices, so such a node may
			// receive no faces.
			int usedMaterialCount = 0;
			IGeometryNode[] materialNodes = new IGeometryNode[materials.Count];
			foreach (Face countedFace in solidFaces)
			{
				int surfaceIndex = countedFace.SurfaceNb;
				if (surfaceIndex < 0 || surfaceIndex >= materials.Count)
				{
					surfaceIndex = 0;
				}
				if (materialNodes[surfaceIndex] == null)
				{
					materialNodes[surfaceIndex] = SceneManager.CreateGeometryNode();
					materialNodes[surfaceIndex].Material = materials[surfaceIndex];
					materialNodes[surfaceIndex].SolidMaterialIndex = surfaceIndex;
					usedMaterialCount++;
				}
			}
			// Second pass: each face's outer loop goes in as vertices and every further loop as
			// hole j-1, then AddFace closes the face. Loop vertex order is reversed and every
			// normal negated before they reach the node. With a texture frame, texture coordinates
			// come from the face's own matrix; otherwise the kernel's u and v are used.
			if (this.textureMatrixInverted != null)
			{
				// GetTextureMatrix receives the texture frame itself, the inverse of the stored
				// inverted matrix, for its case of faces whose normal lies along Z.
				Matrix34 matrix33 = Matrix34.Invert(this.textureMatrixInverted);
				foreach (Face localFace in solidFaces)
				{
					if (localFace.loops == null || localFace.loops.Length < 1 || localFace.loops[0].vertexCount < 3)
					{
						continue;
					}
					int materialIndex = localFace.SurfaceNb;
					if (materialIndex < 0 || materialIndex >= materials.Count)
					{
						materialIndex = 0;
					}
					// Null when the face has no usable normal or the computation threw, in which
					// case this face falls back to the kernel's u and v.
					Matrix34 localMatrix = this.GetTextureMatrix(localFace, matrix33);
					Loop localLoop = localFace.loops[0];
					Array.Reverse(localLoop.vertices);
					foreach (Vertex localVertex in localLoop.vertices)
					{
						if (localMatrix != null)
						{
							Vector2 uv = localMatrix.MultPointUV(localVertex.x, localVertex.y, localVertex.z);
							materialNodes[materialIndex].AddVertex(localVertex.x, localVertex.y, localVertex.z, 0.0 - localVertex.nx, 0.0 - localVertex.ny, 0.0 - localVertex.nz, uv.x, uv.y);
						}
						else
						{
							materialNodes[materialIndex].AddVertex(localVertex.x, localVertex.y, localVertex.z, 0.0 - localVertex.nx, 0.0 - localVertex.ny, 0.0 - localVertex.nz, localVertex.u, localVertex.v);
						}
					}
					if (localFace.loopCount > 1)
					{
						for (int j = 1; j < localFace.loopCount; j++)
						{
							Loop localLoop2 = localFace.loops[j];
							Array.Reverse(localLoop2.vertices);
							foreach (Vertex localVertex2 in localLoop2.vertices)
							{
								if (localMatrix != null)
								{
									Vector2 holeUv = localMatrix.MultPointUV(localVertex2.x, localVertex2.y, localVertex2.z);
									materialNodes[materialIndex].AddHoleVertex(j - 1, localVertex2.x, localVertex2.y, localVertex2.z, 0.0 - localVertex2.nx, 0.0 - localVertex2.ny, 0.0 - localVertex2.nz, holeUv.x, holeUv.y);
								}
								else
								{
									materialNodes[materialIndex].AddHoleVertex(j - 1, localVertex2.x, localVertex2.y, localVertex2.z, 0.0 - localVertex2.nx, 0.0 - localVertex2.ny, 0.0 - localVertex2.nz, localVertex2.u, localVertex2.v);
								}
							}
						}
					}
					materialNodes[materialIndex].AddFace();
				}
			}
			else
			{
				foreach (Face localFace2 in solidFaces)
				{
					if (localFace2.loops == null || localFace2.loops.Length < 1 || localFace2.loops[0].vertexCount < 3)
					{
						continue;
					}
					int materialIndex2 = localFace2.SurfaceNb;
					if (materialIndex2 < 0 || materialIndex2 >= materials.Count)
					{
						materialIndex2 = 0;
					}
					// Without a texture frame a single-loop face takes the short path; faces with
					// holes add the outer loop and then each further loop as hole j-1, as above.
					if (localFace2.loopCount == 1)
					{
						Array.Reverse(localFace2.loops[0].vertices);
						foreach (Vertex localVertex3 in localFace2.loops[0].vertices)
						{
							materialNodes[materialIndex2].AddVertex(localVertex3.x, localVertex3.y, localVertex3.z, 0.0 - localVertex3.nx, 0.0 - localVertex3.ny, 0.0 - localVertex3.nz, localVertex3.u, localVertex3.v);
						}
					}
					else
					{
						Loop localLoop3 = localFace2.loops[0];
						Array.Reverse(localLoop3.vertices);
						foreach (Vertex localVertex4 in localLoop3.vertices)
						{
							materialNodes[materialIndex2].AddVertex(localVertex4.x, localVertex4.y, localVertex4.z, 0.0 - localVertex4.nx, 0.0 - localVertex4.ny, 0.0 - localVertex4.nz, localVertex4.u, localVertex4.v);
						}
						for (int j = 1; j < localFace2.loopCount; j++)
						{
							Loop localLoop4 = localFace2.loops[j];
							Array.Reverse(localLoop4.vertices);
							foreach (Vertex localVertex5 in localLoop4.vertices)
							{
								materialNodes[materialIndex2].AddHoleVertex(j - 1, localVertex5.x, localVertex5.y, localVertex5.z, 0.0 - localVertex5.nx, 0.0 - localVertex5.ny, 0.0 - localVertex5.nz, localVertex5.u, localVertex5.v);
							}
						}
					}
					materialNodes[materialIndex2].AddFace();
				}
			}
			ISceneNode localISceneNode = null;
			// With one used material the node is returned directly; otherwise the nodes go under a
			// group node in material order.
			if (usedMaterialCount == 1)
			{
				for (int i = 0; i < materials.Count; i++)
				{
					if (materialNodes[i] != null)
					{
						localISceneNode = materialNodes[i];
						break;
					}
				}
			}
			else
			{
				localISceneNode = SceneManager.CreateGroupNode();
				for (int i = 0; i < materials.Count; i++)
				{
					if (materialNodes[i] != null)
					{
						localISceneNode.AddChild(materialNodes[i]);
					}
				}
			}
			if (localISceneNode != null)
			{
				localISceneNode.Tag = this.tag;
			}
			return localISceneNode;
		}

		/// <summary>
		/// Returns the kernel surface number of the solid, or -1 when the kernel call fails.
		/// </summary>
		public int GetMaterialID()
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				return Adapter.GetSurfaceNb(this.solid);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "SetMaterialID", ex.Message, LoggingType.Error);
			}
			return -1;
		}

		public void SetMaterialID(int materialID)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			try
			{
				Adapter.SetSurfaceNb(this.solid, materialID);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "SetMaterialID", ex.Message, LoggingType.Error);
			}
		}

		/// <summary>
		/// Returns 0 when the kernel call fails, so by this value alone a failure cannot be told
		/// apart from a solid without volume; DissectSolid and SplitSolids compare it, so there a
		/// failed read counts as no volume.
		/// </summary>
		public double Volume()
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			double result = 0.0;
			try
			{
				result = Adapter.Volume(this.solid);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Volume", ex.Message, LoggingType.Error);
			}
			return result;
		}

		/// <summary>
		/// Surface area from the kernel; 0 when the call fails.
		/// </summary>
		public double Area()
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			double result = 0.0;
			try
			{
				result = Adapter.Area(this.solid);
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Area", ex.Message, LoggingType.Error);
			}
			return result;
		}

		/// <summary>
		/// Uses a slab thickness of 0.01.
		/// </summary>
		public bool ValidateDifferenceSolid(Solid parentSolid)
		{
			return this.ValidateDifferenceSolid(parentSolid, 0.01);
		}

		/// <summary>
		/// Thickens this solid where it is flush with the parent: for each face of this solid whose
		/// outer contour lies in the plane of one of the parent's faces at tolerance 1E-05, it
		/// sweeps that contour along its plane normal by extrudeFaces and unites the slab into this
		/// solid. Returns true when at least one slab was added, and false otherwise, including for
		/// a null parent. With extrudeFaces 0.01 and a face at z = 0 whose plane normal is
		/// (0,0,-1), the slab spans z from 0 down to -0.01.
		/// </summary>
		public bool ValidateDifferenceSolid(Solid parentSolid, double extrudeFaces)
		{
			if (parentSolid == null)
			{
				return false;
			}
			Poly3ExList localPoly3ExList = parentSolid.FacesPolys();
			Poly3ExList localPoly3ExList2 = this.FacesPolys();
			SolidCollList localSolidCollList = new SolidCollList();
			foreach (Poly3Ex item in localPoly3ExList2)
			{
				Poly3 localPoly = item.Contours[0];
				Plane localPlane = new Plane(localPoly);
				foreach (Poly3Ex item2 in localPoly3ExList)
				{
					Plane localPlane2 = new Plane(item2.Contours[0]);
					if (!localPlane.EqualsEx(localPlane2, 1E-05))
					{
						continue;
					}
					Solid localSolid = new Solid();
					localPoly.RemoveUnnecessaryPoints();
					localSolid.Sweep(localPoly, localPlane.Normal * extrudeFaces);
					localSolidCollList.Add(localSolid);
					break;
				}
			}
			if (localSolidCollList.Count > 0)
			{
				foreach (Solid item3 in localSolidCollList)
				{
					this.Union(item3);
					item3.Dispose();
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// With dissection disabled, returns a one-element list holding a clone; otherwise starts
		/// DissectSolid at the top level with location optimizing on. The caller owns the result,
		/// which is null when this solid is non-primitive and its volume is below
		/// settings.MinDissectionVolume.
		/// </summary>
		public SolidCollList Dissect(DissectionSettings settings)
		{
			if (!settings.Enabled)
			{
				return new SolidCollList(1)
				{
					(Solid)this.Clone()
				};
			}
			return Solid.DissectSolid(this, settings, new Solid.DissectionData(optimizeLocation: true));
		}

		/// <summary>
		/// Raw kernel faces, or null when the read fails.
		/// </summary>
		internal Face[] GetFaces()
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			Face[] result = null;
			try
			{
				result = Adapter.GetGeometry(this.solid);
			}
			catch (Exception theException)
			{
				Logging.Log(this, theException);
			}
			return result;
		}

		/// <summary>
		/// Converts one kernel face into a polygon with holes. Each loop's vertex array is reversed
		/// in place, so calling this twice on the same Face object flips it back. The first loop
		/// becomes the outer contour and later valid loops become holes; if the first loop is not a
		/// valid polygon, the second loop becomes the only contour and the rest are ignored.
		/// Returns null when no contour was valid.
		/// </summary>
		internal static Poly3Ex FaceToPoly(Face face)
		{
			Poly3Ex localPoly3Ex = new Poly3Ex();
			if (face.loopCount == 1)
			{
				Array.Reverse(face.loops[0].vertices);
				Poly3 localPoly = new Poly3();
				foreach (Vertex localVertex in face.loops[0].vertices)
				{
					localPoly.Points.Add(new Vector3(localVertex.x, localVertex.y, localVertex.z));
				}
				localPoly.Closed = true;
				if (localPoly.IsValid)
				{
					localPoly3Ex.AddContour(localPoly);
				}
			}
			else
			{
				Loop localLoop = face.loops[0];
				Array.Reverse(localLoop.vertices);
				Poly3 localPoly2 = new Poly3();
				foreach (Vertex localVertex2 in localLoop.vertices)
				{
					localPoly2.Points.Add(new Vector3(localVertex2.x, localVertex2.y, localVertex2.z));
				}
				localPoly2.Closed = true;
				if (localPoly2.IsValid)
				{
					localPoly3Ex.AddContour(localPoly2);
					for (int i = 1; i < face.loopCount; i++)
					{
						Loop localLoop2 = face.loops[i];
						Array.Reverse(localLoop2.vertices);
						localPoly2 = new Poly3();
						foreach (Vertex localVertex3 in localLoop2.vertices)
						{
							localPoly2.Points.Add(new Vector3(localVertex3.x, localVertex3.y, localVertex3.z));
						}
						localPoly2.Closed = true;
						if (localPoly2.IsValid)
						{
							localPoly3Ex.AddHole(localPoly2);
						}
					}
				}
				else
				{
					Loop localLoop3 = face.loops[1];
					Array.Reverse(localLoop3.vertices);
					localPoly2 = new Poly3();
					foreach (Vertex localVertex4 in localLoop3.vertices)
					{
						localPoly2.Points.Add(new Vector3(localVertex4.x, localVertex4.y, localVertex4.z));
					}
					localPoly2.Closed = true;
					if (localPoly2.IsValid)
					{
						localPoly3Ex.AddContour(localPoly2);
					}
				}
			}
			if (localPoly3Ex.ContourCount > 0)
			{
				return localPoly3Ex;
			}
			return null;
		}

		/// <summary>
		/// Plane through vecA whose normal points from vecA toward vecB: for (0,0,0) and (5,0,0)
		/// the normal is (1,0,0).
		/// </summary>
		private static Plane CreateEndPlane(Vector3 vecA, Vector3 vecB)
		{
			Vector3 direction = vecB - vecA;
			direction.Normalize();
			return new Plane(direction, vecA);
		}

		/// <summary>
		/// Miter plane at the corner vecB, whose normal is the difference of a point toward vecC
		/// and a point toward vecA on the two legs. With vecA (0,0,0), vecB (1,0,0) and vecC
		/// (1,1,0) both points are the neighbours themselves, the normal is (1,1,0) normalized to
		/// about (0.707, 0.707, 0), and the plane halves the right angle at vecB.
		/// </summary>
		private static Plane CreateMiterPlane(Vector3 vecA, Vector3 vecB, Vector3 vecC)
		{
			Line3 line = new Line3(vecB, vecA);
			Line3 line2 = new Line3(vecB, vecC);
			Vector3 collinearPoint = line.CreateCollinearPoint(1.0);
			Vector3 normal = line2.CreateCollinearPoint(1.0) - collinearPoint;
			normal.Normalize();
			return new Plane(normal, vecB);
		}

		/// <summary>
		/// One level of dissection. A primitive is returned as a single clone. Otherwise the solid
		/// is cut at every vertex coordinate on each axis except the lowest and highest, and each
		/// resulting piece is kept when primitive or dissected one level deeper; the pieces of this
		/// level are then offered to OptimizePrimitives for re-merging. Returns null below the
		/// minimum volume or past depth 100, and an empty list when no face points down (-Z); a
		/// caller one level up keeps the uncut piece in all three cases.
		/// </summary>
		private static SolidCollList DissectSolid(Solid theSolid, DissectionSettings settings, Solid.DissectionData data)
		{
			SolidCollList pieces = new SolidCollList();
			if (theSolid.IsPrimitve)
			{
				pieces.Add((Solid)theSolid.Clone());
				return pieces;
			}
			if (theSolid.Volume() < settings.MinDissectionVolume)
			{
				Logging.Log(null, "Solid.DissectSolid", "Aborted dissection of a solid at the minimum volume.", LoggingType.Warning);
				return null;
			}
			if (data.RecursionDepth > 100)
			{
				Logging.Log(null, "Solid.DissectSolid", "Aborted dissection of a solid at recursion limit of 100!", LoggingType.Warning);
				return null;
			}
			Poly3ExList localPoly3ExList = theSolid.FacesPolys();
			Poly3ExList localPoly3ExList2 = new Poly3ExList();
			foreach (Poly3Ex item3 in localPoly3ExList)
			{
				// Only faces whose normal is nearly (0,0,-1) qualify as base faces; the largest of
				// them sets the frame below.
				if (item3.GetPolygonPlane().Normal.NearEqual(Vector3.negativeUnitZ))
				{
					localPoly3ExList2.Add(item3);
				}
			}
			if (localPoly3ExList2.Count == 0)
			{
				Logging.Log(null, "Solid.DissectSolid", "This kind of solid is currently not supported.", LoggingType.Warning);
				return pieces;
			}
			Poly3Ex item;
			if (localPoly3ExList2.Count > 1)
			{
				item = localPoly3ExList2.GetLargestPoly();
			}
			else
			{
				item = localPoly3ExList2[0];
			}
			double baseAngle = 0.0;
			Vector3 vector = new Vector3();
			Vector3 vector2 = new Vector3();
			// Moving into the frame happens at the top level and again at depth 2. The start of
			// the base face's right-angle edge, or of its longest edge when there is none, becomes
			// the origin, the faces are rotated about Z by an angle taken from that edge, and a
			// last shift puts the bounding-box minimum at the origin. Otherwise vector, vector2
			// and baseAngle stay zero and the same moves below change nothing.
			if (data.OptimizeLocation || data.RecursionDepth == 2)
			{
				Line3 longestEdge = item.Contours[0].GetRightAngleEdge();
				if (longestEdge == null)
				{
					longestEdge = item.Contours[0].GetLongestEdge();
				}
				vector.CopyValuesFrom(longestEdge.p1);
				baseAngle = -longestEdge.Angle;
				localPoly3ExList.Translate(-vector);
				localPoly3ExList.Rotate(Vector3.zeroVector, Vector3.unitZ, -baseAngle);
				BBox3 bBox = localPoly3ExList.GetBBox();
				vector2.CopyValuesFrom(bBox.min);
				localPoly3ExList.Translate(-vector2);
			}
			DoubleList xCuts = new DoubleList();
			DoubleList yCuts = new DoubleList();
			DoubleList zCuts = new DoubleList();
			foreach (Poly3Ex item4 in localPoly3ExList)
			{
				foreach (Poly3 contour in item4.Contours)
				{
					// Collinear points are removed first, so a point in the middle of a straight
					// edge does not add a cut.
					contour.Points.RemoveColinearPoints(contour.Closed);
					foreach (Vector3 point in contour.Points)
					{
						xCuts.Add(point.x);
						yCuts.Add(point.y);
						zCuts.Add(point.z);
					}
				}
			}
			// Values closer together than SplitMarkTolerance count as one cut.
			xCuts.RemoveDuplicates(settings.SplitMarkTolerance);
			yCuts.RemoveDuplicates(settings.SplitMarkTolerance);
			zCuts.RemoveDuplicates(settings.SplitMarkTolerance);
			xCuts.Sort();
			yCuts.Sort();
			zCuts.Sort();
			// The lowest and highest values are the solid's own extent, not cuts, and are dropped:
			// vertex x values 0, 2 and 5 give a single cut at 2. When only one distinct value
			// exists, it is kept.
			if (xCuts.Count > 1)
			{
				xCuts.RemoveAt(xCuts.Count - 1);
				xCuts.RemoveAt(0);
			}
			if (yCuts.Count > 1)
			{
				yCuts.RemoveAt(yCuts.Count - 1);
				yCuts.RemoveAt(0);
			}
			if (zCuts.Count > 1)
			{
				zCuts.RemoveAt(zCuts.Count - 1);
				zCuts.RemoveAt(0);
			}
			// stopRecursion is set when there is nothing left to cut on any axis, so no further recursion
			// is tried.
			bool stopRecursion = false;
			if (xCuts.Count == 0 && yCuts.Count == 0 && zCuts.Count == 0)
			{
				stopRecursion = true;
			}
			// The solid is cloned and moved the same way as its faces; the three moves are undone
			// in reverse order at the end.
			pieces.Add((Solid)theSolid.Clone());
			pieces.Translate(-vector);
			pieces.Rotate(Vector3.zeroVector, Vector3.unitZ, -baseAngle);
			pieces.Translate(-vector2);
			SolidCollList planSplit;
			// X cuts go first unless SwapXY is set or there are more Y cuts than X cuts, and Z
			// cuts always come last. Each stage works on clones, so its input list is disposed
			// afterwards, while a stage with no cuts hands its list on without disposing it.
			if (data.SwapXY || yCuts.Count > xCuts.Count)
			{
				SolidCollList firstSplit = new SolidCollList();
				if (yCuts.Count > 0)
				{
					Solid.SplitSolids(pieces, yCuts, AxisType.Y, firstSplit);
					pieces.ClearAndDispose();
				}
				else
				{
					firstSplit.AddRange(pieces);
					pieces.Clear();
				}
				SolidCollList secondSplit = new SolidCollList();
				if (xCuts.Count > 0)
				{
					Solid.SplitSolids(firstSplit, xCuts, AxisType.X, secondSplit);
					firstSplit.ClearAndDispose();
				}
				else
				{
					secondSplit.AddRange(firstSplit);
					firstSplit.Clear();
				}
				planSplit = secondSplit;
			}
			else
			{
				SolidCollList firstSplit = new SolidCollList();
				if (xCuts.Count > 0)
				{
					Solid.SplitSolids(pieces, xCuts, AxisType.X, firstSplit);
					pieces.ClearAndDispose();
				}
				else
				{
					firstSplit.AddRange(pieces);
					pieces.Clear();
				}
				SolidCollList secondSplit = new SolidCollList();
				if (yCuts.Count > 0)
				{
					Solid.SplitSolids(firstSplit, yCuts, AxisType.Y, secondSplit);
					firstSplit.ClearAndDispose();
				}
				else
				{
					secondSplit.AddRange(firstSplit);
					firstSplit.Clear();
				}
				planSplit = secondSplit;
			}
			SolidCollList zSplit = new SolidCollList();
			if (zCuts.Count > 0)
			{
				Solid.SplitSolids(planSplit, zCuts, AxisType.Z, zSplit);
				planSplit.ClearAndDispose();
			}
			else
			{
				zSplit.AddRange(planSplit);
				planSplit.Clear();
			}
			// Each cut piece that is primitive is kept; any other is dissected one level deeper,
			// and if that yields nothing it is kept whole.
			foreach (Solid item5 in zSplit)
			{
				if (item5.IsPrimitve)
				{
					pieces.Add(item5);
					continue;
				}
				// A single piece means this level could not cut the solid. The first time, SwapXY
				// is set so the next level tries Y before X; when SwapXY was already set, the
				// piece is kept as it is.
				if (zSplit.Count == 1)
				{
					if (!data.SwapXY)
					{
						data.SwapXY = true;
					}
					else
					{
						stopRecursion = true;
					}
				}
				SolidCollList subPieces = null;
				if (!stopRecursion)
				{
					subPieces = Solid.DissectSolid(item5, settings, new Solid.DissectionData(data));
				}
				if (subPieces != null && subPieces.Count > 0)
				{
					pieces.AddRange(subPieces);
				}
				else
				{
					pieces.Add(item5);
				}
			}
			// Clear, not ClearAndDispose, because the pieces moved on to the list pieces are still
			// in use.
			zSplit.Clear();
			Solid.OptimizePrimitives(pieces, settings);
			// The pieces are moved back only where the solid was moved, and their face data, made where
			// they lay, no longer fits them then.
			if (data.OptimizeLocation || data.RecursionDepth == 2)
			{
				pieces.Translate(vector2);
				pieces.Rotate(Vector3.zeroVector, Vector3.unitZ, baseAngle);
				pieces.Translate(vector);
				foreach (Solid item6 in pieces)
				{
					item6.tag = null;
				}
			}
			return pieces;
		}

		/// <summary>
		/// Repeatedly merges neighbouring prisms of one kind until a pass merges nothing or
		/// OptimzationMaxIterations passes have run; a list longer than OptimzationMaxElements is
		/// left as it is. Each pass replaces at most one pair. The warning is logged whenever the
		/// pass count reaches the limit, even when the last pass found nothing to merge.
		/// </summary>
		private static void OptimizePrimitives(SolidCollList list, DissectionSettings settings)
		{
			if (list.Count > settings.OptimzationMaxElements)
			{
				return;
			}
			foreach (Solid item in list)
			{
				// The tag is overwritten with cached face data that the merge passes rely on. Pieces that
				// come back from a deeper level, where they were not moved, keep the face data made there.
				if (!(item.tag is FaceData))
				{
					item.tag = new FaceData(item);
				}
			}
			int iterations = 0;
			bool merged;
			do
			{
				merged = Solid.MergeNextPrimitives(list);
				iterations++;
			}
			while (merged && iterations < settings.OptimzationMaxIterations);
			if (iterations >= settings.OptimzationMaxIterations)
			{
				Logging.Log(null, "OptimizePrimitives", "Exceeded iteration limit.", LoggingType.Warning);
			}
		}

		/// <summary>
		/// One merge pass: finds the first triangular or rectangular prism in the list that has a
		/// neighbour of the same type, unites the two, and replaces them by the union when it is
		/// computable and, after SimplifyFaces, still of the same type. Returns true when a
		/// replacement happened.
		/// </summary>
		private static bool MergeNextPrimitives(SolidCollList list)
		{
			SolidCollList solidCollList2 = null;
			foreach (Solid item in list)
			{
				// The neighbours are collected anew for each solid: those of an earlier one may hold this solid
				// itself, whose union with itself is no merge.
				SolidCollList solidCollList = null;
				SolidCollList solidCollList3 = null;
				FaceData data = item.tag as FaceData;
				if (data == null || (data.GeometryType != SolidGeometryType.TriangularPrism && data.GeometryType != SolidGeometryType.RectangularPrism))
				{
					continue;
				}
				foreach (Solid item2 in list)
				{
					if (item == item2)
					{
						continue;
					}
					FaceData otherData = item2.tag as FaceData;
					if (otherData == null || data.GeometryType != otherData.GeometryType)
					{
						continue;
					}
					// A face that two prisms share lies in the bounds of both: a pair whose bounds lie apart by
					// more than the point tolerance shares none, and its faces are not compared.
					if (otherData.Bounds.min.x > data.Bounds.max.x + Util.Epsilon || otherData.Bounds.max.x < data.Bounds.min.x - Util.Epsilon
						|| otherData.Bounds.min.y > data.Bounds.max.y + Util.Epsilon || otherData.Bounds.max.y < data.Bounds.min.y - Util.Epsilon
						|| otherData.Bounds.min.z > data.Bounds.max.z + Util.Epsilon || otherData.Bounds.max.z < data.Bounds.min.z - Util.Epsilon)
					{
						continue;
					}
					bool neighbourFound = false;
					Poly3ExList facesPolys = data.FacesPolys;
					foreach (Poly3Ex item3 in facesPolys)
					{
						Poly3ExList facesPolys2 = otherData.FacesPolys;
						foreach (Poly3Ex item4 in facesPolys2)
						{
							// Two faces touch when one's normal equals the other's inverted normal
							// and their outer contours have the same points; at most one touching
							// pair is recorded per neighbour.
							if (FaceData.FacePolyNormal(item3).NearEqual(FaceData.FacePolyNormalInverted(item4)) && item3.Contours[0].AllPointsEqual(item4.Contours[0], true))
							{
								// Neighbours with the same bottom height go into solidCollList3,
								// which is tried before the other neighbours.
								if (Util.NearEqual(data.Bounds.min.z, otherData.Bounds.min.z))
								{
									if (solidCollList3 == null)
									{
										solidCollList3 = new SolidCollList();
									}
									solidCollList3.Add(item2);
									neighbourFound = true;
								}
								else
								{
									if (solidCollList == null)
									{
										solidCollList = new SolidCollList();
									}
									solidCollList.Add(item2);
									neighbourFound = true;
								}
								if (neighbourFound)
								{
									break;
								}
							}
						}
						if (neighbourFound)
						{
							break;
						}
					}
				}
				SolidCollList solidCollList4 = null;
				if (solidCollList3 != null && solidCollList != null)
				{
					solidCollList3.AddRange(solidCollList);
					solidCollList4 = solidCollList3;
				}
				else if (solidCollList3 != null)
				{
					solidCollList4 = solidCollList3;
				}
				else if (solidCollList != null)
				{
					solidCollList4 = solidCollList;
				}
				if (solidCollList4 != null)
				{
					foreach (Solid item5 in solidCollList4)
					{
						// The static Union works on copies, so item and item5 stay intact when the
						// result is rejected and disposed.
						Solid localSolid = Solid.Union(item, item5);
						if (!localSolid.IsComputable)
						{
							localSolid.Dispose();
							continue;
						}
						// SimplifyFaces may replace localSolid with a rebuilt solid, which is why
						// it is passed by ref.
						Solid.SimplifyFaces(ref localSolid);
						FaceData mergedData = new FaceData(localSolid);
						if (mergedData.GeometryType != data.GeometryType)
						{
							localSolid.Dispose();
							continue;
						}
						localSolid.tag = mergedData;
						solidCollList2 = new SolidCollList(3);
						solidCollList2.Add(item);
						solidCollList2.Add(item5);
						solidCollList2.Add(localSolid);
						break;
					}
				}
				if (solidCollList2 != null)
				{
					break;
				}
			}
			// The list is changed only after both loops have been left, so it is not modified
			// while being enumerated; the two merged solids are disposed and the union takes their
			// place at the end of the list.
			if (solidCollList2 != null && solidCollList2.Count == 3)
			{
				if (solidCollList2[0] != null)
				{
					solidCollList2[0].Dispose();
					list.Remove(solidCollList2[0]);
				}
				if (solidCollList2[1] != null)
				{
					solidCollList2[1].Dispose();
					list.Remove(solidCollList2[1]);
				}
				if (solidCollList2[2] != null)
				{
					list.Add(solidCollList2[2]);
				}
				return true;
			}
			return false;
		}

		/// <summary>
		/// Joins pairs of faces with the same normal that share an edge into one polygon, then
		/// rebuilds the solid from the joined polygons plus every untouched face. Each outer face
		/// joins at most one partner. The rebuilt solid replaces theSolid, which is then disposed,
		/// only when it is computable; otherwise theSolid is kept.
		/// </summary>
		private static void SimplifyFaces(ref Solid theSolid)
		{
			FaceData data = new FaceData(theSolid);
			Poly3ExList localPoly3ExList = null;
			Poly3List localPoly3List = null;
			foreach (Poly3Ex item in data.FacesPolys)
			{
				foreach (Poly3Ex item2 in data.FacesPolys)
				{
					if (object.ReferenceEquals(item, item2))
					{
						continue;
					}
					if (!FaceData.FacePolyNormal(item).NearEqual(FaceData.FacePolyNormal(item2)))
					{
						continue;
					}
					if (localPoly3ExList != null && localPoly3ExList.Contains(item2))
					{
						continue;
					}
					Line3List edges = item.Contours[0].GetEdges();
					Line3List edges2 = item2.Contours[0].GetEdges();
					Line3 line = null;
					foreach (Line3 item3 in edges)
					{
						foreach (Line3 item4 in edges2)
						{
							if (item3.NearEqual(item4, true))
							{
								line = item3;
								break;
							}
						}
						if (line != null)
						{
							break;
						}
					}
					if (line != null)
					{
						Poly3 localPoly = new Poly3();
						localPoly.Closed = true;
						int sharedStart = item.Contours[0].Points.IndexOf(line.p1, true);
						int sharedEnd = item.Contours[0].Points.IndexOf(line.p2, true);
						int otherSharedStart = item2.Contours[0].Points.IndexOf(line.p1, true);
						int otherSharedEnd = item2.Contours[0].Points.IndexOf(line.p2, true);
						// Each face contributes its points starting at one end of the shared edge,
						// picked from the two indices: with line.p1 at index 1 and line.p2 at
						// index 2 of a four-point contour, from index 2; with line.p1 at index 0
						// and line.p2 at index 3, the closing edge, from index 0.
						if (sharedStart > sharedEnd || (sharedStart == 0 && sharedEnd == item.Contours[0].Points.Count - 1))
						{
							localPoly.Points.AddRange(item.Contours[0].Points, sharedStart);
						}
						else
						{
							localPoly.Points.AddRange(item.Contours[0].Points, sharedEnd);
						}
						if (otherSharedStart > otherSharedEnd || (otherSharedStart == 0 && otherSharedEnd == item2.Contours[0].Points.Count - 1))
						{
							localPoly.Points.AddRange(item2.Contours[0].Points, otherSharedStart);
						}
						else
						{
							localPoly.Points.AddRange(item2.Contours[0].Points, otherSharedEnd);
						}
						localPoly.RemoveUnnecessaryPoints();
						Plane polygonPlane = localPoly.GetPolygonPlane();
						// The joined polygon is kept only when its plane normal matches the first
						// face's normal, directly or after reverting; otherwise both faces stay
						// available and the search goes on with the next candidate.
						bool orientationFits = false;
						if (polygonPlane.Normal.NearEqual(FaceData.FacePolyNormal(item)))
						{
							orientationFits = true;
						}
						else if (polygonPlane.Normal.NearEqual(FaceData.FacePolyNormalInverted(item)))
						{
							localPoly.Revert();
							orientationFits = true;
						}
						if (orientationFits)
						{
							if (localPoly3List == null)
							{
								localPoly3List = new Poly3List();
							}
							localPoly3List.Add(localPoly);
							if (localPoly3ExList == null)
							{
								localPoly3ExList = new Poly3ExList();
							}
							localPoly3ExList.Add(item);
							localPoly3ExList.Add(item2);
							break;
						}
					}
				}
			}
			if (localPoly3ExList != null && localPoly3List != null)
			{
				// Untouched faces contribute only their outer contour, with collinear points
				// removed.
				foreach (Poly3Ex item5 in data.FacesPolys)
				{
					if (!localPoly3ExList.Contains(item5))
					{
						Poly3 contour = item5.Contours[0];
						contour.Points.RemoveColinearPoints(contour.Closed);
						localPoly3List.Add(contour);
					}
				}
				Solid simplified = new Solid();
				simplified.Construct(localPoly3List);
				if (simplified.IsComputable)
				{
					theSolid.Dispose();
					theSolid = simplified;
				}
			}
		}

		/// <summary>
		/// Cuts each solid of solids at the given coordinates on one axis, in list order, and adds
		/// the pieces to output; the inputs are only cloned, so the caller still owns and disposes
		/// them. For each cut the current rest is split, and the cut is accepted when at least one
		/// part is not empty and the two volumes add up to the rest's volume. An accepted cut
		/// outputs the part below and keeps the part above as the new rest, and at the last cut
		/// outputs both; a rejected cut changes nothing, except that at the last cut the rest is
		/// output whole.
		/// </summary>
		private static void SplitSolids(SolidCollList solids, DoubleList indicator, AxisType axis, SolidCollList output)
		{
			if (solids == null || solids.Count == 0)
			{
				return;
			}
			if (indicator == null || indicator.Count == 0)
			{
				return;
			}
			if (output == null)
			{
				return;
			}
			List<Plane> list = new List<Plane>(indicator.Count);
			foreach (double item in indicator)
			{
				Plane plane = null;
				switch (axis)
				{
				case AxisType.X:
					plane = new Plane(Vector3.unitX, item);
					break;
				case AxisType.Y:
					plane = new Plane(Vector3.unitY, item);
					break;
				case AxisType.Z:
					plane = new Plane(Vector3.unitZ, item);
					break;
				}
				if (plane != null)
				{
					list.Add(plane);
				}
			}
			foreach (Solid item2 in solids)
			{
				Solid solid = (Solid)item2.Clone();
				bool restOwned = true;
				double localV = solid.Volume();
				for (int i = 0; i < list.Count; i++)
				{
					// The rest is checked against the volume it had after the last accepted cut; a rest
					// whose volume no longer matches is handed over whole.
					if (!Util.NearEqual(localV, solid.Volume()))
					{
						restOwned = false;
						output.Add(solid);
						break;
					}
					Plane localP = list[i];
					Solid solidAbove = new Solid();
					Solid solidBelow = new Solid();
					Solid localSolid = new Solid(solid);
					// The split runs on a copy of the rest, and -1 is passed as the section
					// material.
					localSolid.Split(localP, solidAbove, solidBelow, -1);
					localSolid.Dispose();
					// With cuts c1 < c2 both accepted, a solid yields the part below c1, then the
					// parts below and above c2 cut from the rest: three pieces. When the part
					// above is empty before the last cut, the rest already lies wholly in the
					// output and the loop stops.
					double volumeAbove = solidAbove.Volume();
					double volumeBelow = solidBelow.Volume();
					if ((!solidAbove.IsEmpty || !solidBelow.IsEmpty) && Util.NearEqual(localV, volumeAbove + volumeBelow))
					{
						if (!solidBelow.IsEmpty)
						{
							output.Add(solidBelow);
						}
						else
						{
							solidBelow.Dispose();
						}
						if (i == list.Count - 1)
						{
							if (!solidAbove.IsEmpty)
							{
								output.Add(solidAbove);
							}
							else
							{
								solidAbove.Dispose();
							}
						}
						else
						{
							if (solidAbove.IsEmpty)
							{
								solidAbove.Dispose();
								break;
							}
							solid.Dispose();
							solid = (Solid)solidAbove.Clone();
							solidAbove.Dispose();
							localV = volumeAbove;
						}
					}
					else
					{
						solidAbove.Dispose();
						solidBelow.Dispose();
						if (i == list.Count - 1)
						{
							restOwned = false;
							output.Add(solid);
						}
					}
				}
				// restOwned is false once the remainder has been handed to output, so it must not be
				// disposed then.
				if (restOwned)
				{
					solid.Dispose();
				}
			}
		}

		/// <summary>
		/// Builds the texture frame for one face. The face normal is taken from the first vertex
		/// triple of the outer loop whose edge cross product is not degenerate; with no such
		/// triple, or on any exception, it returns null. The normal, expressed in the texture frame
		/// when one is stored, is then turned onto the Z axis, and the result is composed with the
		/// stored matrix.
		/// </summary>
		private Matrix34 GetTextureMatrix(Face oSolidFace, Matrix34 m_mDefToLogic)
		{
			try
			{
				Vector3 return_cVectorNormalN = null;
				Loop localLoop = oSolidFace.loops[0];
				int tripleCount = localLoop.vertexCount - 2;
				int i = 0;
				while (i < tripleCount && !(return_cVectorNormalN != null))
				{
					int thirdIndex = i + 2;
					if (thirdIndex >= localLoop.vertexCount)
					{
						thirdIndex = 0;
					}
					Vertex vertex = localLoop.vertices[i];
					Vertex vertex2 = localLoop.vertices[i + 1];
					Vertex vertex3 = localLoop.vertices[thirdIndex];
					Vector3 a = new Vector3(vertex2.x - vertex.x, vertex2.y - vertex.y, vertex2.z - vertex.z);
					Vector3 b = new Vector3(vertex3.x - vertex2.x, vertex3.y - vertex2.y, vertex3.z - vertex2.z);
					return_cVectorNormalN = Vector3.Normalize(Vector3.CrossProduct(a, b));
					// A length below 1E-08 marks collinear edges, and the next triple is tried.
					if (return_cVectorNormalN.Length < 1E-08)
					{
						return_cVectorNormalN = null;
					}
					i++;
				}
				if (return_cVectorNormalN == null)
				{
					return null;
				}
				Vector3 vector = new Vector3(return_cVectorNormalN);
				if (this.textureMatrixInverted != null)
				{
					vector = this.textureMatrixInverted.MultNormalNotNormalize(return_cVectorNormalN);
				}
				Matrix34 matrix = new Matrix34();
				// xyLength is the length of the normal projected onto XY. When it is not near zero,
				// the face is tilted, and rotations about Z and then X bring the normal onto the Z
				// axis.
				double xyLength = Math.Sqrt(vector.x * vector.x + vector.y * vector.y);
				if (xyLength > 1E-08)
				{
					double normalLength = Math.Sqrt(xyLength * xyLength + vector.z * vector.z);
					// Worked example: for normal (0, 1, 1), xyLength = 1 and normalLength = sqrt(2), so sin =
					// -0.707 and cos = 0.707.
					double sinTheta = (0.0 - xyLength) / normalLength;
					double cosTheta = vector.z / normalLength;
					// The Z rotation takes cos = y / xyLength and sin = -x / xyLength: for normal
					// (1, 0, 1), cos = 0 and sin = -1.
					double sinZ = 0.0 - vector.x / xyLength;
					Matrix34 matrix2 = Matrix34.RotationZ(vector.y / xyLength, sinZ);
					matrix *= matrix2;
					Matrix34 matrix3 = Matrix34.RotationX(cosTheta, sinTheta);
					matrix *= matrix3;
				}
				else
				{
					// A normal along Z needs no rotation, only a possible flip. signCount starts
					// at 1 and gains one for a negative projection of the normal onto the texture
					// frame's Z direction and one for a negative z, and an odd count flips with a
					// half turn about X, so the flip happens when both signs are non-negative or
					// both negative.
					Vector3 v = m_mDefToLogic.MultNormalNotNormalize(new Vector3(0.0, 0.0, 1.0));
					double lambdaPlumb = Vector3.GetLambdaPlumb(new Vector3(), v, return_cVectorNormalN);
					int signCount = 1;
					if (lambdaPlumb < 0.0)
					{
						signCount++;
					}
					if (vector.z < 0.0)
					{
						signCount++;
					}
					if (signCount % 2 != 0)
					{
						Matrix34 matrix4 = Matrix34.RotationX(-1.0, 0.0);
						matrix *= matrix4;
					}
				}
				if (this.textureMatrixInverted != null)
				{
					return this.textureMatrixInverted * matrix;
				}
				return matrix;
			}
			catch
			{
				return null;
			}
		}

		/// <summary>
		/// Classifies the solid from at most seven faces; a solid that is not computable, has more
		/// faces or matches no pattern is Complex, and exceptions are logged and also give Complex.
		/// facesPolys may be null, in which case the faces are read from the kernel; planes cached
		/// in face tags by FaceData are used when present.
		/// </summary>
		private SolidGeometryType GetGeometryType(Poly3ExList facesPolys)
		{
			if (this.solid == IntPtr.Zero)
			{
				throw new InvalidSolidException("External solid is null.");
			}
			if (!this.IsComputable)
			{
				return SolidGeometryType.Complex;
			}
			try
			{
				if (facesPolys == null)
				{
					facesPolys = this.FacesPolys();
				}
				if (facesPolys.Count > 7)
				{
					return SolidGeometryType.Complex;
				}
				int triangleCount = 0;
				Poly3 poly = null;
				Vector3List vector3List = new Vector3List(facesPolys.Count);
				foreach (Poly3Ex item in facesPolys)
				{
					Plane plane = item.Tag as Plane;
					if (plane == null)
					{
						plane = item.GetPolygonPlane();
					}
					vector3List.Add(plane.Normal);
					if (item.Contours[0].PointCount == 3)
					{
						triangleCount++;
					}
					// poly remembers the last face pointing down (-Z); the pyramid and tetrahedron
					// patterns require one.
					if (plane.Normal.NearEqual(Vector3.negativeUnitZ))
					{
						poly = item.Contours[0];
					}
				}
				int opposedFaceCount = 0;
				// opposedFaceCount counts faces that have an opposite-facing partner. A box gives 6, and a
				// triangular prism gives 2 (top and bottom).
				foreach (Vector3 item2 in vector3List)
				{
					foreach (Vector3 item3 in vector3List)
					{
						if (!object.ReferenceEquals(item2, item3) && item2.NearEqual(item3.Inverted()))
						{
							opposedFaceCount++;
							break;
						}
					}
				}
				// A square pyramid standing on its base has 5 faces, 4 triangles and a rectangular
				// downward base, which matches Pyramid; with 7 faces and the same counts the solid
				// is NegativePyramid. The patterns are tested in this order, so a 5-face solid
				// that fits the prism test never reaches the pyramid test.
				if (facesPolys.Count == 5 && opposedFaceCount == 2 && triangleCount == 2)
				{
					return SolidGeometryType.TriangularPrism;
				}
				if (facesPolys.Count == 6 && opposedFaceCount == 6)
				{
					return SolidGeometryType.RectangularPrism;
				}
				if (facesPolys.Count == 5 && triangleCount == 4 && poly != null && poly.IsRectangle)
				{
					return SolidGeometryType.Pyramid;
				}
				if (facesPolys.Count == 7 && triangleCount == 4 && poly != null && poly.IsRectangle)
				{
					return SolidGeometryType.NegativePyramid;
				}
				if (facesPolys.Count == 4 && triangleCount == 4 && poly != null)
				{
					return SolidGeometryType.Tetrahedron;
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, "IsPrimitve", ex.Message, LoggingType.Error);
			}
			return SolidGeometryType.Complex;
		}
	}
}
