namespace Torvolio.PlugIns.SolarPlants.Resources {
    [System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    internal class Guids {
        private static System.Resources.ResourceManager resourceMan;
        private static System.Globalization.CultureInfo resourceCulture;
        internal Guids() {
        }
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new System.Resources.ResourceManager("Torvolio.PlugIns.SolarPlants.Resources.Guids", typeof(Guids).Assembly);
                }
                return resourceMan;
            }
        }
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        internal static string ChoosePolyFlatRoofTool {
            get {
                return ResourceManager.GetString("ChoosePolyFlatRoofTool", resourceCulture);
            }
        }
        internal static string CircleCenterRadiusFreeBlockoutsRoof {
            get {
                return ResourceManager.GetString("CircleCenterRadiusFreeBlockoutsRoof", resourceCulture);
            }
        }
        internal static string FlatRoofPlant {
            get {
                return ResourceManager.GetString("FlatRoofPlant", resourceCulture);
            }
        }
        internal static string FreeBlockOutsRoof {
            get {
                return ResourceManager.GetString("FreeBlockOutsRoof", resourceCulture);
            }
        }
        internal static string ModulesOnOff {
            get {
                return ResourceManager.GetString("ModulesOnOff", resourceCulture);
            }
        }
        internal static string OutlineFlatRoofTool {
            get {
                return ResourceManager.GetString("OutlineFlatRoofTool", resourceCulture);
            }
        }
        internal static string PlaceFlatRoof {
            get {
                return ResourceManager.GetString("PlaceFlatRoof", resourceCulture);
            }
        }
        internal static string PolyFlatRoofTool {
            get {
                return ResourceManager.GetString("PolyFlatRoofTool", resourceCulture);
            }
        }
        internal static string PolygonToolFreeBlockoutsRoof {
            get {
                return ResourceManager.GetString("PolygonToolFreeBlockoutsRoof", resourceCulture);
            }
        }
        internal static string RectangleToolFreeBlockoutsRoof {
            get {
                return ResourceManager.GetString("RectangleToolFreeBlockoutsRoof", resourceCulture);
            }
        }
        internal static string RectFlatRoofTool {
            get {
                return ResourceManager.GetString("RectFlatRoofTool", resourceCulture);
            }
        }
        internal static string ResultHowTool {
            get {
                return ResourceManager.GetString("ResultHowTool", resourceCulture);
            }
        }
        internal static string ResultTool {
            get {
                return ResourceManager.GetString("ResultTool", resourceCulture);
            }
        }
        internal static string RoofConstructionCategory {
            get {
                return ResourceManager.GetString("RoofConstructionCategory", resourceCulture);
            }
        }
        internal static string RoofMainTool {
            get {
                return ResourceManager.GetString("RoofMainTool", resourceCulture);
            }
        }
        internal static string RoofPlantHoleRibbonMenu {
            get {
                return ResourceManager.GetString("RoofPlantHoleRibbonMenu", resourceCulture);
            }
        }
        internal static string RotateOrigin {
            get {
                return ResourceManager.GetString("RotateOrigin", resourceCulture);
            }
        }
        internal static string SetGridRibbonTool {
            get {
                return ResourceManager.GetString("SetGridRibbonTool", resourceCulture);
            }
        }
        internal static string SetOrigin {
            get {
                return ResourceManager.GetString("SetOrigin", resourceCulture);
            }
        }
        internal static string SolarAreaHoleRibbonTool {
            get {
                return ResourceManager.GetString("SolarAreaHoleRibbonTool", resourceCulture);
            }
        }
        internal static string SolarCategory {
            get {
                return ResourceManager.GetString("SolarCategory", resourceCulture);
            }
        }
        internal static string SolarPanelHowMatrix {
            get {
                return ResourceManager.GetString("SolarPanelHowMatrix", resourceCulture);
            }
        }
        internal static string SolarPlantHowFlat {
            get {
                return ResourceManager.GetString("SolarPlantHowFlat", resourceCulture);
            }
        }
        internal static string SolarPlantHowRoof {
            get {
                return ResourceManager.GetString("SolarPlantHowRoof", resourceCulture);
            }
        }
        internal static string SolarPlantTool {
            get {
                return ResourceManager.GetString("SolarPlantTool", resourceCulture);
            }
        }
        internal static string strMountingSystem {
            get {
                return ResourceManager.GetString("strMountingSystem", resourceCulture);
            }
        }
        internal static string strOnRoofPlant {
            get {
                return ResourceManager.GetString("strOnRoofPlant", resourceCulture);
            }
        }
        internal static string ToolArea {
            get {
                return ResourceManager.GetString("ToolArea", resourceCulture);
            }
        }
        internal static string ToolAreaHole {
            get {
                return ResourceManager.GetString("ToolAreaHole", resourceCulture);
            }
        }
        internal static string ToolAreaMenu {
            get {
                return ResourceManager.GetString("ToolAreaMenu", resourceCulture);
            }
        }
        internal static string ToolHowAreaPolygon {
            get {
                return ResourceManager.GetString("ToolHowAreaPolygon", resourceCulture);
            }
        }
        internal static string ToolHowAreaRectangle {
            get {
                return ResourceManager.GetString("ToolHowAreaRectangle", resourceCulture);
            }
        }
        internal static string ToolHowChooseOutline {
            get {
                return ResourceManager.GetString("ToolHowChooseOutline", resourceCulture);
            }
        }
        internal static string ToolHowChoosePoly {
            get {
                return ResourceManager.GetString("ToolHowChoosePoly", resourceCulture);
            }
        }
        internal static string ToolHowHolePolygon {
            get {
                return ResourceManager.GetString("ToolHowHolePolygon", resourceCulture);
            }
        }
        internal static string ToolHowHolePolygonFlat {
            get {
                return ResourceManager.GetString("ToolHowHolePolygonFlat", resourceCulture);
            }
        }
        internal static string ToolHowHoleRectangle {
            get {
                return ResourceManager.GetString("ToolHowHoleRectangle", resourceCulture);
            }
        }
        internal static string ToolHowHoleRectangleFlat {
            get {
                return ResourceManager.GetString("ToolHowHoleRectangleFlat", resourceCulture);
            }
        }
        internal static string ToolHowHoleRemove {
            get {
                return ResourceManager.GetString("ToolHowHoleRemove", resourceCulture);
            }
        }
        internal static string ToolHowHoleRemoveFlat {
            get {
                return ResourceManager.GetString("ToolHowHoleRemoveFlat", resourceCulture);
            }
        }
        internal static string ToolHowModuleRemove {
            get {
                return ResourceManager.GetString("ToolHowModuleRemove", resourceCulture);
            }
        }
        internal static string ToolHowPlaceModule {
            get {
                return ResourceManager.GetString("ToolHowPlaceModule", resourceCulture);
            }
        }
        internal static string ToolModule0 {
            get {
                return ResourceManager.GetString("ToolModule0", resourceCulture);
            }
        }
        internal static string ToolModule1 {
            get {
                return ResourceManager.GetString("ToolModule1", resourceCulture);
            }
        }
        internal static string ToolModuleMetalRoof {
            get {
                return ResourceManager.GetString("ToolModuleMetalRoof", resourceCulture);
            }
        }
        internal static string ToolPlantHole {
            get {
                return ResourceManager.GetString("ToolPlantHole", resourceCulture);
            }
        }
        internal static string ToolResult {
            get {
                return ResourceManager.GetString("ToolResult", resourceCulture);
            }
        }
        internal static string ToolSetGrid {
            get {
                return ResourceManager.GetString("ToolSetGrid", resourceCulture);
            }
        }
    }
    [System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    internal class Images {
        private static System.Resources.ResourceManager resourceMan;
        private static System.Globalization.CultureInfo resourceCulture;
        internal Images() {
        }
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new System.Resources.ResourceManager("Torvolio.PlugIns.SolarPlants.Resources.Images", typeof(Images).Assembly);
                }
                return resourceMan;
            }
        }
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        internal static System.Drawing.Bitmap imgBaseSolarPanel16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgBaseSolarPanel16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgBaseSolarPanel32 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgBaseSolarPanel32", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgCalc16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgCalc16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgCalc32 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgCalc32", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgChooseOutline {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgChooseOutline", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgChoosePoly {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgChoosePoly", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgDouble16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgDouble16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgFlat16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgFlat16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgFlatRoof16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgFlatRoof16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgFlatRoof32 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgFlatRoof32", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgFRDialogWindZone16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgFRDialogWindZone16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgFRDialogWindZone32 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgFRDialogWindZone32", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgHowPlaceFree {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgHowPlaceFree", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgHowPolygon {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgHowPolygon", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgHowRectangle {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgHowRectangle", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgModule2 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgModule2", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgModulesOnOff {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgModulesOnOff", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgPan {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgPan", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgPlaceFlatRoof {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgPlaceFlatRoof", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgPlaceRoof {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgPlaceRoof", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgPlant16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgPlant16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgPlant32 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgPlant32", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgPlantRotateOrigin {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgPlantRotateOrigin", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgPlantSetOrigin {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgPlantSetOrigin", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgRemove {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgRemove", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgRoofSection16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgRoofSection16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSelect {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSelect", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSetGrid {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSetGrid", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSettings16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSettings16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSettings32 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSettings32", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSingle16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSingle16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolar16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolar16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolar32 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolar32", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarArea {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarArea", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarAreaHole {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarAreaHole", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarPanel {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarPanel", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarPlant16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarPlant16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarPlant2D16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarPlant2D16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarPlant2D32 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarPlant2D32", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarPlant32 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarPlant32", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarPlantChimney {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarPlantChimney", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarPlantDormer {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarPlantDormer", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarPlantHole {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarPlantHole", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarPlantRoofWindow {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarPlantRoofWindow", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarRow16 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarRow16", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarRow32 {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarRow32", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgSolarSettings {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgSolarSettings", resourceCulture)));
            }
        }
        internal static System.Drawing.Bitmap imgZoom {
            get {
                return ((System.Drawing.Bitmap)(ResourceManager.GetObject("imgZoom", resourceCulture)));
            }
        }
    }
}
