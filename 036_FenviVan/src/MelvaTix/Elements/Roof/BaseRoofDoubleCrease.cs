/*
 * Defines the double-roof variant of a roof crease. Its factory and lookup overrides create and
 * find BaseRoofDoubleSurface and BeamDoubleRafter objects, and it takes its surface polygons from
 * the parent crease's double surfaces. Rafter axes are clipped against the surface holes plus one
 * extra strip placed from the ground distance and the pitch.
 */
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyRoof;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CaltaRa.Elements;
using System;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.GeoTools;

namespace FenviVan.MelvaTix.Elements.Roof
{
  [Serializable]
  internal class BaseRoofDoubleCrease : BaseRoofCrease 
  {
    public BaseRoofDoubleCrease( Document doc, RoofCreaseProperties props )
      : base( doc, props )
    {
    }
    public BaseRoofDoubleCrease( BaseRoofDoubleCrease src )
      : base( src )
    { }

    public BaseRoofDoubleCrease( SerializationInfo info, StreamingContext context )
      : base( info, context )
    {
    }
    public override void GetObjectData( SerializationInfo info, StreamingContext context )
    {
      base.GetObjectData( info, context );
    }

    public override Object Clone()
    {
      BaseRoofDoubleCrease newObj = new BaseRoofDoubleCrease( this );
      newObj.objectGuid = Guid.NewGuid();
      return newObj;
    }

    public override Object CloneUndo()
    {
      // Unlike Clone, which copies this crease alone under a new objectGuid, the undo copy
      // includes its children through CloneWithChildren.
      return CloneWithChildren( null, true, null, true ) as BaseRoofDoubleCrease;
    }

    internal override RayXYZArray RafterAxisClipping( RayXYZArray rayList, CyRoofSurface sur )
    {
      try
      {
        Poly3List clipPolys = new Poly3List();
        if( sur.Holes != null )
        {
          foreach( Poly3 hole in sur.Holes )
          {
            clipPolys.Add( hole );
          }
        }

        BaseRoofSection section = FindParent( typeof( BaseRoofSection ) ) as BaseRoofSection;
        double edgeLength = section.SectionProperties.Data.ReferenceEdge.Length;
        // Math.Cos takes the pitch in radians. For example, 1000 at 0.5236 (30 degrees) gives 1000
        // / 0.866 ≈ 1154.7, so the strip covers y from 1154.7 to 1404.7 across the reference edge
        // length.
        double groundOffset = CreaseProperties.Data.DoubleRoofGroundDistance / Math.Cos( CreaseProperties.Data.Pitch );

        // strip above the ground distance, where no rafters are placed
        Poly3 strip = new Poly3();
        strip.Points.Add( new Vector3( 0.0, groundOffset, 0.0 ) );
        strip.Points.Add( new Vector3( edgeLength, groundOffset, 0.0 ) );
        strip.Points.Add( new Vector3( edgeLength, groundOffset + 250.0, 0.0 ) );
        strip.Points.Add( new Vector3( 0.0, groundOffset + 250.0, 0.0 ) );
        // The strip joins the hole list, so ClippAxisList cuts rafter pieces out of it just as it
        // does for the real holes.
        clipPolys.Add( strip );

        return AxisClipping.ClippAxisList( rayList, sur, clipPolys );
      }
      catch( Exception ex )
      {
        // On any failure the rafters are clipped against the surface's own holes only, with no
        // strip.
        Logging.Log( this, "RafterAxisClipping", ex, LoggingType.Debug );
        return AxisClipping.ClippAxisList( rayList, sur );
      }
    }

    internal override void CreateRoofSurfaces()
    {
      CreateRoofSurfaces( typeof( BaseRoofDoubleSurface ) );
    }

    internal override BaseRoofSurface CreateRoofSurface( CyRoofSurface surPoly )
    {
      return new BaseRoofDoubleSurface( Document, new RoofSurfaceProperties( typeof( BaseRoofDoubleSurface ), 0 ), surPoly );
    }

    internal override BeamRafter CreateRafter( Document doc, Matrix34 globalMatrix, double axisLen, BaseNcBeamProperties properties )
    {
      return new BeamDoubleRafter( doc, globalMatrix, axisLen, properties );
    }

    internal override BeamRafter CreateRafter( Document doc, BaseNcBeamProperties properties )
    {
      return new BeamDoubleRafter( doc, properties );
    }

    internal override Poly3List GetSurfacePolys()
    {
      BaseRoofCrease parentCrease = Parent as BaseRoofCrease;
      // The double surfaces come from the parent crease's data, not from this crease's.
      return parentCrease.CreaseProperties.Data.GetDoubleSurfaces();
    }

    internal override BaseObjectCollList FindRoofSurfaces( bool recursive )
    {
      return FindChildren( typeof( BaseRoofDoubleSurface ), recursive );
    }

    internal override BaseObjectCollList FindRafters( bool recursive, Type stopType )
    {
      return FindChildren( typeof( BeamDoubleRafter ), recursive, stopType );
    }
  }
}
