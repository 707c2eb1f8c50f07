// ---------------------------------------------------------------------
// Interface for handling boundaries
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using System;
  using System.Runtime.InteropServices;

  using Torvolio.CyMath;

  // @interface IBounds
  [ ComVisible(true) ]
  [ InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("8A2C9B87-5CD1-4fcc-A1AE-CF30BE170EEB") ]
  public interface IBounds : System.ICloneable
  {

    /// <summary>
    /// True before the first Add call and again after Reset, when the box and sphere values have no
    /// meaning.
    /// </summary>
    bool Empty
    {
      get;				// @fn bool Empty { get; }
    }

    /// <summary>
    /// Axis-aligned box that holds every point, box, sphere and bounds added so far.
    /// </summary>
    Vector3 BoxMin
    {
      get;				// @fn Vector3 BoxMin { get; }
    }

    Vector3 BoxMax
    {
      get;				// @fn Vector3 BoxMax { get; }
    }

    /// <summary>
    /// Extent of the box along one axis, that is BoxMax minus BoxMin on that axis.
    /// </summary>
    double BoxWidth
    {
      get;				// @fn double BoxWidth { get; }
    }

    double BoxDepth
    {
      get;				// @fn double BoxDepth { get; }
    }

    double BoxHeight
    {
      get;				// @fn double BoxHeight { get; }
    }

    /// <summary>
    /// Bounding sphere kept next to the box, giving a cheaper first test for culling and picking.
    /// </summary>
    Vector3 SphereCenter
    {
      get;				// @fn Vector3 SphereCenter { get; }
    }

    double SphereRadius
    {
      get;				// @fn double SphereRadius { get; }
    }

    /// <summary>
    /// Overwrites this object with the values of bounds instead of merging them; AddBounds merges.
    /// </summary>
    void CopyValuesFrom(IBounds bounds);
    					// @fn void CopyValuesFrom(IBounds bounds);

    void CopyValuesTo(IBounds bounds);
    					// @fn void CopyValuesTo(IBounds bounds);

    void Reset();			// @fn void Reset();

    /// <summary>
    /// Grows the volume so it also holds the point, for example adding (2,0,0) to a box from 0 to 1
    /// moves BoxMax.X to 2.
    /// </summary>
    void AddPoint(double x, double y, double z);
    					// @fn void AddPoint(double x, double y, double z);

    void AddBox(double minX, double minY, double minZ, double maxX, double maxY, double maxZ);
    					// @fn void AddBox(double minX, double minY, double minZ, double maxX, double maxY, double maxZ);

    void AddSphere(double centerX, double centerY, double centerZ, double radius);
    					// @fn void AddSphere(double centerX, double centerY, double centerZ, double radius);

    void AddBounds(IBounds bounds);	// @fn void AddBounds(IBounds bounds);

    /// <summary>
    /// True only if the whole given box lies inside this volume; IntersectsBox is true for any
    /// overlap.
    /// </summary>
    bool EnclosesBox(double minX, double minY, double minZ, double maxX, double maxY, double maxZ);
    					// @fn bool EnclosesBox(double minX, double minY, double minZ, double maxX, double maxY, double maxZ);

    bool EnclosesBounds(IBounds bounds);
    					// @fn bool EnclosesBounds(IBounds bounds);

    bool IntersectsPoint(double x, double y, double z);
    					// @fn bool IntersectsPoint(double x, double y, double z);

    bool IntersectsBox(double minX, double minY, double minZ, double maxX, double maxY, double maxZ);
    					// @fn bool IntersectsBox(double minX, double minY, double minZ, double maxX, double maxY, double maxZ);

    bool IntersectsSphere(double centerX, double centerY, double centerZ, double radius);
    					// @fn bool IntersectsSphere(double centerX, double centerY, double centerZ, double radius);

    bool IntersectsBounds(IBounds bounds);
    					// @fn bool IntersectsBounds(IBounds bounds);

    bool IntersectsRay(Ray r);		// @fn bool IntersectsRay(Ray r);

    /// <summary>
    /// Moves the volume into the space given by trans; InverseTransform moves it back.
    /// </summary>
    void Transform(Transform3D trans);	// @fn void Transform(Transform3D trans);

    /// <summary>
    /// Applies the inverse of trans, the opposite of Transform.
    /// </summary>
    void InverseTransform(Transform3D trans);
    					// @fn void InverseTransform(Transform3D trans);

    void Transform(Matrix4 trans);	// @fn void Transform(Matrix4 trans);

    /// <summary>
    /// Same as the Transform3D overload, but takes a 4x4 matrix.
    /// </summary>
    void InverseTransform(Matrix4 trans);
    					// @fn void InverseTransform(Matrix4 trans);

  }

}
