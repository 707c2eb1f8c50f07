using System;
using System.Collections.Generic;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;

namespace Brivelin.PlugIns.SurfaceEditor.GridElements.Grid
{
    /// <summary>
    /// A raster (grid) element on a surface: the grid element of the core with its rows and columns
    /// of fields. The plug-in registers it and its row and column elements as object types; the
    /// members it calls are these.
    /// </summary>
    [Serializable]
    public class SurfaceGridElement : BaseGridElement
    {
        public SurfaceGridElement(Document doc, Poly3ExList contours, BasePropertiesCollList propsList, List<Guid> parentGuids, Plane plane)
            : base(doc, contours, propsList, parentGuids, plane)
        {
        }

        public SurfaceGridElement(SurfaceGridElement source)
            : base(source)
        {
        }
    }

    /// <summary>
    /// A row of a surface raster element (a marker or a horizontal profile).
    /// </summary>
    [Serializable]
    public class SurfaceGridRowElement : BaseGridRowElement
    {
        public SurfaceGridRowElement(SurfaceGridRowElement source)
            : base(source)
        {
        }
    }

    /// <summary>
    /// A column of a surface raster element (a marker or a vertical profile).
    /// </summary>
    [Serializable]
    public class SurfaceGridColumnElement : BaseGridColumnElement
    {
        public SurfaceGridColumnElement(SurfaceGridColumnElement source)
            : base(source)
        {
        }
    }

    /// <summary>
    /// The properties of a surface raster element: the grid properties of the core.
    /// </summary>
    [Serializable]
    public class SurfaceGridElementProperties : BaseGridProperties
    {
        public SurfaceGridElementProperties(Type type, int subType)
            : base(type, subType)
        {
        }

        public SurfaceGridElementProperties(SurfaceGridElementProperties source)
            : base(source)
        {
        }

        public override object Clone()
        {
            return new SurfaceGridElementProperties(this);
        }
    }

    /// <summary>
    /// The properties of a raster element's rows.
    /// </summary>
    [Serializable]
    public class FacadeRowElementProperties : BaseGridRowElementProperties
    {
        public FacadeRowElementProperties()
            : base(typeof(SurfaceGridRowElement), 0)
        {
        }

        public FacadeRowElementProperties(FacadeRowElementProperties source)
            : base(source)
        {
        }

        public override object Clone()
        {
            return new FacadeRowElementProperties(this);
        }
    }

    /// <summary>
    /// The properties of a raster element's columns.
    /// </summary>
    [Serializable]
    public class SurfaceGridColumnElementProperties : BaseGridColumnElementProperties
    {
        public SurfaceGridColumnElementProperties()
            : base(typeof(SurfaceGridColumnElement), 0)
        {
        }

        public SurfaceGridColumnElementProperties(SurfaceGridColumnElementProperties source)
            : base(source)
        {
        }

        public override object Clone()
        {
            return new SurfaceGridColumnElementProperties(this);
        }
    }
}
