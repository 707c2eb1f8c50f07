/*
 * Turns a window, a window construction or a bare wall opening into quantity values and detail
 * lines, then exports those values as one row. GetQuantities fills the shared length, height,
 * depth, area, volume and description fields, and CreateElementInfo only reads them, so it must be
 * called after GetQuantities for the same element.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using Torvolio.PlugIns.QuantitySurvey.Resources;
using System;
using System.Collections.Generic;
using ResourceHelper = Torvolio.PlugIns.QuantitySurvey.ResourceHelper;

namespace Foundation
{
    internal class WindowQuantityElement : QuantityElement, IQuantityNode
    {
        #region variables

        /// <summary>
        /// Holds the item description of the last window or window construction read, or empty for
        /// a bare opening; it becomes the second entry of the exported row.
        /// </summary>
        private string WindowTypeName = string.Empty; 

        #endregion

        #region constructors

        /// <summary>
        /// The caller passes the element type this instance measures; the displayed name is always
        /// the singular window text.
        /// </summary>
        public WindowQuantityElement(Type type)
          : base (type, typeof(BStory))
        {
            name = Torvolio.CaltaRa.ResourceHelper.GetString("strWindowSingular");
        }

        #endregion

        #region methods

        //bei der abgeleiteten Klasse müssen entsprechenee Attribute (Property) um die entsprechenen
        //Bauteile zu Benennen übersteuert werden 
        public override string  LengthExpression               { get { return Strings.strWidth;           } }
        public override string  DepthExpression                { get { return ResourceHelper.GetString("strDepth");         } }

        #region Quantities of Elements
        public override void GetQuantities(IBaseObject element)
        {
            // If the element is none of the handled types, nothing is assigned and the fields keep
            // the values from the previous call.
            BaseWindow window = element as BaseWindow;
            if (window != null)
            {
                WindowTypeName = window.ItemDescription;
                length = window.Width;
                height = window.Height;
                depth = window.Depth;
                area = window.GetArea();
                volume = window.GetVolume();
            }

            BaseWindowConstruction windowConstr = element as BaseWindowConstruction;
            if (windowConstr != null)
            {
                WindowTypeName = windowConstr.ItemDescription;
                length = windowConstr.Width;
                height = windowConstr.Height;
                depth = windowConstr.Depth;
                area = windowConstr.GetArea();
                volume = windowConstr.GetVolume();
            }

            // This runs after the window checks, so the identifier shows the window description if
            // one was already set. Otherwise it shows an empty name. The values here
            // are the raw opening size, passed as text.
            BaseOpening op = element as BaseOpening;
            if (op != null)
            {
                // The opening's own width, height and depth are read even for windows, so the
                // detail lines show the opening size while the stored quantities may come from the
                // window.
                double openingWidth = op.OpeningWidth;
                double openingHeight = op.OpeningHeight;
                double openingDepth = op.Depth;
                double openingArea = (op.OpeningHeight * op.OpeningWidth);

                // Only a bare opening takes its quantities from the opening size; e.g. 1.2 wide,
                // 1.5 high and 0.3 deep gives area 1.8 and volume 0.54.
                if (window == null && windowConstr == null)
                {
                    WindowTypeName = string.Empty;
                    length = openingWidth;
                    height = openingHeight;
                    depth = openingDepth;
                    area = openingArea;
                    volume = openingArea * openingDepth;
                }

                AppendElementInfo(ResourceHelper.GetString("strIdentifier"), WindowTypeName);
                AppendElementInfo(ResourceHelper.GetString("strWidth"), openingWidth.ToString(), UnitType.Length);
                AppendElementInfo(ResourceHelper.GetString("strHeight"), openingHeight.ToString(), UnitType.Length);
                AppendElementInfo(ResourceHelper.GetString("strDepth"), openingDepth.ToString(), UnitType.Length);
                AppendElementInfo(ResourceHelper.GetString("strArea"), openingArea.ToString(), UnitType.Area);
            }
        }
        #endregion

        /// <summary>
        /// Emits seven entries in fixed order: type name, description, then length, height, depth,
        /// area and volume, each formatted with its unit.
        /// </summary>
        public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
        {
            AnyBaseInformation detInf = new AnyBaseInformation();
            detInf.FeatureList.Add(Type.Name);
            detInf.FeatureList.Add(WindowTypeName);
            detInf.FeatureList.Add(CreateUnitFromValue(length, UnitType.Length, AddUnit));
            detInf.FeatureList.Add(CreateUnitFromValue(height, UnitType.Length, AddUnit));
            detInf.FeatureList.Add(CreateUnitFromValue(depth, UnitType.Length, AddUnit));
            detInf.FeatureList.Add(CreateUnitFromValue(area, UnitType.Area, AddUnit));
            detInf.FeatureList.Add(CreateUnitFromValue(volume, UnitType.Volume, AddUnit));
            detInfList.Add(detInf);
        }

        #endregion
    }
}
