/*
 * Defines the surface type that double-roof creases create and search for; it adds no state or
 * behaviour to the base surface. Clone gives the copy a new objectGuid, while CloneUndo returns
 * the plain copy-constructor result.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyRoof;
using Torvolio.CyNcStruct;
using Torvolio.CyMath.Collections;
using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyCore.Collections;
using FenviVan.MelvaTix.GeoTools;

namespace FenviVan.MelvaTix.Elements.Roof
{
  [Serializable]
  public class BaseRoofDoubleSurface : BaseRoofSurface, IAECTreeElement, ISerializable, ICustomTaskProvider
  {
    public BaseRoofDoubleSurface( Document doc, RoofSurfaceProperties props, CyRoofSurface surPoly )
      : base( doc, props, surPoly )
    { }

    public BaseRoofDoubleSurface( BaseRoofDoubleSurface src )
      : base( src )
    { }

    public BaseRoofDoubleSurface( SerializationInfo info, StreamingContext context )
      : base( info, context )
    {
    }
    public override void GetObjectData( SerializationInfo info, StreamingContext context )
    {
      base.GetObjectData( info, context );
    }

    public override Object Clone()
    {
      BaseRoofDoubleSurface newObj = new BaseRoofDoubleSurface( this );
      newObj.objectGuid = Guid.NewGuid();
      return newObj;
    }

    public override Object CloneUndo()
    {
      return new BaseRoofDoubleSurface( this );
    }
  }
}
