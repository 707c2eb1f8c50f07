/*
 * Holds fixed names from the IFC building-model schema as string constants, with one property name
 * at the top and entity type names grouped in a nested class, so code can use symbols instead of
 * literals.
 */
namespace MelviZa.Ifc
{
    public class IfcKeys
    {
        /// <summary>
        /// These are const fields, so their values are copied into compiled callers, and changing
        /// one means rebuilding every assembly that uses it.
        /// </summary>
        public const string ThermalTransmittance = "ThermalTransmittance";

        public class Entites
        {
            public const string IfcFooting = "IfcFooting";
            public const string IfcBeam = "IfcBeam";
            /// <summary>
            /// IFC defines the StandardCase and ElementedCase entities as subtypes of the plain
            /// entity, but their names are distinct strings, so each gets its own constant.
            /// </summary>
            public const string IfcBeamStandardCase = "IfcBeamStandardCase";
            public const string IfcColumn = "IfcColumn";
            public const string IfcColumnStandardCase = "IfcColumnStandardCase";
            public const string IfcPlate = "IfcPlate";
            public const string IfcPlateStandardCase = "IfcPlateStandardCase";
            public const string IfcSlab = "IfcSlab";
            public const string IfcSlabStandardCase = "IfcSlabStandardCase";
            public const string IfcWall = "IfcWall";
            public const string IfcWallElementedCase = "IfcWallElementedCase";
            public const string IfcWallStandardCase = "IfcWallStandardCase";
            public const string IfcRoof = "IfcRoof";
            public const string IfcCovering = "IfcCovering";
            public const string IfcBuildingElementProxy = "IfcBuildingElementProxy";
            public const string IfcBuildingElementPart = "IfcBuildingElementPart";
            public const string IfcTransportElement = "IfcTransportElement";
            public const string IfcWindow = "IfcWindow";
            public const string IfcDoor = "IfcDoor";
            public const string IfcRailing = "IfcRailing";
            public const string IfcSpace = "IfcSpace";
            public const string IfcStair = "IfcStair";
            public const string IfcFurnishingElement = "IfcFurnishingElement";
            /// <summary>
            /// In the IFC schema, IfcFlowTerminal is a subtype of IfcDistributionFlowElement, and
            /// both names are kept.
            /// </summary>
            public const string IfcDistributionFlowElement = "IfcDistributionFlowElement";
            public const string IfcFlowTerminal = "IfcFlowTerminal";
        }
    }
}
