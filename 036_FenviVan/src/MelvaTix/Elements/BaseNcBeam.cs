/*
 * Defines a serializable beam element whose NC node, Bough, is either created from an axis line, a
 * placement matrix with a length, or a matrix with a cross-section, or is left to the base class
 * while solid geometry is built directly. Beam-specific values are found by scanning the element's
 * Properties collection. The scene node is the base visualization plus one transparent,
 * red-outlined child per solid in TransparentSolidList. Mutator references and the Exclude flag
 * depend on where the beam sits in the roof hierarchy.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Tools;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.SolidConstruction;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;
using Torvolio.CyNcStruct;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;

namespace FenviVan.MelvaTix.Elements
{
  [Serializable]
  public class BaseNcBeam : AECNcNodeElement, IBarNcBaseElement
  {
    /// <summary>
    /// Solids assigned from outside through TransparentSolidList; while this is null,
    /// GetVisualizationObject adds nothing to the base node.
    /// </summary>
    private SolidCollList transparentSolidList;

    /// <summary>
    /// Builds the solid geometry at once; the cloneVisuMat overload, the document-only constructor
    /// and the copy and serialization constructors skip this step.
    /// </summary>
    public BaseNcBeam( Document doc, BaseNcBeamProperties properties )
      : base( doc, properties, true )
    {
      ConstructSolidGeometry();
    }

    public BaseNcBeam( Document doc, AECNcNodeElementProperties properties )
      : base( doc, properties, true )
    {
      ConstructSolidGeometry();
    }

    public BaseNcBeam( Document doc, BaseNcBeamProperties properties, bool cloneVisuMat )
      : base( doc, properties, cloneVisuMat )
    {
    }

    public BaseNcBeam( Document doc )
      : base( doc, ( AECProperties )null, true )
    {
    }

    public BaseNcBeam( BaseNcBeam src )
      : base( src )
    {
    }

    /// <summary>
    /// Each of these constructors starts a fresh NcTree and makes the beam node created at its root
    /// this element's Bough.
    /// </summary>
    public BaseNcBeam( Document doc, Line3 axis, double rotX, BaseNcBeamProperties properties )
      : base( doc, properties, true )
    {
      NcTree tree = new NcTree();
      Bough = tree.Root.CreateBeamNode( true, properties.Name, axis.p1, axis.p2, properties.AxisPosture, properties.Width, properties.Height, rotX, 1 );
      // The node above was already created with the name as it stood before this check, so only
      // the element's properties receive the default beam name.
      if( properties.Name.Length < 1 )
      {
        BeamProperties.Name = ResourceHelper.GetString( "strBeam" );
      }
    }

    public BaseNcBeam( Document doc, Matrix34 globalMatrix, double axisLen, BaseNcBeamProperties properties )
      : base( doc, properties, true )
    {
      NcTree tree = new NcTree();
      Bough = tree.Root.CreateBeamNode( true, properties.Name, globalMatrix, properties.AxisPosture, axisLen, properties.Width, properties.Height, 1 );
      if( properties.Name.Length < 1 )
      {
        BeamProperties.Name = ResourceHelper.GetString( "strBeam" );
      }
    }

    /// <summary>
    /// The axis end points are what MultPointX gives for 0 and axisLen, and only crossSection[0] is
    /// used as the profile; here the default name is filled in before the node is created.
    /// </summary>
    public BaseNcBeam( Document doc, Matrix34 globalMatrix, double axisLen, Poly2List crossSection, BaseNcBeamProperties properties )
      : base( doc, properties, true )
    {
      Vector3List axisPoints = new Vector3List();
      axisPoints.Add( globalMatrix.MultPointX( 0.0 ) );
      axisPoints.Add( globalMatrix.MultPointX( axisLen ) );
      if( properties.Name.Length < 1 )
      {
        BeamProperties.Name = ResourceHelper.GetString( "strBeam" );
      }
      NcTree tree = new NcTree();
      Bough = tree.Root.CreateBeamNode( true, properties.Name, globalMatrix, axisLen, axisPoints, crossSection[0], 1 );
    }

    [AssignableProperty( typeof( ResourceHelper ), "strBeamProps", AssignablePropertyType.Default )]
    public BaseNcBeamProperties BeamProperties
    {
      get
      {
        // Returns the first entry of Properties that is a BaseNcBeamProperties, or null if there
        // is none; IBarNcBaseProperties below runs the same search.
        foreach( BaseProperties props in Properties )
        {
          BaseNcBeamProperties beamProps = props as BaseNcBeamProperties;
          if( beamProps != null )
          {
            return beamProps;
          }
        }
        return null;
      }
    }

    public IBarNcBaseProperties IBarNcBaseProperties
    {
      get
      {
        foreach( BaseProperties props in Properties )
        {
          BaseNcBeamProperties beamProps = props as BaseNcBeamProperties;
          if( beamProps != null )
          {
            return beamProps;
          }
        }
        return null;
      }
    }

    public override eBeamDrawingType BeamDrawingType
    {
      get { return eBeamDrawingType.eBaseNcBeam; }
    }

    public Tool Tool3D
    {
      get { return multiTool3D; }
    }

    public override double CrossSectionHeight
    {
      get { return NcBeamProperties.Height; }
    }

    public override double CrossSectionWidth
    {
      get { return NcBeamProperties.Width; }
    }

    public override Transform3D TextureTransform
    {
      get { return BeamProperties.TextureTransform; }
    }

    public SolidCollList TransparentSolidList
    {
      get { return transparentSolidList; }
      set { transparentSolidList = value; }
    }

    public BaseNcBeam( SerializationInfo info, StreamingContext context )
      : base( info, context )
    {
    }

    public override void GetObjectData( SerializationInfo info, StreamingContext context )
    {
      base.GetObjectData( info, context );
    }

    public override Object Clone()
    {
      BaseNcBeam newObj = new BaseNcBeam( this );
      // The clone gets a fresh objectGuid, while CloneUndo returns the copy-constructor result
      // without assigning a new one.
      newObj.objectGuid = Guid.NewGuid();
      return newObj;
    }

    public override Object CloneUndo()
    {
      return new BaseNcBeam( this );
    }

    public override string GetTypeName( TypeNameCase nameCase )
    {
      switch( nameCase )
      {
        case TypeNameCase.Plural:
          return ResourceHelper.GetString( "strBeams" );
        default:
          return ResourceHelper.GetString( "strBeam" );
      }
    }

    public override bool IsMutableBy( Modifications modification )
    {
      // True when any of Move, Rotate, Mirror, Scale, Stretch, Resize or Delete is set; every
      // other flag combination gives false.
      if( FlagSet.AnyFlagsSet( modification, Modifications.Move ) )
      {
        return true;
      }
      if( FlagSet.AnyFlagsSet( modification, Modifications.Rotate | Modifications.Mirror | Modifications.Scale ) )
      {
        return true;
      }
      if( FlagSet.AnyFlagsSet( modification, Modifications.Stretch | Modifications.Rotate | Modifications.Resize ) )
      {
        return true;
      }
      if( FlagSet.AnyFlagsSet( modification, Modifications.Delete ) )
      {
        return true;
      }
      return false;
    }

    public bool HasEdits()
    {
      return Bough.Clients.Count > 0;
    }

    public bool RemoveEdits( NcNode bough )
    {
      // Returns false, leaving the passed node untouched, when this beam's own Bough has no
      // clients; otherwise it clears the passed node's clients if it has any and returns true,
      // even when that node is null.
      if( !HasEdits() )
      {
        return false;
      }
      if( bough != null && bough.Clients.Count > 0 )
      {
        bough.Clients.Clear();
      }
      return true;
    }

    public void CreateBarNcBaseElementViewObject()
    {
      try
      {
        // The element is removed from the view manager, its geometry is rebuilt, and it is
        // inserted again; an exception is logged at debug level with its stack trace and rethrown.
        Document.ViewManRemove( this, true );
        ConstructSolidGeometry();
        Document.ViewManInsert( this, true );
      }
      catch( Exception ex )
      {
        Logging.Log( this, ex.StackTrace, LoggingType.Debug );
        throw;
      }
    }

    // draws the contour edges of all solid faces as red lines
    private void AddOutlineLines( ISceneNode node, Solid solid )
    {
      foreach( Poly3Ex face in solid.FacesPolys() )
      {
        if( face.Contours.Count < 1 )
        {
          continue;
        }
        foreach( Poly3 contour in face.Contours )
        {
          // Contours are closed: the modulo wraps the last point to the first, so 4 points give
          // edges 0-1, 1-2, 2-3 and 3-0.
          int count = contour.Points.Count;
          for( int i = 0; i < count; i++ )
          {
            Vector3 nextPoint = contour.Points[( i + 1 ) % count];
            ColoredLine3 edge = new ColoredLine3();
            edge.Color = new Color4( System.Drawing.Color.Red );
            edge.Line.p1.CopyValuesFrom( contour.Points[i] );
            edge.Line.p2.CopyValuesFrom( nextPoint );
            edge.ParentNode = node;
            node.Lines3D.Add( edge );
          }
        }
      }
    }

    public override ISceneNode GetVisualizationObject()
    {
      // The base result is discarded and the inherited visualizationObject field is returned,
      // unchanged when there are no transparent solids.
      base.GetVisualizationObject();
      if( transparentSolidList == null )
      {
        return visualizationObject;
      }
      foreach( Solid solid in transparentSolidList )
      {
        // Each solid gets its own node built with this element's materials, is marked transparent
        // and outlined, and is attached as a child.
        ISceneNode solidNode = solid.VisualizationObject( VisualizationMaterials );
        solidNode.Transparent = true;
        AddOutlineLines( solidNode, solid );
        visualizationObject.AddChild( solidNode );
      }
      return visualizationObject;
    }

    public override bool PrepareForCopying( bool notifyDereferencedObjects, BaseObjectCollList origs, BaseObjectCollList copies )
    {
      return base.PrepareForCopying( notifyDereferencedObjects, origs, copies );
    }

    public override bool PrepareForPasting( Document document, BFoil foil, BaseObjectCollList copyObjects, BaseObjectCollList pasteObjects )
    {
      return base.PrepareForPasting( document, foil, copyObjects, pasteObjects );
    }

    public override void AddMutatorReference( IMutatorObject mutatorObject )
    {
      // For beams under a BaseRoofCrease, registration is skipped when the mutator's
      // SolidSubtractionProperties exclude BaseRoof element types and the section sits in a
      // BaseRoof, or exclude BaseDormer object types and the section sits in a BaseDormer.
      BaseRoofCrease crease = FindParent( typeof( BaseRoofCrease ) ) as BaseRoofCrease;
      if( crease != null )
      {
        BaseRoofSection section = crease.FindParent( typeof( BaseRoofSection ) ) as BaseRoofSection;
        SolidSubtractionProperties subtraction = mutatorObject.Properties.GetTypedObject( typeof( SolidSubtractionProperties ) ) as SolidSubtractionProperties;
        if( subtraction != null )
        {
          if( section.Parent is BaseRoof )
          {
            if( subtraction.ExcludedElementTypes.Contains( typeof( BaseRoof ) ) )
            {
              return;
            }
          }
          else if( section.Parent is BaseDormer && subtraction.ExcludedObjectTypes.Contains( typeof( BaseDormer ) ) )
          {
            return;
          }
        }
      }
      base.AddMutatorReference( mutatorObject );
    }

    public override bool Exclude
    {
      get
      {
        BaseRoofShape shape = null;
        // Exclude is false only when the whole chain (BaseBeamArea, BaseRoofSurface, section, roof
        // shape) exists and the shape is free timber work; any missing link leaves shape null, and
        // null != true gives true.
        BaseBeamArea area = Parent as BaseBeamArea;
        if( area != null )
        {
          shape = ( area.Parent as BaseRoofSurface )?.ParentSectionElement?.ParentRoofShape;
        }
        return shape?.ShapeProps.IsFreeTimberWork != true;
      }
    }
  }
}
