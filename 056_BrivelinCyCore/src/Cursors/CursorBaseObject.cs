/*
 * Shows a set of objects being placed as a cursor that follows the mouse in both 3D and 2D views.
 * The constructors store the objects, cloning mesh objects and pre-rotating them by the placement
 * tool's angle. They also record a reference point that is subtracted from the cursor position, so
 * that point lands under the mouse. Draw3D lazily builds one scene group for all objects, moves it
 * on each call and snaps it to nearby snap points; DrawLines2D builds a line outline once per 2D
 * view manager and caches it. OnAngleChanged rotates the 3D group, the mesh objects and the cached
 * outlines in place, dropping section-view outlines so they are rebuilt.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

using Torvolio.CyGUI.Drawing;

using Math = System.Math;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;

using Torvolio.PrilaZo;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;

using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Graphics2D;

namespace Torvolio.CyCore.Cursors
{
  public class CursorBaseObject : CursorStandard
  {
    /// <summary>
    /// Scene nodes that have snap points somewhere in their subtree; created on first need, and
    /// only when it exists does Draw3D attempt snapping.
    /// </summary>
    protected Torvolio.CyVisu.Collections.SceneNodeList snapIgnores = null;
    protected BaseObjectCollList baseObjects = new BaseObjectCollList();
    /// <summary>
    /// Maps each ViewMan to its Line2List outline, or to null when no lines were found; a null
    /// entry still counts as built, so that view is not rebuilt.
    /// </summary>
    protected Hashtable viewManLineMap = new Hashtable();
    protected Vector3 referencePoint = new Vector3();
    /// <summary>
    /// Filled by SnapToSnapPoints with the snap correction, then used as the ghost offset and,
    /// negated, as the tool's external offset.
    /// </summary>
    protected Vector3 snapDir = new Vector3();
    /// <summary>
    /// Two levels: a ViewMan GUID string maps to a dictionary from mesh file name to the
    /// V2DMeshObject built for that view.
    /// </summary>
    protected StringObjectDictionary meshObjectCache = new StringObjectDictionary();

    /// <summary>
    /// Rejects a null object. Mesh objects placed by a ToolPlaceObject are cloned before rotating,
    /// so the caller's object keeps its orientation; every other object is stored as given.
    /// </summary>
    public CursorBaseObject ( Tool tool , BaseObject baseObject , Vector3 refPoint )
      : base ( tool , CursorStandard.CursorType.None )
    {
      if ( baseObject == null )
      {
        throw new BaseArgumentNullException( A.PP.L( 4267 ) ); // CursorBaseObject
      }
      BaseObject newBaseObject = baseObject;
      if ( newBaseObject is BMeshObject )
      {
        if ( tool is ToolPlaceObject )
        {
          double bi = ( tool as ToolPlaceObject ).Angle;
          newBaseObject = (BaseObject) baseObject.Clone();
          if ( !Util.NearZero( bi ) )
          {
            // Rotates about the clone's own origin around world Z, and is skipped for near-zero
            // angles.
            newBaseObject.Rotate( newBaseObject.Transformation.Matrix.Origin , CyMath.Vector3.unitZ , bi, false );
          }
        }
      }
      baseObjects.Add( newBaseObject );
      // Without a reference point, referencePoint keeps its initial value.
      if ( refPoint != null )
      {
        referencePoint.CopyValuesFrom( refPoint );
      }
    }
    /// <summary>
    /// Works like the single-object constructor, applied to each element; the angle is read once
    /// before the loop, and mesh objects are cloned only when the tool is a ToolPlaceObject.
    /// </summary>
    public CursorBaseObject ( Tool tool , BaseObjectCollList baseObjects , Vector3 refPoint )
      : base ( tool , CursorStandard.CursorType.None )
    {
      if ( baseObjects == null )
      {
        throw new BaseArgumentNullException( A.PP.L( 128841 ) ); // CursorBaseObject
      }

      ToolPlaceObject toolPlaceObject = tool as ToolPlaceObject;
      double angle = 0;
      if ( toolPlaceObject != null )
      {
        angle = toolPlaceObject.Angle;
      }
      IIBaseObjectEnumerator enumerator = baseObjects.GetEnumerator();
      BaseObject baseObject;
      while ( enumerator.MoveNext() )
      {
        baseObject = (BaseObject) ( enumerator.Current );
        BaseObject newBaseObject = baseObject;
        if ( toolPlaceObject != null )
        {
          if ( newBaseObject is BMeshObject )
          {
            newBaseObject = (BaseObject) baseObject.Clone();
            if ( !Util.NearZero( angle ) )
            {
              newBaseObject.Rotate( newBaseObject.Transformation.Matrix.Origin , CyMath.Vector3.unitZ , angle, false );
            }
          }
        }

        this.baseObjects.Add( newBaseObject );
      }

      if ( refPoint != null )
      {
        referencePoint.CopyValuesFrom( refPoint );
      }
    }

    /// <summary>
    /// Releases the 3D scene group if Draw3D ever created it.
    /// </summary>
    ~CursorBaseObject ()
    {
      if ( this.visuObject != null )
      {
        Torvolio.CyVisu.Public.SceneManager.DisposeSceneNode( this.visuObject );
      }
    }
    /// <summary>
    /// The group node is built on the first call that finds any scene nodes; later calls only move
    /// it, add it to the view and retry snapping.
    /// </summary>
    public override void Draw3D ( IViewMapGeo viewMap , Vector3 point )
    {
      if ( this.visuObject == null )
      {
        IGroupNode groupNode = Torvolio.CyVisu.Public.SceneManager.CreateGroupNode();
        ViewMan3D viewMan = viewMap.ViewMan as ViewMan3D;

        IIBaseObjectEnumerator enumerator = baseObjects.GetEnumerator();
        BaseObject baseObject;
        while ( enumerator.MoveNext() )
        {
          baseObject = (BaseObject) enumerator.Current;

          ISceneNode sceneNode = null;
          // The view manager's own cursor representation is preferred; only a ViewMan3D can supply
          // it.
          if ( viewMan != null )
          {
            sceneNode = viewMan.GetCursoringObject( baseObject );
          }

          if ( sceneNode != null )
          {
            int i = groupNode.AddChild( sceneNode );
            // Nodes with snap points in their subtree are collected into snapIgnores for the snap
            // test below.
            if ( IsInTree( sceneNode ) )
            {
              if ( snapIgnores == null )
              {
                snapIgnores = new Torvolio.CyVisu.Collections.SceneNodeList();
              }

              int j = snapIgnores.Add( sceneNode );
            }
          }
          else
          {
            // Fallback for constructional elements: the original visualization node goes into
            // snapIgnores, while a clone of it is what the group holds.
            BConstructionalElement bCons = baseObject as BConstructionalElement;
            if ( bCons != null )
            {
              ISceneNode tempNode = bCons.GetVisualizationObject();
              if ( tempNode != null )
              {
                if ( IsInTree( tempNode ) )
                {
                  if ( snapIgnores == null )
                  {
                    snapIgnores = new Torvolio.CyVisu.Collections.SceneNodeList();
                  }
                  snapIgnores.Add( tempNode );
                }

                sceneNode = (ISceneNode) tempNode.Clone();
                int i = groupNode.AddChild( sceneNode );
              }
            }
          }
        }
        // An empty group is disposed and visuObject stays null, so the next call tries again.
        if ( groupNode.ChildCount > 0 )
        {
          this.visuObject = groupNode;
        }
        else
        {
          SceneManager.DisposeSceneNode( groupNode );
        }
      }
      if ( this.visuObject != null )
      {
        ViewMap3D viewMap3D = viewMap as ViewMap3D;
        if ( viewMap3D != null )
        {
          // Places the group so the reference point sits at the cursor: point (10,5,0), reference
          // (2,1,0) and a zero toggle offset give (8,4,0).
          this.visuObject.TransformControl.MoveTo( point - this.referencePoint + this.tool.ToggleOffset );

          viewMap3D.AddVisuObject( this.visuObject );

          // On a snap hit the ghost is shown at snapDir and the tool gets the opposite offset; on
          // a miss both offsets are reset to zero.
          if ( snapIgnores != null )
          {
            if ( viewMap3D.SnapToSnapPoints( this.visuObject , snapIgnores , Application.Settings.Snap.SnapRadius , snapDir ) )
            {
              this.visuObject.HasGhost = true;
              this.visuObject.GhostOffset = snapDir;
              tool.ExternalOffset = -snapDir;
            }
            else
            {
              this.visuObject.HasGhost = false;
              this.visuObject.GhostOffset.SetValues( 0 , 0 , 0 );
              tool.ExternalOffset.SetValues( 0 , 0 , 0 );
            }
          }
        }
      }
    }

    /// <summary>
    /// The outline is drawn first, then the base cursor is drawn at the same point.
    /// </summary>
    public override void Draw ( System.Drawing.Graphics graphics , IViewMapGeo viewMap , Vector3 point )
    {
      DrawLines2D( graphics , viewMap , point );

      base.Draw( graphics , viewMap , point );
    }

    /// <summary>
    /// Only ViewMan2D views get an outline. The line list for a view is built on the first call for
    /// that view and reused afterwards, and the tool angle read here affects only symbols during
    /// that build.
    /// </summary>
    public virtual void DrawLines2D ( System.Drawing.Graphics graphics , IViewMapGeo viewMap , Vector3 point )
    {
      ViewMan2D viewMan = viewMap.ViewMan as ViewMan2D;
      if ( viewMan == null )
      {
        return;
      }

      Line2List lineList = null;

      ToolPlaceObject toolPlaceObject = this.Tool as ToolPlaceObject;
      double angle = 0;
      if ( toolPlaceObject != null )
      {
        angle = toolPlaceObject.Angle;
      }

      if ( !viewManLineMap.ContainsKey( viewMan ) )
      {
        String viewManStr = viewMan.ViewManGuid.ToString();

        Line2List newLineList = new Line2List();
        BaseObject baseObject;
        IIBaseObjectEnumerator enumerator = baseObjects.GetEnumerator();
        while ( enumerator.MoveNext() )
        {
          baseObject = (BaseObject) ( enumerator.Current );
          // Lines come from the view manager first; the mesh and symbol fallbacks run only when it
          // returns none.
          Line2List lines = viewMan.GetCursorLines( baseObject );
          if ( lines == null || lines.Count == 0 )
          {
            if ( baseObject is BMeshObject )
            {
              BMeshObject bMeshObject = baseObject as BMeshObject;
              V2DMeshObject v2DMeshObject = null;
              V2DObjectList v2DObjectList = bMeshObject.Get2DRep( viewMan );
              if ( v2DObjectList != null )
              {
                if ( v2DObjectList.Count > 0 )
                {
                  lines = v2DObjectList.GetLines();

                  // A lone V2DMeshObject in the 2D representation is kept so it can be cached
                  // below.
                  if ( v2DObjectList.Count == 1 && v2DObjectList[0] is V2DMeshObject )
                  {
                    v2DMeshObject = v2DObjectList[0] as V2DMeshObject;
                  }
                }
              }

              // Without a 2D representation, a V2DMeshObject is built from the 3D visualization
              // with the inverse view transform; any exception leaves this object without lines.
              if ( v2DObjectList == null || v2DObjectList.Count == 0 )
              {
                try
                {
                  Matrix4 invTransform = viewMan.Transform.Inverse();
                  v2DMeshObject = new V2DMeshObject( bMeshObject.GetVisualizationObject() , tool.CurrentPoint , invTransform , LineProperties.Default , V2DObjectBehaviorFlags.Visible | V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Snapable , viewMan.RepresentationFlags );
                  lines = v2DMeshObject.GetLines();
                }
                catch
                {
                  lines = null;
                }
              }

              // Cached per view GUID and mesh file name; an existing entry for the same file name
              // is replaced by the newer object.
              if ( this.meshObjectCache != null && v2DMeshObject != null )
              {
                if ( !this.meshObjectCache.ContainsKey( viewManStr ) )
                {
                  StringObjectPair viewManDictPair = new StringObjectPair( viewMan.ViewManGuid.ToString() , new StringObjectDictionary() );
                  int i = this.meshObjectCache.Add( viewManDictPair );
                }

                int idx = this.meshObjectCache.IndexOfKey( viewManStr );
                StringObjectPair viewManPair = this.meshObjectCache[idx];
                StringObjectDictionary meshObjectCacheForViewMan = viewManPair.Value as StringObjectDictionary;
                if ( meshObjectCacheForViewMan != null )
                {
                  if ( !meshObjectCacheForViewMan.ContainsKey( bMeshObject.Filename ) )
                  {
                    StringObjectPair pair = new StringObjectPair( bMeshObject.Filename , v2DMeshObject );
                    int i = meshObjectCacheForViewMan.Add( pair );
                  }
                  else
                  {
                    int index = meshObjectCacheForViewMan.IndexOfKey( bMeshObject.Filename );
                    if ( index >= 0 )
                    {
                      StringObjectPair pair = meshObjectCacheForViewMan[index];
                      pair.Value = v2DMeshObject;
                    }
                  }
                }
              }
            }
            else if ( baseObject is BSymbol )
            {
              // Rotation by the tool angle and the origin shift below are applied to the list
              // returned by Clone.
              V2DObjectList v2DObjectList = ( ( baseObject as BSymbol ).V2DObjects.Clone() ) as V2DObjectList;
              if ( v2DObjectList != null )
              {
                if ( !Util.NearZero( angle ) )
                {
                  Matrix4 rotation = new Matrix4();
                  rotation.InitAxisRotated( new CyMath.Vector3( 0 , 0 , 1 ) , angle );
                  v2DObjectList.Transform( rotation );
                }

                lines = v2DObjectList.GetLines();

                // Lines are shifted by where the world origin falls in view-manager coordinates,
                // and the shift is skipped when that is near zero.
                Vector2 offset = new Vector2( viewMan.WCtoViewManC( new CyMath.Vector3() ) );
                if ( !offset.NearEqual( new Vector2() ) )
                {
                  Matrix4 translation = new Matrix4();
                  translation.InitTranslated( offset.x , offset.y , 0 );
                  lines.Transform( translation );
                }
              }
            }
          }

          if ( lines != null )
          {
            if ( lines.Count > 0 )
            {
              // Outlines above MaxCursorLineCount are reduced to the convex hull of all line
              // endpoints: 5000 lines over a limit of 1000 become one edge per consecutive hull
              // vertex pair, plus a closing edge when the hull is closed.
              if ( lines.Count > Application.Settings.Common.MaxCursorLineCount )
              {
                Vector2List vList = new Vector2List();
                ILine2Enumerator line2Enumerator = lines.GetEnumerator();
                while ( line2Enumerator.MoveNext() )
                {
                  Line2 line = line2Enumerator.Current;
                  vList.Add( line.p1 );
                  vList.Add( line.p2 );
                }
                Poly2 hull = Poly2.ConvexHull( vList );
                lines.Clear();
                for ( int i = 1; i < hull.PointCount; i++ )
                {
                  lines.Add( new Line2( hull.Points[i - 1] , hull.Points[i] ) );
                }
                if ( hull.Closed )
                {
                  int id = lines.Add( new Line2( hull.Points[hull.PointCount - 1] , hull.Points[0] ) );
                }
                newLineList.AddRange( lines );
              }
              else
              {
                newLineList.AddRange( lines );
              }
            }
          }

        }
        // An empty result stores null, so the view is marked built but draws nothing.
        if ( newLineList.Count > 0 )
        {
          lineList = newLineList;
        }
        viewManLineMap.Add( viewMan , lineList );
      }

      // Same placement as in 3D: the reference point ends up at the cursor, shifted by the toggle
      // offset.
      Vector3 pos = point - referencePoint + tool.ToggleOffset;
      lineList = viewManLineMap[viewMan] as Line2List;
      if ( lineList != null )
      {
        DrawViewManLines2D( graphics , viewMap , pos , lineList );
      }
    }

    /// <summary>
    /// Rotations are applied incrementally by deltaAngle, and near-zero changes return at once.
    /// Views are cleared of the cursor first and redrawn at the end, and any exception is logged
    /// rather than thrown.
    /// </summary>
    public void OnAngleChanged ( double angle , double deltaAngle )
    {
      if ( Util.NearZero( deltaAngle ) )
      {
        return;
      }

      try
      {
        tool.Document.UpdateAllViews( ViewUpdateReason.ClearCursor , null );

        if ( this.visuObject != null )
        {
          this.visuObject.TransformControl.RotateZ( deltaAngle );
        }

        bool isMeshObject = false;

        IIBaseObjectEnumerator enumerator = baseObjects.GetEnumerator();
        BaseObject baseObject;
        while ( enumerator.MoveNext() )
        {
          baseObject = (BaseObject) ( enumerator.Current );
          // Only mesh objects are rotated here; symbol outlines turn through their cached lines
          // below.
          if ( baseObject is BMeshObject )
          {
            baseObject.Rotate( baseObject.Transformation.Matrix.Origin , CyMath.Vector3.unitZ , deltaAngle, false );
            isMeshObject = true;
          }
        }

        // Section views are collected and removed after the loop, because removing from the
        // Hashtable while enumerating its keys would invalidate the enumerator.
        List<ViewMan> viewManList2Remove = new List<ViewMan>();

        IEnumerator vmEnumerator = viewManLineMap.Keys.GetEnumerator();
        while ( vmEnumerator.MoveNext() )
        {
          ViewMan viewMan = vmEnumerator.Current as ViewMan;
          if ( viewMan != null )
          {
            // With a mesh involved, section views drop both their outline and their mesh cache, so
            // DrawLines2D rebuilds them from the rotated mesh.
            if ( isMeshObject && viewMan is ViewManSection )
            {
              viewManList2Remove.Add( viewMan );

              if ( this.meshObjectCache != null )
              {
                if ( this.meshObjectCache.ContainsKey( viewMan.ViewManGuid.ToString() ) )
                {
                  int idx = this.meshObjectCache.IndexOfKey( viewMan.ViewManGuid.ToString() );
                  if ( idx >= 0 )
                  {
                    StringObjectPair pair = this.meshObjectCache[idx];
                    this.meshObjectCache.Remove( pair );
                  }
                }
              }
            }
            else
            {
              // Top views keep their cache and rotate the stored mesh objects about Z by the same
              // delta.
              if ( isMeshObject && viewMan is ViewManTopView )
              {
                if ( this.meshObjectCache != null )
                {
                  if ( this.meshObjectCache.ContainsKey( viewMan.ViewManGuid.ToString() ) )
                  {
                    StringObjectDictionary cache = this.meshObjectCache.GetByKey( viewMan.ViewManGuid.ToString() )
                                                         as StringObjectDictionary;
                    if ( cache != null )
                    {
                      IObjectEnumerator v2DEnumerator = cache.Values.GetEnumerator();
                      while ( v2DEnumerator.MoveNext() )
                      {
                        V2DMeshObject v2DMeshObject = v2DEnumerator.Current as V2DMeshObject;
                        if ( v2DMeshObject != null )
                        {
                          Matrix4 invTransform = new Matrix4();
                          invTransform.InitAxisRotated( new CyMath.Vector3( 0 , 0 , 1 ) , deltaAngle );
                          v2DMeshObject.Transform( invTransform );
                        }
                      }
                    }
                  }
                }
              }

              Line2List lineList = viewManLineMap[viewMan] as Line2List;
              if ( lineList != null )
              {
                ViewMan2D viewMan2D = viewMan as ViewMan2D;
                if ( viewMan2D != null )
                {
                  Matrix4 newTrans;
                  // Top views rotate about their own origin; other views rotate about the
                  // view-manager position of the world origin by shifting it to zero, rotating and
                  // shifting back.
                  if ( viewMan is ViewManTopView )
                  {
                    newTrans = new Matrix4();
                    newTrans.InitAxisRotated( new CyMath.Vector3( 0 , 0 , 1 ) , deltaAngle );
                  }
                  else
                  {
                    Matrix4 mat2 = new Matrix4();
                    mat2.InitAxisRotated( new CyMath.Vector3( 0 , 0 , 1 ) , deltaAngle );
                    Vector3 offset = viewMan2D.WCtoViewManC( new Vector3( 0 , 0 , 0 ) );
                    newTrans = new Matrix4();
                    newTrans.PostTranslate( offset.Inverted() );
                    newTrans.PostConcat( mat2 );
                    newTrans.PostTranslate( offset );
                  }

                  lineList.Transform( newTrans );
                }
              }
            }
          }
        }

        if ( viewManList2Remove.Count > 0 )
        {
          for ( int i = viewManList2Remove.Count - 1 ; i >= 0 ; i-- )
          {
            viewManLineMap.Remove( viewManList2Remove[i] );
          }
        }
        viewManList2Remove.Clear();

        tool.Document.UpdateAllViews( ViewUpdateReason.DrawCursor , null );
      }
      catch ( Exception ex )
      {
        Logging.Log( this , A.PP.L( 128812 ) , ex , LoggingType.Error );// Roation error
      }
    }

    public Vector3 ReferencePoint
    {
      get
      {
        return referencePoint;
      }
    }

    public StringObjectDictionary MeshObjectCache
    {
      get
      {
        return this.meshObjectCache;
      }
    }

    /// <summary>
    /// Depth-first search that returns true as soon as the node or any descendant has snap points;
    /// a null node gives false.
    /// </summary>
    private static bool IsInTree ( ISceneNode sceneRoot )
    {
      if ( sceneRoot == null ) { return false; }
      if ( sceneRoot.HasSnapPoints ) { return true; }
      for ( int i = 0 ; i < sceneRoot.ChildCount ; i++ )
      {
        if ( IsInTree( sceneRoot.GetChild( i ) ) )
        {
          return true;
        }
      }
      return false;
    }
  }
}
