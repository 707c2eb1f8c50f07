// ---------------------------------------------------------------------
// Public interface to render
// ---------------------------------------------------------------------

namespace Torvolio.CyVisu.Public
{
  using System;
  using System.Runtime.InteropServices;
  using System.Drawing;

  using Torvolio.CyMath;
  using Torvolio.CyMath.Geo2D;
  using Torvolio.CyVisu.Collections;

  // @interface IRenderer
  public interface IRenderer
  {

    /// <summary>
    /// Screen renderer contract: drawing, picking and snapping, view navigation and cache control.
    /// </summary>
    string Name
    {
      get;				// @fn string Name { get; set; }
      set;
    }

    Guid GUID
    {
      get;				// @fn Guid GUID { get; set; }
      set;
    }

    IRendererFactory Factory
    {
      get;
    }

    int Width
    {
      get;				// @fn int Width { get; }
    }

    int Height
    {
      get;				// @fn int Height { get; }
    }

    /// <summary>
    /// Handle given to GotWindow; LostWindow releases it.
    /// </summary>
    IntPtr Window
    {
      get;
    }

    DisplayMode DisplayMode
    {
      get;
      set;				// @fn DisplayMode DisplayMode { get; set; }
    }

    BackgroundMode BackgroundMode
    {
      get;
      set;				// @fn BackgroundMode BackgroundMode { get; set; }
    }

    Color4 BackgroundColor
    {
      get;
      set;				// @fn Color4 BackgroundColor { get; set; }
    }

    ITexture BackgroundImage
    {
      get;
      set;				// @fn ITexture BackgroundImage { get; set; }
    }

    /// <summary>
    /// Position of the background image.
    /// </summary>
    int ImageOffsetX
    {
      get;
      set;				// @fn int ImageOffsetX { get; set; }
    }

    int ImageOffsetY
    {
      get;
      set;				// @fn int ImageOffsetY { get; set; }
    }

    /// <summary>
    /// The four colors of the GradientColors background, from top to bottom.
    /// </summary>
    Color4 TopColor
    {
      get;
      set;				// @fn Color4 TopColor { get; set; }
    }

    Color4 HighColor
    {
      get;
      set;				// @fn Color4 HighColor { get; set; }
    }

    Color4 LowColor
    {
      get;
      set;				// @fn Color4 LowColor { get; set; }
    }

    Color4 BottomColor
    {
      get;
      set;				// @fn Color4 BottomColor { get; set; }
    }

    /// <summary>
    /// When set, lines are drawn in FixedLineColor.
    /// </summary>
    bool FixedLines
    {
      get;				// @fn bool FixedLines { get; set; }
      set;
    }

    Color4 FixedLineColor
    {
      get;				// @fn Color4 FixedLineColor { get; set; }
      set;
    }

    bool SnapPointsVisible
    {
      get;				// @fn bool SnapPointsVisible { get; set; }
      set;
    }

    int SnapPointRadius
    {
      get;				// @fn int SnapPointRadius { get; set; }
      set;
    }

    Color4 SnapPointColor
    {
      get;				// @fn Color4 SnapPointColor { get; set; }
      set;
    }

    double SnapPointTransparency
    {
      get;				// @fn double SnapPointTransparency { get; set; }
      set;
    }

    Color4 SnapPointHiliteColor
    {
      get;				// @fn Color4 SnapPointHiliteColor { get; set; }
      set;
    }

    /// <summary>
    /// Snap point drawn in SnapPointHiliteColor.
    /// </summary>
    Vector3 HilitedSnapPoint
    {
      get;				// @fn Vector3 HilitedSnapPoint { get; set; }
      set;
    }

    bool ShowMeasurements		{ get; set; }
					// @fn bool ShowMeasurements { get; set; }

    SelectionMode SelectionMethod	{ get; set; }
					// @fn SelectionMode SelectionMethod { get; set; }

    bool ShowFaceNormals		{ get; set; }
					// @fn bool ShowFaceNormals { get; set; }

    bool ShowVertexNormals		{ get; set; }
					// @fn bool ShowVertexNormals { get; set; }

    void GotWindow(IntPtr hWnd);	// @fn void GotWindow(IntPtr hWnd);

    void LostWindow();			// @fn void LostWindow();

    /// <summary>
    /// Must be called when the window size changes, so picking and WCtoDC use the right Width and
    /// Height.
    /// </summary>
    void Resize(int width, int height);	// @fn void Resize(int width, int height);

    void Render(ISceneGraph theScene, ICameraNode theCamera);
					// @fn void Render(ISceneGraph theScene, ICameraNode theCamera);

    Bitmap RenderToImage(ISceneGraph theScene, ICameraNode theCamera,
                         int imageWidth, int imageHeight);
					// @fn Bitmap RenderToImage(ISceneGraph theScene, ICameraNode theCamera, int imageWidth, int imageHeight);

    void PushTransform();		// @fn void PushTransform();

    void SetTransform(Transform3D trans);
					// @fn void SetTransform(Transform3D trans);

    void PopTransform();		// @fn void PopTransform();

    /// <summary>
    /// Called by a scene node to draw itself; CullMe tells first whether it can be left out.
    /// </summary>
    void RenderMe(ISceneNode node);	// @fn void RenderMe(ISceneNode node);

    bool CullMe(ISceneNode node);	// @fn bool CullMe(ISceneNode node);

    /// <summary>
    /// Must be called when a texture is deleted or changed so the renderer drops its copy of it.
    /// </summary>
    void TextureDeleted(ITexture theTexture);
					// @fn void TextureDeleted(ITexture theTexture);

    void TextureChanged(ITexture theTexture);
					// @fn void TextureChanged(ITexture theTexture);

    void ShowAll(ISceneGraph theScene, ICameraNode theCamera);
					// @fn void ShowAll(ISceneGraph theScene, ICameraNode theCamera);

    Ray GetRay(double x, double y, ICameraNode theCamera);
					// @fn Ray GetRay(double x, double y, ICameraNode theCamera);

    bool PickObject(double x, double y, ISceneGraph theScene, ICameraNode theCamera,
                    ref ISceneNode node, Vector3 pos, SnapFlags snapsOn, 
                    double pickRadius);
					// @fn bool PickObject(double x, double y, ISceneGraph theScene, ICameraNode theCamera,
					//		       ref ISceneNode node, Vector3 pos, SnapFlags snapsOn,
					//		       double pickRadius);

    bool PickObject(double x, double y, ISceneNode ignoreNode, ISceneGraph theScene, 
                    ICameraNode theCamera, ref ISceneNode node, Vector3 pos, 
                    SnapFlags snapsOn, double pickRadius);
					// @fn bool PickObject(double x, double y, ISceneNode ignoreNode, ISceneGraph theScene, ICameraNode theCamera,
					//		       ref ISceneNode node, Vector3 pos, SnapFlags snapsOn, double pickRadius)

    bool PickObject(Vector2 pixelPos, Ray r, ISceneNode ignoreNode, ISceneGraph theScene, 
                    ICameraNode theCamera, ref ISceneNode node, Vector3 pos, 
                    SnapFlags snapsOn, double pickRadius);
					// @fn bool PickObject(Vector2 pixelPos, Ray r, ISceneNode ignoreNode, ISceneGraph theScene, ICameraNode theCamera, ref ISceneNode node, Vector3 pos, SnapFlags snapsOn, double pickRadius);

    bool SnapCursor(double x, double y, ISceneGraph theScene, ICameraNode theCamera, 
                    ISceneNode ignoreNode, SnapFlags snapsOn, double pickRadius,
					out SnapResult result);
					// @fn bool SnapCursor(double x, double y, ISceneGraph theScene, ICameraNode theCamera, ISceneNode ignoreNode, SnapFlags snapsOn, double pickRadius, out SnapResult result);

    bool SnapCursor(double x, double y, ISceneGraph theScene, ICameraNode theCamera, 
                    ISceneNodeList ignoreNodes,
                    SnapFlags snapsOn, double pickRadius,
					out SnapResult result);
					// @fn bool SnapCursor(double x, double y, ISceneGraph theScene, ICameraNode theCamera, ISceneNodeList ignoreNodes, SnapFlags snapsOn, double pickRadius, out SnapResult result);

    void PanBy(int dx, int dy, ISceneGraph theScene, ICameraNode theCamera);
					// @fn void PanBy(int dx, int dy, ISceneGraph theScene, ICameraNode theCamera);

    void Pan(Point from, Point to, ISceneGraph theScene, ICameraNode theCamera);
					// @fn void Pan(Point from, Point to, ISceneGraph theScene,ICameraNode theCamera);

    void ZoomFactor(double factor, ISceneGraph theScene, ICameraNode theCamera);
					// @fn void ZoomFactor(double factor, ISceneGraph theScene,ICameraNode theCamera);

    void ZoomRect(BBox2 zoomBox, ISceneGraph theScene, ICameraNode theCamera);
					// @fn void ZoomRect(BBox2 zoomBox, ISceneGraph theScene,ICameraNode theCamera);

    bool SnapObjects(double SnapRadius, ISceneNodeList SnapSources, ISceneNodeList SnapTargets, 
                     Vector3 MoveDir);
					// @fn bool SnapObjects(double SnapRadius, ISceneNodeList SnapSources, ISceneNodeList SnapTargets,Vector3 MoveDir);

    bool SnapToSnapPoints(ISceneNode sourceNode, ISceneNodeList ignoreNodes, 
                          int snapRadius, Vector3 snapDir, 
                          ISceneGraph theScene, ICameraNode theCamera);
					// @fn bool SnapToSnapPoints(ISceneNode sourceNode, ISceneNodeList ignoreNodes, int snapRadius, Vector3 snapDir, ISceneGraph theScene, ICameraNode theCamera);

    Vector2 WCtoDC(Vector3 worldPoint);
					// @fn Vector2 WCtoDC(Vector3 worldPoint);

    Vector3 WCtoDC3(Vector3 worldPoint);
					// @fn Vector3 WCtoDC3(Vector3 worldPoint);

    Vector3 DCtoWC3(Vector3 devicePoint);
					// @fn Vector3 DCtoWC3(Vector3 devicePoint);

    void InvalidateTextureCache();	// @fn void InvalidateTextureCache();

    /// <summary>
    /// Must be called after scene contents change outside the Object calls below, so stale cached
    /// meshes are not drawn.
    /// </summary>
    void InvalidateObjectCache();	// @fn void InvalidateObjectCache();

    /// <summary>
    /// Tells the renderer which meshes were added, removed or moved, so only those cache entries
    /// change.
    /// </summary>
    void ObjectRemovedFromSceneGraph(IDisplayListList nodes);
					// @fn void ObjectRemovedFromSceneGraph(IDisplayListList nodes);

    void ObjectAddedToSceneGraph(IDisplayListList nodes);
					// @fn void ObjectAddedToSceneGraph(IDisplayListList nodes);

    void ObjectTransformed(IDisplayListList nodes);
					// @fn void ObjectTransformed(IDisplayListList nodes);

    void CopyBackgroundSettingsFrom(IRenderer source);
					// @fn void CopyBackgroundSettingsFrom(IRenderer source);

    void RenderText(ISceneNode sceneNode);
					// @fn void RenderText(ISceneNode sceneNode);

  }

}
