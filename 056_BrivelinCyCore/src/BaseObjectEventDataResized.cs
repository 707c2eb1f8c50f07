using Torvolio.CyMath;

namespace Torvolio.CyCore
{
    /// <summary>
    /// event data for a resized base object: its geometry before and after
    /// </summary>
    public class BaseObjectEventDataResized {
      public IGeo3D oldGeo;
      public IGeo3D newGeo;
      // constructor, sets data members
      public BaseObjectEventDataResized(IGeo3D geoDataOld, IGeo3D geoDataNew) {
        this.oldGeo = geoDataOld;
        this.newGeo = geoDataNew;
      }
    }
}
