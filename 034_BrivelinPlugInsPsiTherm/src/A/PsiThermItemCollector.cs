/*
 * Builds one export and report record for a detail: CollectItems copies position data, results and
 * each protocol line from the detail into a new PsiThermItem, then walks the base objects of the
 * element's foil group once and passes each to AddMaterial, AddBoundary or AddUValue by its type.
 * The three type tests are independent, so an object that matches more than one of them is handled
 * by each. The helpers only append to the lists of the shared item. Materials are listed once per
 * name and both lambda values, while every area, boundary and U-value section is kept as input
 * data.
 */
using System.Collections.Generic;
using System.Drawing;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Brivelin.PlugIns.PsiTherm;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Brivelin.PlugIns.PsiTherm.Items;

namespace A {
    /// <summary>
    /// Collects the export and report records of a detail.
    /// </summary>
    internal static class PsiThermItemCollector {
        /// <summary>
        /// Returns the records of the detail's calculation: position data, results, protocol, and
        /// the materials, boundaries and U-value sections of the detail as input data.
        /// </summary>
        internal static List<PsiThermItem> CollectItems(PsiDetailElement element) {
            List<PsiThermItem> items = new List<PsiThermItem>();
            PsiDetailProperties props = element.PsiProps;
            PsiThermItem item = new PsiThermItem();
            item.PositionNum = props.GenePosNum;
            item.PositionName = props.GenePosName1;
            item.ValuePsiLenght = props.GeneLength;
            item.ResultsPsiValueCalculation = element.ResultsPsiCalc;
            item.ResultsFValueCalculation = element.ResultsFValCalc;
            // Each protocol string becomes one ProtocolText, in the order given.
            foreach (string line in props.CalcProtocolStrings) {
                ProtocolText text = new ProtocolText();
                text.Line = line;
                item.ProtocolTextList.Add(text);
            }

            // The counter is raised before each call, so boundaries are numbered 1, 2, 3 in list
            // order; areas and sections don't advance it.
            int boundaryNumber = 0;
            foreach (BaseObject baseObject in ((BGroup)element.Foil).BaseObjectList) {
                ISuperElement area = baseObject as ISuperElement;
                // Areas marked as holes are left out of the material and input data.
                if (area != null && !area.SuperProps.IsHole) {
                    AddMaterial(item, area);
                }

                BoundaryElement boundary = baseObject as BoundaryElement;
                if (boundary != null) {
                    AddBoundary(item, boundary, ++boundaryNumber);
                }

                UValueSectionElement section = baseObject as UValueSectionElement;
                if (section != null) {
                    AddUValue(item, section);
                }
            }

            // The list always holds exactly this one item.
            items.Add(item);
            return items;
        }

        /// <summary>
        /// Adds the area as input data and its material once to the material list.
        /// </summary>
        private static void AddMaterial(PsiThermItem item, ISuperElement area) {
            SuperElementBaseProperties superProps = area.SuperProps;
            // An area without a material gets an empty name, and these entries match each other in
            // the duplicate check below.
            string name = superProps.Material != null ? superProps.Material.Name : string.Empty;
            InputDataMaterialArea input = new InputDataMaterialArea();
            input.Name = name;
            input.Lambda = superProps.Lambda;
            input.LambdaY = superProps.LambdaY;
            input.SetBrush(new SolidBrush(superProps.FillProps.FillColor));
            // The point number runs across all polygons of the area: a 4-point and a 3-point
            // polygon give numbers 1 to 7.
            int number = 0;
            foreach (Poly2Ex polygon in area.BoundPolys) {
                // Only the first contour of each polygon is exported.
                foreach (Vector2 point in polygon.Contours[0].Points) {
                    GeometryCoordinate coordinate = new GeometryCoordinate();
                    coordinate.Number = ++number;
                    coordinate.XCoord = point.x;
                    coordinate.YCoord = point.y;
                    input.InputData_AreaGeometryList.Add(coordinate);
                }
            }

            // The area goes into the input data even when its material is already listed; the
            // check below guards only the material list.
            item.InputData_AreaList.Add(input);
            foreach (MaterialItem known in item.MaterialList) {
                // A match needs name, Lambda and LambdaY to be equal, so one name with two lambdas
                // gives two entries; colour isn't compared, and the first colour seen is kept.
                if (known.Name == name && known.Lambda == superProps.Lambda && known.LambdaY == superProps.LambdaY) {
                    return;
                }
            }

            MaterialItem material = new MaterialItem();
            material.Name = name;
            material.Lambda = superProps.Lambda;
            material.LambdaY = superProps.LambdaY;
            material.Color = superProps.FillProps.FillColor;
            item.MaterialList.Add(material);
        }

        /// <summary>
        /// Adds a boundary with its condition and its points as input data.
        /// </summary>
        private static void AddBoundary(PsiThermItem item, BoundaryElement boundary, int number) {
            Boundary4108Entry data = boundary.BoundProps.Data;
            InputDataBoundary input = new InputDataBoundary();
            input.Number = number;
            input.Name = data.name;
            input.Typ = data.type.ToString();
            input.IsAdiabat = data.type == BoundaryType.adiabat;
            input.IsInside = data.type == BoundaryType.inside;
            input.BoundaryColor = data.color;
            input.RsOnlyForPsi = data.psiRs;
            input.RsOnlyForFRSI = data.fRs;
            input.TemperatureOnlyForPsi = data.psiTemp;
            input.TemperatureOnlyForFRSI = data.fTemp;
            // The general Rs and temperature take the psi values.
            input.Rs = data.psiRs;
            input.Temperature = data.psiTemp;
            double length = 0;
            int pointNumber = 0;
            // The length sums the distances between consecutive points without closing the
            // polygon: (0,0), (3,0), (3,4) give 3 + 4 = 7; zero or one point gives 0.
            for (int i = 0; i < boundary.Polygon.Points.Count; i++) {
                Vector2 point = new Vector2(boundary.Polygon.Points[i]);
                if (i > 0) {
                    length += point.GetDistanceTo(new Vector2(boundary.Polygon.Points[i - 1]));
                }

                GeometryCoordinate coordinate = new GeometryCoordinate();
                coordinate.Number = ++pointNumber;
                coordinate.XCoord = point.x;
                coordinate.YCoord = point.y;
                input.InputData_BoundaryGeometryList.Add(coordinate);
            }

            input.Length = length;
            item.InputData_BoundaryList.Add(input);
        }

        /// <summary>
        /// Adds a U-value section to the U-value list and as input data.
        /// </summary>
        private static void AddUValue(PsiThermItem item, UValueSectionElement section) {
            UValueSectionProperties uProps = section.UValProps;
            UValueItem uValue = new UValueItem();
            uValue.Name = uProps.Lettering;
            uValue.ShortName = uProps.Lettering2;
            uValue.Fx = uProps.FxValue;
            uValue.ValueU = uProps.UValue;
            uValue.ValueLength = uProps.UValueLenght;
            // The same values go both to the U-value list and to the input data list.
            item.UValueList.Add(uValue);
            InputDataUValue input = new InputDataUValue();
            input.Name = uValue.Name;
            input.ShortName = uValue.ShortName;
            input.Fx = uValue.Fx;
            input.ValueU = uValue.ValueU;
            input.ValueLength = uValue.ValueLength;
            item.InputData_UValueList.Add(input);
        }
    }
}
