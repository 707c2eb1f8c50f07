using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;

namespace FenviVan.MelvaTix
{
   /// <summary>
   /// The reference line of a roof crease as a ray of the NC structure (CyRoof itself knows no
   /// NC rays).
   /// </summary>
   internal static class CyRoofCreaseRefline
   {
      /// <summary>
      /// The line along the section's wall on which the crease starts: from the crease origin
      /// (wall start, moved into the building by the crease position, at the crease height),
      /// along the crease x axis over the length of the wall. Null when the crease has no
      /// section.
      /// </summary>
      public static RayXYZ GetRefline(this CyRoofCreaseBase crease)
      {
         Matrix34 matrix = crease.ComputeMatrix();
         if (matrix == null)
         {
            return null;
         }
         Line2 wall = crease.ParentSection.BaseLine;
         Vector3 dir = matrix.MultNormalNotNormalize(new Vector3(1.0, 0.0, 0.0));
         dir.Normalize();
         return new RayXYZ(false, new Vector3(matrix.Origin), dir * wall.Length);
      }
   }
}
