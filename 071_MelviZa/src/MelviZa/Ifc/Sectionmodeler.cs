/*
 * Defines the XML-serializable property set for one section element and plain containers for a
 * section's computed output. IfcSectionalProperties carries the dimension values as public fields,
 * together with a guid and position texts, and converts itself to and from XML through
 * XmlSerializationHelper. IfcSectional groups a Results object with 2D lines, axes, an origin and
 * thermal contours, and a BackResults object with a position number, a text and a guid. Both are
 * null until a caller assigns them.
 */
using System;
using System.Xml.Serialization;
using System.Collections.Generic;

using MelviZa.Core;

using CyMath = Torvolio.CyMath;

namespace MelviZa.Ifc {
  /// <summary>
  /// Public fields and the parameterless constructor allow XmlSerializer to round-trip instances
  /// under the root element SectionData.
  /// </summary>
  [XmlRoot("SectionData")]
  public class IfcSectionalProperties {
    public double h1 = 0, h2 = 0, b1 = 0, b2 = 0, t = 0, sh1 = 0, sh2 = 0;
    public Guid guid = Guid.Empty;
    public string posNum = string.Empty;
    public string posInfo = string.Empty;
    /// <summary>
    /// withLayer starts as true, so a deserialized instance that lacks this element keeps true.
    /// </summary>
    public bool withLayer = true;

    public IfcSectionalProperties() { }
    /// <summary>
    /// This overload copies h1 into sh1 and h2 into sh2; use the seven-argument overload to give
    /// them separate values.
    /// </summary>
    public IfcSectionalProperties(double h1, double h2, double b1, double b2, double t) {
      this.h1 = h1;
      this.h2 = h2;
      this.b1 = b1;
      this.b2 = b2;
      this.t = t;
      sh1 = h1;
      sh2 = h2;
    }
    public IfcSectionalProperties(double h1, double h2, double b1, double b2, double t, double sh1, double sh2) {
      this.h1 = h1;
      this.h2 = h2;
      this.b1 = b1;
      this.b2 = b2;
      this.t = t;
      this.sh1 = sh1;
      this.sh2 = sh2;
    }

    public string GetXmlString() {
      return(XmlSerializationHelper.Serialize(this));
    }

    /// <summary>
    /// Returns null when the deserialized object is not an IfcSectionalProperties.
    /// </summary>
    public static IfcSectionalProperties FromXmlString(string xml) {
      return(XmlSerializationHelper.Deserialize(xml, typeof(IfcSectionalProperties)) as IfcSectionalProperties);
    }
  }

  public class IfcSectional {
    /// <summary>
    /// Pairs a list of 2D polygons with one thermal material; Tag holds any caller data.
    /// </summary>
    public class PsiThermContour {
      object tag = null;
      List<CyMath.Geo2D.Poly2> polys;
      IfcThermalMaterial  material;


      public PsiThermContour() { }

      public object Tag {
        get { return (tag); }
        set { tag = value; }
      }

      public List<CyMath.Geo2D.Poly2> PolyList {
        get { return (polys); }
        set { polys = value; }
      }

      public IfcThermalMaterial Material {
        get { return (material); }
        set { material = value; }
      }
    }

    /// <summary>
    /// Every list starts as null and is never created here, so readers must check for null.
    /// </summary>
    public class Results {
      List<CyMath.Geo2D.Line2> lines, zaxis, yaxis;
      CyMath.Vector2 origin;
      List<PsiThermContour> psicontours;

      public Results() { }

      public List<CyMath.Geo2D.Line2> Lines {
        get { return (lines); }
        set { lines = value; }
      }

      public CyMath.Vector2 Origin {
        get { return (origin); }
        set { origin = value; }
      }

      public List<CyMath.Geo2D.Line2> ZAxis {
        get { return (zaxis); }
        set { zaxis = value; }
      }

      public List<CyMath.Geo2D.Line2> YAxis {
        get { return (yaxis); }
        set { yaxis = value; }
      }

      public List<PsiThermContour> Contours {
        get { return (psicontours); }
        set { psicontours = value; }
      }
    }

    public class BackResults {
      string posnum = null;
      string postxt = null;
      Guid guid;

      public BackResults() { }

      public string PosNum {
        get { return (posnum); }
        set { posnum = value; }
      }
      public string PosTxt {
        get { return (postxt); }
        set { postxt = value; }
      }
      public Guid GuidId {
        get { return (guid); }
        set { guid = value; }
      }
    }

    Results results;
    BackResults backresults;

    /// <summary>
    /// Both result objects start as null until a caller fills them.
    /// </summary>
    public IfcSectional() {
      TheResults = null;
      TheBackResults = null;
    }

    public Results TheResults {
      get { return (results); }
      set { results = value; }
    }

    public BackResults TheBackResults {
      get { return (backresults); }
      set { backresults = value; }
    }
  }
}
