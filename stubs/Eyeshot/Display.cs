// Stand-in for Eyeshot's viewport display settings (devDept.Eyeshot.Control, devDept.Graphics): tool bars and their
// buttons, progress bar, legend, histogram, origin symbol, coordinate system icon, view cube, background, mouse
// controllers, rendered display mode and the viewport camera. There is no renderer, so nothing is drawn: each setting
// is constructed as the callers build it and is kept by nothing.
using System.Drawing;
using devDept.Geometry;
using devDept.Graphics;

namespace devDept.Geometry
{
    public class Quaternion
    {
        public Quaternion(double x, double y, double z, double w) { X = x; Y = y; Z = z; W = w; }
        public double X, Y, Z, W;
    }
}

namespace devDept.Graphics
{
    public enum projectionType { Perspective, Orthographic }

    public partial class Camera
    {
        public enum perspectiveFitType { Quick, Accurate, Spherical }
        public enum navigationType { Examine, Walk, Fly }

        /// <summary>
        /// All arguments are ignored in this stub, so the camera keeps none of the target,
        /// distance, rotation, projection or zoom it is given; Eyeshot's Camera takes these
        /// settings from them.
        /// </summary>
        public Camera(Point3D target, double distance, Quaternion rotation, projectionType projection, double fieldOfView, double zoomFactor, bool focusedOnTarget, double nearPlaneDistanceFactor)
            : this()
        {
        }
    }
}

namespace devDept.Eyeshot.Control
{
    public enum edgeColorMethodType { SingleColor, EntityColor, EntityColorDarker }
    public enum silhouettesDrawingType { Never, LastFrame, Always }
    public enum shadowType { None, Realistic }
    public enum realisticShadowQualityType { Low, Medium, High }
    public enum backgroundStyleType { Solid, LinearGradient, CubicGradient, Image }
    public enum colorThemeType { Auto, Light, Dark }
    public enum originSymbolStyleType { Ball, CoordinateSystem }
    public enum mouseButtonsZPR { None, Left, Middle, Right }
    public enum modifierKeys { None, Shift, Ctrl, Alt }
    public enum rotationType { Trackball, Turntable }
    public enum rotationCenterType { CursorLocation, ViewportCenter, Point }
    public enum zoomStyleType { AtCursorLocation, ViewportCenter }
    public enum coordinateSystemPositionType { TopLeft, TopRight, BottomLeft, BottomRight }
    public enum displayType { Wireframe, Shaded, Rendered, Flat, HiddenLines }
    public enum viewType { Top, Bottom, Front, Rear, Left, Right, Isometric, Dimetric, Trimetric }

    public class ToolBarButton
    {
        public enum styleType { PushButton, ToggleButton, Separator }

        public ToolBarButton(string name, styleType style, bool visible, bool enabled) { }
    }

    public class CancelToolBarButton : ToolBarButton
    {
        public CancelToolBarButton(string name, styleType style, bool visible, bool enabled) : base(name, style, visible, enabled) { }
    }

    public class MagnifyingGlassToolBarButton : ToolBarButton
    {
        public MagnifyingGlassToolBarButton(string name, styleType style, bool visible, bool enabled) : base(name, style, visible, enabled) { }
    }

    public class ZoomWindowToolBarButton : ToolBarButton
    {
        public ZoomWindowToolBarButton(string name, styleType style, bool visible, bool enabled) : base(name, style, visible, enabled) { }
    }

    public class ZoomToolBarButton : ToolBarButton
    {
        public ZoomToolBarButton(string name, styleType style, bool visible, bool enabled) : base(name, style, visible, enabled) { }
    }

    public class PanToolBarButton : ToolBarButton
    {
        public PanToolBarButton(string name, styleType style, bool visible, bool enabled) : base(name, style, visible, enabled) { }
    }

    public class ZoomFitToolBarButton : ToolBarButton
    {
        public ZoomFitToolBarButton(string name, styleType style, bool visible, bool enabled) : base(name, style, visible, enabled) { }
    }

    public class ToolBar
    {
        public enum positionType { HorizontalTopCenter, HorizontalTopLeft, HorizontalTopRight, VerticalMiddleLeft, VerticalMiddleRight }

        public ToolBar(positionType position, bool visible, ToolBarButton[] buttons) { }
    }

    public class ProgressBar
    {
        public enum styleType { Linear, Circular }

        public ProgressBar(styleType style, int value, string text, Color textColor, Color backColor, Color progressColor, double lineWidth, bool visible, CancelToolBarButton cancelButton, bool lockUserInterface, double size, double position, bool showProgress) { }
    }

    public class DisplayModeSettingsRendered
    {
        public DisplayModeSettingsRendered(bool showEdges, edgeColorMethodType edgeColorMethod, Color edgeColor, float edgeThickness, float silhouettesThickness, silhouettesDrawingType silhouettesDrawing, bool planarReflections, shadowType shadowMode, object environmentTexture, bool reflections, bool smoothSilhouettes, float shadowFadingFactor, realisticShadowQualityType shadowQuality) { }
    }

    public class BackgroundSettings
    {
        public BackgroundSettings(backgroundStyleType style, Color topColor, Color intermediateColor, Color bottomColor, double intermediateColorPosition, Image image, colorThemeType theme, double fraction) { }
    }

    public class Legend
    {
        public Legend(double min, double max, string title, string subtitle, Point position, Size itemSize, bool visible, bool invertTitle, bool isSlave, string formatString, Color backColor, Color textColor, Color titleColor, Font textFont, Font titleFont, Color[] colorTable, bool isHorizontal, bool reverseOrder) { }
    }

    public class Histogram
    {
        public Histogram(int barCount, int width, string title, Color barColor, Color backColor, Color textColor, Color selectedColor, Color selectedBackColor, bool visible, bool showText, bool isSlave, string formatString) { }
    }

    public class OriginSymbol
    {
        public OriginSymbol(int size, originSymbolStyleType style, Font font, Color centerColor, Color xColor, Color yColor, Color zColor, Color xAxisColor, Color yAxisColor, Color zAxisColor, string originLabel, string xLabel, string yLabel, string zLabel, bool visible, object material, bool lighting) { }
    }

    public class MouseButton
    {
        public MouseButton(mouseButtonsZPR button, modifierKeys modifier) { }
    }

    public class RotateSettings
    {
        public RotateSettings(MouseButton button, double stepFactor, bool rotationMode, double sensitivity, rotationType type, rotationCenterType center, Point3D centerPoint, bool showCenter) { }
    }

    public class ZoomSettings
    {
        public ZoomSettings(MouseButton button, int stepFactor, bool enabled, zoomStyleType style, bool invert, double sensitivity, Color windowColor, Camera.perspectiveFitType fit, bool animate, int animationSteps, bool keepCenter) { }
    }

    public class PanSettings
    {
        public PanSettings(MouseButton button, int stepFactor, bool enabled) { }
    }

    public class NavigationSettings
    {
        public NavigationSettings(Camera.navigationType mode, MouseButton button, Point3D min, Point3D max, double speed, double rotationSpeed, double acceleration) { }
    }

    public class CoordinateSystemIcon
    {
        public CoordinateSystemIcon(Font font, Color centerColor, Color xColor, Color yColor, Color zColor, Color labelColor, Color lineColor, Color arrowColor, string originLabel, string xLabel, string yLabel, string zLabel, bool visible, coordinateSystemPositionType position, int size, object material, bool lighting) { }
    }

    public class ViewCubeIcon
    {
        public ViewCubeIcon(coordinateSystemPositionType position, bool visible, Color highlightColor, bool showRing, string frontLabel, string backLabel, string leftLabel, string rightLabel, string topLabel, string bottomLabel,
            Color frontColor, Color backColor, Color leftColor, Color rightColor, Color topColor, Color bottomColor, char southLabel, char northLabel, char westLabel, char eastLabel,
            bool showCompass, object ringColor, Color textColor, Color edgeColor, int size, bool showRoll, bool showAxes,
            Image frontImage, Image backImage, Image leftImage, Image rightImage, Image topImage, Image bottomImage, bool lighting, Quaternion rotation, bool showViewCube) { }
    }

    /// <summary>
    /// This stub Grid has no members, unlike Eyeshot's Grid, which carries the viewport grid's
    /// settings.
    /// </summary>
    public class Grid
    {
    }
}
