/*
 * Describes thermal materials and a list of them that is stored as XML in an entity's custom data.
 * Each material carries the values used to match IFC imports (name, element keyword, element type,
 * thickness), a lambda value and a colour. The colour is kept as an ARGB integer so it can be
 * serialized. The list finds the entry that matches imported data and converts itself to and from
 * XML through XmlSerializationHelper.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Xml.Serialization;
using A;
using MelviZa.Core;

namespace MelviZa.Ifc
{
    /// <summary>
    /// Wärmedämmstoffe
    /// </summary>
    [XmlRoot("IfcThermalMaterial")]
    public class IfcThermalMaterial
    {
        private string key;

        /// <summary>
        /// Der Material Bezeichner
        /// </summary>
        private string name;

        private string elementKeyWord;

        private string elementType;

        /// <summary>
        /// Die Dicke des Materials
        /// </summary>
        private double thickness;

        private string c1MaterialName;

        /// <summary>
        /// Die Wärmeleitzahl
        /// </summary>
        private double lambda;

        /// <summary>
        /// Backing value for HeatColor; this int, not the Color, is what gets serialized, since
        /// HeatColor is marked XmlIgnore.
        /// </summary>
        private int heatColorInt32;

        public string Key
        {
            get { return key; }
            set { key = value; }
        }

        public string Name
        {
            get { return name; }
            set { name = value; }
        }

        public string ElementKeyWord
        {
            get { return elementKeyWord; }
            set { elementKeyWord = value; }
        }

        public string ElementType
        {
            get { return elementType; }
            set { elementType = value; }
        }

        public double Thickness
        {
            get { return thickness; }
            set { thickness = value; }
        }

        public string C1MaterialName
        {
            get { return c1MaterialName; }
            set { c1MaterialName = value; }
        }

        public double Lambda
        {
            get { return lambda; }
            set { lambda = value; }
        }

        [XmlIgnore()]
        public Color HeatColor
        {
            get
            {
                // The alpha channel sits in the top byte; for example, Color.Gray is stored as
                // -8355712 (0xFF808080) and reads back as opaque gray.
                return Color.FromArgb(HeatColorInt32);
            }
            set
            {
                HeatColorInt32 = value.ToArgb();
            }
        }

        public int HeatColorInt32
        {
            get { return heatColorInt32; }
            set { heatColorInt32 = value; }
        }

        /// <summary>
        /// Defaults are thickness 0, lambda 2.3 and a gray colour; the string values are taken from
        /// FX.L.
        /// </summary>
        public IfcThermalMaterial()
        {
            Key = FX.L(185);
            Name = FX.L(188);
            ElementKeyWord = FX.L(207);
            ElementType = FX.L(226);
            Thickness = 0.0;
            C1MaterialName = FX.L(245);
            Lambda = 2.3;
            HeatColor = Color.Gray;
        }

        /// <summary>
        /// Compares Name, ElementKeyWord and ElementType ignoring case, and Thickness within
        /// 0.0001; Key, C1MaterialName, Lambda and colour are not compared. Two null strings
        /// compare equal. For example, thicknesses 0.2 and 0.20005 match, while 0.2 and 0.2002 do
        /// not.
        /// </summary>
        public bool CompareDataIfcImport(IfcThermalMaterial p)
        {
            if (string.Compare(Name, p.Name, true) != 0)
            {
                return false;
            }
            if (string.Compare(ElementKeyWord, p.ElementKeyWord, true) != 0)
            {
                return false;
            }
            if (string.Compare(ElementType, p.ElementType, true) != 0)
            {
                return false;
            }
            if (Math.Abs(Thickness - p.Thickness) > 0.0001)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// MemberwiseClone makes a shallow copy; every field is a string or a value type, so the
        /// copy shares only immutable strings.
        /// </summary>
        public object Clone()
        {
            return this.MemberwiseClone();
        }
    }

    /// <summary>
    /// Liste der Materialien zur Wärmedämmung
    /// </summary>
    [XmlRoot("IfcThermalMaterialList")]
    public class IfcThermalMaterialList : List<IfcThermalMaterial>
    {
        private object parentEntity;

        /// <summary>
        /// Set by IfcModel.FindGlobalThermalMaterialsTable to the entity whose data held this list.
        /// </summary>
        public object PatentEntity
        {
            get { return parentEntity; }
            set { parentEntity = value; }
        }

        /// <summary>
        /// Returns the first entry in list order that CompareDataIfcImport judges equal to m, or
        /// null.
        /// </summary>
        public IfcThermalMaterial FindItemSameIfcData(IfcThermalMaterial m)
        {
            foreach (IfcThermalMaterial o in this)
            {
                if (o.CompareDataIfcImport(m))
                {
                    return o;
                }
            }
            return null;
        }

        public string GetXmlString()
        {
            return XmlSerializationHelper.Serialize(this);
        }

        public static IfcThermalMaterialList FromXmlString(string xml)
        {
            // Null when the deserialized object is not an IfcThermalMaterialList, because of the
            // as cast; exceptions from the helper are not caught here.
            return XmlSerializationHelper.Deserialize(xml, typeof(IfcThermalMaterialList)) as IfcThermalMaterialList;
        }
    }
}
