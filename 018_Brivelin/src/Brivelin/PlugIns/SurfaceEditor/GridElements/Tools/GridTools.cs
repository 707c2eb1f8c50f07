using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;

namespace Brivelin.PlugIns.SurfaceEditor.GridElements.Tools
{
    /// <summary>
    /// The raster tool's bottom tool: it takes the outline and plane the tools above it hand on.
    /// </summary>
    public class ToolInsertGridElement : Tool
    {
        public ToolInsertGridElement(Document doc, BFoil foil, string undoText)
            : base(doc, foil, undoText, null, ExclusiveMode.Exclusive)
        {
        }
    }

    /// <summary>
    /// The raster tool's polygon input.
    /// </summary>
    public class ToolFacadePolygon : ToolPolygon
    {
        public ToolFacadePolygon(Document doc, BFoil foil, string undoText)
            : base(doc, foil, undoText, null, ExclusiveMode.Nestable, PolyType.Polygon)
        {
            this.CreateDefaultCursor(false);
        }
    }

    /// <summary>
    /// The raster tool's rectangle input.
    /// </summary>
    public class ToolFacadeRectangle : ToolRectangle
    {
        public ToolFacadeRectangle(Document doc, BFoil foil, string undoText, Cursor cursor)
            : base(doc, foil, undoText, cursor, ExclusiveMode.Nestable, 2, RectType.Rectangle)
        {
        }
    }

    /// <summary>
    /// The raster tool's choice of the plane and element it is put on.
    /// </summary>
    public class ToolChoosePlaneAndElement : Tool
    {
        public ToolChoosePlaneAndElement(Document doc, BFoil foil, string undoText)
            : base(doc, foil, undoText, null, ExclusiveMode.Nestable)
        {
        }
    }

    /// <summary>
    /// The tool that edits a field of a raster element.
    /// </summary>
    public class ToolEditGridField : Tool
    {
        public ToolEditGridField(Document doc, BFoil foil)
            : base(doc, foil, string.Empty, null, ExclusiveMode.Exclusive)
        {
        }
    }
}
