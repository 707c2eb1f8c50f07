/*
 * Computes quantity-survey figures for a single foundation element and stores them as rows of text
 * features. GetQuantities must run first. It reads the foundation's contour, openings, thickness
 * and layers, then stores area, height, volume, a label string, per-layer features and the volume
 * formula in instance state. CreateElementInfo then reads that stored state to add one row to a
 * caller's list, with GetName supplying the type name used in the label.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
using BStory = Torvolio.CaltaRa.Model.BStory;
using ResourceHelper = Torvolio.PlugIns.QuantitySurvey.ResourceHelper;

namespace Foundation
{
    internal class FoundationQuantity : QuantityElement, IQuantityNode
    {
        /// <summary>
        /// Flat feature list filled by GetQuantities with five entries per layer. CreateElementInfo
        /// appends it after the element's own totals.
        /// </summary>
        internal AnyBaseInformation ElementInformation = new AnyBaseInformation();
        private IAECMaterial _foundationMaterial;
        private string _foundationName;
        private string _layerInformationString;
        /// <summary>
        /// Holds the current layer's Width, used as that layer's thickness for its volume and
        /// formula text.
        /// </summary>
        private double _foundationSpeed;
        private double _foundationVolume;
        private string _informationString;

        public FoundationQuantity()
            : base(typeof(BaseFoundation), typeof(BStory))
        {
            name = Torvolio.CaltaRa.ResourceHelper.GetString("strFoundationSingular");
        }

        /// <summary>
        /// Elements that are not a BaseFoundation return at once and leave every stored value
        /// unchanged.
        /// </summary>
        public override void GetQuantities(IBaseObject element)
        {
            var foundation = element as BaseFoundation;

            if (foundation == null) return;

            name = GetName(element);

            base.GetQuantities(element);

            //Get Height of Foundation
            height = foundation.FoundationProps.Thickness;

            string sStoryName = "";

            var foil = element.Foil as BFoilAEC;
            if (foil != null)
                sStoryName = ", " + foil.Story.Building.Props.ObjectName  + ", " + foil.Story.Props.ObjectName;

            // If the element's guid is not in ElementGuidList, the null-conditional yields null
            // and the index is simply omitted, leaving only the space before the story suffix.
            _informationString = name + " " + Torvolio.PlugIns.QuantitySurvey.QuantitySurvey.ElementGuidList.Find(x => x.Guid == element.ObjectGuid)?.Index + sStoryName;

            area = foundation.Contour.Area;

            // Gives the net area: structural opening areas are subtracted, e.g. a 20 m² contour
            // with one 2 m² opening gives 18 m².
            foreach (var opening in  foundation.Openings)
                area -= opening.GetArea(BaseOpening.OpeningContourType.Structural);

            // Total volume uses the full foundation thickness, independently of the layer widths
            // below; 18 m² at 0.3 m gives 5.4 m³.
            volume = area*foundation.FoundationProps.Thickness;

            // Cleared even when there are no layers, so such a foundation contributes no layer
            // features, and volumeFormula is then not assigned by this method.
            ElementInformation.FeatureList.Clear();

            var layersCount = foundation.Layout.Layers.Count;

            if (layersCount > 0)
            {
                string formula;

                // Only multi-layer foundations wrap the summed layer thicknesses in parentheses.
                if (layersCount > 1)
                    formula = "(";
                else
                    formula = "";

                AppendElementInfo(ResourceHelper.GetString("strIdentifier"), foundation.ItemDescription);

                AppendElementInfo(ResourceHelper.GetString("strArea"),
                    CreateUnitFromValue(area, UnitType.Area, AddUnit));

                AppendElementInfo(ResourceHelper.GetString("strThickness"),
                    CreateUnitFromValue(height, UnitType.Length, AddUnit));

                AppendElementInfo(ResourceHelper.GetString("strVolume"),
                    CreateUnitFromValue(volume, UnitType.Volume, AddUnit));

                AppendElementInfo(ResourceHelper.GetString("strMaterial"), "");

                //now foreach layer does this
                for (int index = 0; index < layersCount; index++)
                {
                    _foundationName = foundation.Layout.Layers[index].Name;
                    _foundationMaterial = foundation.Layout.Layers[index].Material;
                    _foundationSpeed = foundation.Layout.Layers[index].Width;
                    // Each layer's volume is the net area times its own width, e.g. 18 m² and 0.1
                    // m give 1.8 m³.
                    _foundationVolume = area*_foundationSpeed;

                    _layerInformationString = _foundationName + " / " + _foundationMaterial.Name + " (";
                    _layerInformationString = _layerInformationString + ResourceHelper.GetString("strThickness") + " = ";
                    _layerInformationString = _layerInformationString +
                                         CreateUnitFromValue(_foundationSpeed, UnitType.Length, AddUnit) + " / ";
                    _layerInformationString = _layerInformationString + ResourceHelper.GetString("strVolume") + " = ";
                    _layerInformationString = _layerInformationString +
                                         CreateUnitFromValue(_foundationVolume, UnitType.Volume, AddUnit) + ")";

                    AppendElementInfo("", _layerInformationString);

                    formula = formula + CreateUnitFromValue(_foundationSpeed, UnitType.Length, AddUnit);

                    // With one layer the formula becomes "w x ". With two it grows to "(w1 + " and
                    // then "(w1 + w2) x ", closing the parenthesis only after the last layer.
                    if (layersCount == 1)
                        formula = formula + " x ";
                    else
                        formula = (index < layersCount - 1)
                            ? formula + " + "
                            : formula + ") x ";

                    //Own informations of this foundation

                    var foundationInformation = new AnyBaseInformation();

                    // The "foundationLayer" marker starts each layer group, followed by name,
                    // material name, thickness and volume.
                    foundationInformation.FeatureList.Add("foundationLayer");
                    foundationInformation.FeatureList.Add(_foundationName);
                    foundationInformation.FeatureList.Add(_foundationMaterial.Name);

                    foundationInformation.FeatureList.Add(CreateUnitFromValue(_foundationSpeed, UnitType.Length,
                        AddUnit));

                    foundationInformation.FeatureList.Add(CreateUnitFromValue(_foundationVolume, UnitType.Volume,
                        AddUnit));

                    ElementInformation.FeatureList.AddRange(foundationInformation.FeatureList);
                }

                // Completes the formula as summed thicknesses times the parenthesised areaFormula,
                // e.g. "(w1 + w2) x (areaFormula)".
                volumeFormula = formula + "(" + areaFormula + ")";
            }
        }

        /// <summary>
        /// Relies on the values stored by the latest GetQuantities call. The row holds the type
        /// name, label, area, thickness and volume, followed by all layer groups.
        /// </summary>
        public override void CreateElementInfo(List<AnyBaseInformation> detInfList)
        {
            var roofInformation = new AnyBaseInformation();

            roofInformation.FeatureList.Add(Type.Name);
            roofInformation.FeatureList.Add(_informationString);
            roofInformation.FeatureList.Add(CreateUnitFromValue(area, UnitType.Area, AddUnit));
            roofInformation.FeatureList.Add(CreateUnitFromValue(height, UnitType.Length, AddUnit));
            roofInformation.FeatureList.Add(CreateUnitFromValue(volume, UnitType.Volume, AddUnit));

            roofInformation.FeatureList.AddRange(ElementInformation.FeatureList);

            detInfList.Add(roofInformation);
        }

        /// <summary>
        /// Foundations are named by their properties' type name; other elements fall back to the
        /// base naming.
        /// </summary>
        public override string GetName(IBaseObject element)
        {
            var foundation = element as BaseFoundation;
            if (foundation != null)
                return foundation.FoundationProps.GetTypeName();
            return base.GetName(element);
        }
    }
}
