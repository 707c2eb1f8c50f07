namespace Torvolio.CaltaRa.Resources {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    internal class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Torvolio.CyAEC.Resources.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        internal static string CorrugatedSheet {
            get {
                return ResourceManager.GetString("CorrugatedSheet", resourceCulture);
            }
        }
        
        internal static string CrownTile {
            get {
                return ResourceManager.GetString("CrownTile", resourceCulture);
            }
        }
        
        internal static string ErrCantCreateHandOrFoodrail {
            get {
                return ResourceManager.GetString("ErrCantCreateHandOrFoodrail", resourceCulture);
            }
        }
        
        internal static string ErrCantCreateReplacementPolys {
            get {
                return ResourceManager.GetString("ErrCantCreateReplacementPolys", resourceCulture);
            }
        }
        
        internal static string ErrCantCreateReplacementSolid {
            get {
                return ResourceManager.GetString("ErrCantCreateReplacementSolid", resourceCulture);
            }
        }
        
        internal static string ErrStairCurveCrossing {
            get {
                return ResourceManager.GetString("ErrStairCurveCrossing", resourceCulture);
            }
        }
        
        internal static string ErrStairDivisionCurveNotPosible {
            get {
                return ResourceManager.GetString("ErrStairDivisionCurveNotPosible", resourceCulture);
            }
        }
        
        internal static string ErrStairElementNoSideEndCutpoint {
            get {
                return ResourceManager.GetString("ErrStairElementNoSideEndCutpoint", resourceCulture);
            }
        }
        
        internal static string ErrStairElementNoSideStartCutpoint {
            get {
                return ResourceManager.GetString("ErrStairElementNoSideStartCutpoint", resourceCulture);
            }
        }
        
        internal static string ErrStairFlightLengthToShort {
            get {
                return ResourceManager.GetString("ErrStairFlightLengthToShort", resourceCulture);
            }
        }
        
        internal static string ErrStairLandingCantCreate {
            get {
                return ResourceManager.GetString("ErrStairLandingCantCreate", resourceCulture);
            }
        }
        
        internal static string ErrStairRiseCantComputed {
            get {
                return ResourceManager.GetString("ErrStairRiseCantComputed", resourceCulture);
            }
        }
        
        internal static string filAecTables {
            get {
                return ResourceManager.GetString("filAecTables", resourceCulture);
            }
        }
        
        internal static string filDefaultDoorObject {
            get {
                return ResourceManager.GetString("filDefaultDoorObject", resourceCulture);
            }
        }
        
        internal static string filDefaultEndClamp {
            get {
                return ResourceManager.GetString("filDefaultEndClamp", resourceCulture);
            }
        }
        
        internal static string filDefaultMidClamp {
            get {
                return ResourceManager.GetString("filDefaultMidClamp", resourceCulture);
            }
        }
        
        internal static string filDefaultOpeningObject {
            get {
                return ResourceManager.GetString("filDefaultOpeningObject", resourceCulture);
            }
        }
        
        internal static string filDefaultProfileH {
            get {
                return ResourceManager.GetString("filDefaultProfileH", resourceCulture);
            }
        }
        
        internal static string filDefaultProfileV {
            get {
                return ResourceManager.GetString("filDefaultProfileV", resourceCulture);
            }
        }
        
        internal static string filDefaultRailClamp {
            get {
                return ResourceManager.GetString("filDefaultRailClamp", resourceCulture);
            }
        }
        
        internal static string filDefaultRoofHook {
            get {
                return ResourceManager.GetString("filDefaultRoofHook", resourceCulture);
            }
        }
        
        internal static string filDefaultRoofPanel {
            get {
                return ResourceManager.GetString("filDefaultRoofPanel", resourceCulture);
            }
        }
        
        internal static string filDefaultRoofWindowObject {
            get {
                return ResourceManager.GetString("filDefaultRoofWindowObject", resourceCulture);
            }
        }
        
        internal static string filDefaultShim {
            get {
                return ResourceManager.GetString("filDefaultShim", resourceCulture);
            }
        }
        
        internal static string filDefaultSolarPanelObject {
            get {
                return ResourceManager.GetString("filDefaultSolarPanelObject", resourceCulture);
            }
        }
        
        internal static string mnuAddMutatorObject {
            get {
                return ResourceManager.GetString("mnuAddMutatorObject", resourceCulture);
            }
        }
        
        internal static string mnuChangeLayout {
            get {
                return ResourceManager.GetString("mnuChangeLayout", resourceCulture);
            }
        }
        
        internal static string mnuChangeOpeningDirection {
            get {
                return ResourceManager.GetString("mnuChangeOpeningDirection", resourceCulture);
            }
        }
        
        internal static string mnuChangeOpeningHinge {
            get {
                return ResourceManager.GetString("mnuChangeOpeningHinge", resourceCulture);
            }
        }
        
        internal static string mnuChangeToDoor {
            get {
                return ResourceManager.GetString("mnuChangeToDoor", resourceCulture);
            }
        }
        
        internal static string mnuChangeToWindow {
            get {
                return ResourceManager.GetString("mnuChangeToWindow", resourceCulture);
            }
        }
        
        internal static string mnuChangeWallDir {
            get {
                return ResourceManager.GetString("mnuChangeWallDir", resourceCulture);
            }
        }
        
        internal static string mnuConstruction2Subtraction {
            get {
                return ResourceManager.GetString("mnuConstruction2Subtraction", resourceCulture);
            }
        }
        
        internal static string mnuCreateProfileLayoutPlan {
            get {
                return ResourceManager.GetString("mnuCreateProfileLayoutPlan", resourceCulture);
            }
        }
        
        internal static string mnuCreateRoofSection {
            get {
                return ResourceManager.GetString("mnuCreateRoofSection", resourceCulture);
            }
        }
        
        internal static string mnuCreateWallSection {
            get {
                return ResourceManager.GetString("mnuCreateWallSection", resourceCulture);
            }
        }
        
        internal static string mnuDeleteSolarPanel {
            get {
                return ResourceManager.GetString("mnuDeleteSolarPanel", resourceCulture);
            }
        }
        
        internal static string mnuEdit2DRep {
            get {
                return ResourceManager.GetString("mnuEdit2DRep", resourceCulture);
            }
        }
        
        internal static string mnuInvertPolyDirection {
            get {
                return ResourceManager.GetString("mnuInvertPolyDirection", resourceCulture);
            }
        }
        
        internal static string mnuSaveSolidConstruction {
            get {
                return ResourceManager.GetString("mnuSaveSolidConstruction", resourceCulture);
            }
        }
        
        internal static string mnuUpdateOpenings {
            get {
                return ResourceManager.GetString("mnuUpdateOpenings", resourceCulture);
            }
        }
        
        internal static string msgBadBarsSymbolFile {
            get {
                return ResourceManager.GetString("msgBadBarsSymbolFile", resourceCulture);
            }
        }
        
        internal static string msgBadFrameParameter {
            get {
                return ResourceManager.GetString("msgBadFrameParameter", resourceCulture);
            }
        }
        
        internal static string msgComputeFrameFailed {
            get {
                return ResourceManager.GetString("msgComputeFrameFailed", resourceCulture);
            }
        }
        
        internal static string msgConfirmAdjustBars {
            get {
                return ResourceManager.GetString("msgConfirmAdjustBars", resourceCulture);
            }
        }
        
        internal static string msgFrameParameterNotApplied {
            get {
                return ResourceManager.GetString("msgFrameParameterNotApplied", resourceCulture);
            }
        }
        
        internal static string msgMatDuplicateNames {
            get {
                return ResourceManager.GetString("msgMatDuplicateNames", resourceCulture);
            }
        }
        
        internal static string msgMatInvalidCharacter {
            get {
                return ResourceManager.GetString("msgMatInvalidCharacter", resourceCulture);
            }
        }
        
        internal static string msgNoBuildingContour {
            get {
                return ResourceManager.GetString("msgNoBuildingContour", resourceCulture);
            }
        }
        
        internal static string msgParameterNotAllowed {
            get {
                return ResourceManager.GetString("msgParameterNotAllowed", resourceCulture);
            }
        }
        
        internal static string msgParameterNotApplied {
            get {
                return ResourceManager.GetString("msgParameterNotApplied", resourceCulture);
            }
        }
        
        internal static string msgRemoveSpecialMutatorChunk {
            get {
                return ResourceManager.GetString("msgRemoveSpecialMutatorChunk", resourceCulture);
            }
        }
        
        internal static string msgRoomExists {
            get {
                return ResourceManager.GetString("msgRoomExists", resourceCulture);
            }
        }
        
        internal static string RoomLabelApartment {
            get {
                return ResourceManager.GetString("RoomLabelApartment", resourceCulture);
            }
        }
        
        internal static string RoomLabelFloorArea {
            get {
                return ResourceManager.GetString("RoomLabelFloorArea", resourceCulture);
            }
        }
        
        internal static string RoomLabelFormulaFloorArea {
            get {
                return ResourceManager.GetString("RoomLabelFormulaFloorArea", resourceCulture);
            }
        }
        
        internal static string RoomLabelName {
            get {
                return ResourceManager.GetString("RoomLabelName", resourceCulture);
            }
        }
        
        internal static string RoomLabelVolume {
            get {
                return ResourceManager.GetString("RoomLabelVolume", resourceCulture);
            }
        }
        
        internal static string Slat {
            get {
                return ResourceManager.GetString("Slat", resourceCulture);
            }
        }
        
        internal static string StandingSeam {
            get {
                return ResourceManager.GetString("StandingSeam", resourceCulture);
            }
        }
        
        internal static string strAddress1Owner {
            get {
                return ResourceManager.GetString("strAddress1Owner", resourceCulture);
            }
        }
        
        internal static string strAddress1Planner {
            get {
                return ResourceManager.GetString("strAddress1Planner", resourceCulture);
            }
        }
        
        internal static string strAddress1Site {
            get {
                return ResourceManager.GetString("strAddress1Site", resourceCulture);
            }
        }
        
        internal static string strAddress2Owner {
            get {
                return ResourceManager.GetString("strAddress2Owner", resourceCulture);
            }
        }
        
        internal static string strAddress2Planner {
            get {
                return ResourceManager.GetString("strAddress2Planner", resourceCulture);
            }
        }
        
        internal static string strAddress2Site {
            get {
                return ResourceManager.GetString("strAddress2Site", resourceCulture);
            }
        }
        
        internal static string strAddtionalOpeningElementsProps {
            get {
                return ResourceManager.GetString("strAddtionalOpeningElementsProps", resourceCulture);
            }
        }
        
        internal static string strAECMaterialDatabase {
            get {
                return ResourceManager.GetString("strAECMaterialDatabase", resourceCulture);
            }
        }
        
        internal static string strAECMaterialDialogTitle {
            get {
                return ResourceManager.GetString("strAECMaterialDialogTitle", resourceCulture);
            }
        }
        
        internal static string strAnchorLineProps {
            get {
                return ResourceManager.GetString("strAnchorLineProps", resourceCulture);
            }
        }
        
        internal static string strApartmentGenitive {
            get {
                return ResourceManager.GetString("strApartmentGenitive", resourceCulture);
            }
        }
        
        internal static string strApartmentNotAssigned {
            get {
                return ResourceManager.GetString("strApartmentNotAssigned", resourceCulture);
            }
        }
        
        internal static string strApartmentPlural {
            get {
                return ResourceManager.GetString("strApartmentPlural", resourceCulture);
            }
        }
        
        internal static string strApartmentSingular {
            get {
                return ResourceManager.GetString("strApartmentSingular", resourceCulture);
            }
        }
        
        internal static string strAreaProps {
            get {
                return ResourceManager.GetString("strAreaProps", resourceCulture);
            }
        }
        
        internal static string strAreaUnitToken {
            get {
                return ResourceManager.GetString("strAreaUnitToken", resourceCulture);
            }
        }
        
        internal static string strAutoElementFloorOffset {
            get {
                return ResourceManager.GetString("strAutoElementFloorOffset", resourceCulture);
            }
        }
        
        internal static string strAutoHeight {
            get {
                return ResourceManager.GetString("strAutoHeight", resourceCulture);
            }
        }
        
        internal static string strAutoMeasurelineLength {
            get {
                return ResourceManager.GetString("strAutoMeasurelineLength", resourceCulture);
            }
        }
        
        internal static string strAutoPosTextPlural {
            get {
                return ResourceManager.GetString("strAutoPosTextPlural", resourceCulture);
            }
        }
        
        internal static string strAxialMeasurement {
            get {
                return ResourceManager.GetString("strAxialMeasurement", resourceCulture);
            }
        }
        
        internal static string strBalconys {
            get {
                return ResourceManager.GetString("strBalconys", resourceCulture);
            }
        }
        
        internal static string strBarArrangementDetailsFormat {
            get {
                return ResourceManager.GetString("strBarArrangementDetailsFormat", resourceCulture);
            }
        }
        
        internal static string strBarArrangementFileDescription {
            get {
                return ResourceManager.GetString("strBarArrangementFileDescription", resourceCulture);
            }
        }
        
        internal static string strBarArrangementUnknown {
            get {
                return ResourceManager.GetString("strBarArrangementUnknown", resourceCulture);
            }
        }
        
        internal static string strBarEditorStandAlone {
            get {
                return ResourceManager.GetString("strBarEditorStandAlone", resourceCulture);
            }
        }
        
        internal static string strBarEditorTitle {
            get {
                return ResourceManager.GetString("strBarEditorTitle", resourceCulture);
            }
        }
        
        internal static string strBarGenitive {
            get {
                return ResourceManager.GetString("strBarGenitive", resourceCulture);
            }
        }
        
        internal static string strBarPlural {
            get {
                return ResourceManager.GetString("strBarPlural", resourceCulture);
            }
        }
        
        internal static string strBarProfile {
            get {
                return ResourceManager.GetString("strBarProfile", resourceCulture);
            }
        }
        
        internal static string strBarRailingUnknown {
            get {
                return ResourceManager.GetString("strBarRailingUnknown", resourceCulture);
            }
        }
        
        internal static string strBarSingular {
            get {
                return ResourceManager.GetString("strBarSingular", resourceCulture);
            }
        }
        
        internal static string strBaseHeight {
            get {
                return ResourceManager.GetString("strBaseHeight", resourceCulture);
            }
        }
        
        internal static string strBaseMaterialDataPageText {
            get {
                return ResourceManager.GetString("strBaseMaterialDataPageText", resourceCulture);
            }
        }
        
        internal static string strBaseOverhang {
            get {
                return ResourceManager.GetString("strBaseOverhang", resourceCulture);
            }
        }
        
        internal static string strBasePlateSingular {
            get {
                return ResourceManager.GetString("strBasePlateSingular", resourceCulture);
            }
        }
        
        internal static string strBaseType {
            get {
                return ResourceManager.GetString("strBaseType", resourceCulture);
            }
        }
        
        internal static string strBearers {
            get {
                return ResourceManager.GetString("strBearers", resourceCulture);
            }
        }
        
        internal static string strBearerUnderBeam {
            get {
                return ResourceManager.GetString("strBearerUnderBeam", resourceCulture);
            }
        }
        
        internal static string strBearerUpstandBeam {
            get {
                return ResourceManager.GetString("strBearerUpstandBeam", resourceCulture);
            }
        }
        
        internal static string strBearingDepth {
            get {
                return ResourceManager.GetString("strBearingDepth", resourceCulture);
            }
        }
        
        internal static string strBottom {
            get {
                return ResourceManager.GetString("strBottom", resourceCulture);
            }
        }
        
        internal static string strBucketFoundationSingular {
            get {
                return ResourceManager.GetString("strBucketFoundationSingular", resourceCulture);
            }
        }
        
        internal static string strBuildingGenitive {
            get {
                return ResourceManager.GetString("strBuildingGenitive", resourceCulture);
            }
        }
        
        internal static string strBuildingPlural {
            get {
                return ResourceManager.GetString("strBuildingPlural", resourceCulture);
            }
        }
        
        internal static string strBuildingSingular {
            get {
                return ResourceManager.GetString("strBuildingSingular", resourceCulture);
            }
        }
        
        internal static string strBuildingTypeGarage {
            get {
                return ResourceManager.GetString("strBuildingTypeGarage", resourceCulture);
            }
        }
        
        internal static string strBuildingTypeMain {
            get {
                return ResourceManager.GetString("strBuildingTypeMain", resourceCulture);
            }
        }
        
        internal static string strBuildingTypeShed {
            get {
                return ResourceManager.GetString("strBuildingTypeShed", resourceCulture);
            }
        }
        
        internal static string strCaptionRoomExists {
            get {
                return ResourceManager.GetString("strCaptionRoomExists", resourceCulture);
            }
        }
        
        internal static string strCasement {
            get {
                return ResourceManager.GetString("strCasement", resourceCulture);
            }
        }
        
        internal static string strCasementArch {
            get {
                return ResourceManager.GetString("strCasementArch", resourceCulture);
            }
        }
        
        internal static string strCasementArchHalf {
            get {
                return ResourceManager.GetString("strCasementArchHalf", resourceCulture);
            }
        }
        
        internal static string strCasementArchHalfPointed {
            get {
                return ResourceManager.GetString("strCasementArchHalfPointed", resourceCulture);
            }
        }
        
        internal static string strCasementArchPointed {
            get {
                return ResourceManager.GetString("strCasementArchPointed", resourceCulture);
            }
        }
        
        internal static string strCasementCircle {
            get {
                return ResourceManager.GetString("strCasementCircle", resourceCulture);
            }
        }
        
        internal static string strCasementPolygon {
            get {
                return ResourceManager.GetString("strCasementPolygon", resourceCulture);
            }
        }
        
        internal static string strCasementRectangle {
            get {
                return ResourceManager.GetString("strCasementRectangle", resourceCulture);
            }
        }
        
        internal static string strCasementTypeAwning {
            get {
                return ResourceManager.GetString("strCasementTypeAwning", resourceCulture);
            }
        }
        
        internal static string strCasementTypeFixed {
            get {
                return ResourceManager.GetString("strCasementTypeFixed", resourceCulture);
            }
        }
        
        internal static string strCasementTypeFold {
            get {
                return ResourceManager.GetString("strCasementTypeFold", resourceCulture);
            }
        }
        
        internal static string strCasementTypeHopper {
            get {
                return ResourceManager.GetString("strCasementTypeHopper", resourceCulture);
            }
        }
        
        internal static string strCasementTypeHoriPivot {
            get {
                return ResourceManager.GetString("strCasementTypeHoriPivot", resourceCulture);
            }
        }
        
        internal static string strCasementTypeLiftSlide {
            get {
                return ResourceManager.GetString("strCasementTypeLiftSlide", resourceCulture);
            }
        }
        
        internal static string strCasementTypeLiftSlideTilt {
            get {
                return ResourceManager.GetString("strCasementTypeLiftSlideTilt", resourceCulture);
            }
        }
        
        internal static string strCasementTypeLiftTurn {
            get {
                return ResourceManager.GetString("strCasementTypeLiftTurn", resourceCulture);
            }
        }
        
        internal static string strCasementTypeSlide {
            get {
                return ResourceManager.GetString("strCasementTypeSlide", resourceCulture);
            }
        }
        
        internal static string strCasementTypeSlideTilt {
            get {
                return ResourceManager.GetString("strCasementTypeSlideTilt", resourceCulture);
            }
        }
        
        internal static string strCasementTypeSwing {
            get {
                return ResourceManager.GetString("strCasementTypeSwing", resourceCulture);
            }
        }
        
        internal static string strCasementTypeTurn {
            get {
                return ResourceManager.GetString("strCasementTypeTurn", resourceCulture);
            }
        }
        
        internal static string strCasementTypeTurnTilt {
            get {
                return ResourceManager.GetString("strCasementTypeTurnTilt", resourceCulture);
            }
        }
        
        internal static string strCasementTypeVertPivot {
            get {
                return ResourceManager.GetString("strCasementTypeVertPivot", resourceCulture);
            }
        }
        
        internal static string strCategoryConstruction {
            get {
                return ResourceManager.GetString("strCategoryConstruction", resourceCulture);
            }
        }
        
        internal static string strCategoryFinishings {
            get {
                return ResourceManager.GetString("strCategoryFinishings", resourceCulture);
            }
        }
        
        internal static string strCategoryRoofConstruction {
            get {
                return ResourceManager.GetString("strCategoryRoofConstruction", resourceCulture);
            }
        }
        
        internal static string strCategoryTerrain {
            get {
                return ResourceManager.GetString("strCategoryTerrain", resourceCulture);
            }
        }
        
        internal static string strCategoryWiring {
            get {
                return ResourceManager.GetString("strCategoryWiring", resourceCulture);
            }
        }
        
        internal static string strCeilingGenitive {
            get {
                return ResourceManager.GetString("strCeilingGenitive", resourceCulture);
            }
        }
        
        internal static string strCeilingPlural {
            get {
                return ResourceManager.GetString("strCeilingPlural", resourceCulture);
            }
        }
        
        internal static string strCeilings {
            get {
                return ResourceManager.GetString("strCeilings", resourceCulture);
            }
        }
        
        internal static string strCeilingSingular {
            get {
                return ResourceManager.GetString("strCeilingSingular", resourceCulture);
            }
        }
        
        internal static string strCentrePurlin {
            get {
                return ResourceManager.GetString("strCentrePurlin", resourceCulture);
            }
        }
        
        internal static string strChimney {
            get {
                return ResourceManager.GetString("strChimney", resourceCulture);
            }
        }
        
        internal static string strChimneys {
            get {
                return ResourceManager.GetString("strChimneys", resourceCulture);
            }
        }
        
        internal static string strChunkOpeningDescription {
            get {
                return ResourceManager.GetString("strChunkOpeningDescription", resourceCulture);
            }
        }
        
        internal static string strChunkOpeningElementDescription {
            get {
                return ResourceManager.GetString("strChunkOpeningElementDescription", resourceCulture);
            }
        }
        
        internal static string strChunkRoofPanelDescription {
            get {
                return ResourceManager.GetString("strChunkRoofPanelDescription", resourceCulture);
            }
        }
        
        internal static string strClearanceHeight {
            get {
                return ResourceManager.GetString("strClearanceHeight", resourceCulture);
            }
        }
        
        internal static string strColElementPlural {
            get {
                return ResourceManager.GetString("strColElementPlural", resourceCulture);
            }
        }
        
        internal static string strCollar {
            get {
                return ResourceManager.GetString("strCollar", resourceCulture);
            }
        }
        
        internal static string strCommonProps {
            get {
                return ResourceManager.GetString("strCommonProps", resourceCulture);
            }
        }
        
        internal static string strCommonPurlin {
            get {
                return ResourceManager.GetString("strCommonPurlin", resourceCulture);
            }
        }
        
        internal static string strConnectorProfile {
            get {
                return ResourceManager.GetString("strConnectorProfile", resourceCulture);
            }
        }
        
        internal static string strConstruction {
            get {
                return ResourceManager.GetString("strConstruction", resourceCulture);
            }
        }
        
        internal static string strContourLineProps {
            get {
                return ResourceManager.GetString("strContourLineProps", resourceCulture);
            }
        }
        
        internal static string strContourShapeType {
            get {
                return ResourceManager.GetString("strContourShapeType", resourceCulture);
            }
        }
        
        internal static string strCutOutGenitive {
            get {
                return ResourceManager.GetString("strCutOutGenitive", resourceCulture);
            }
        }
        
        internal static string strCutOutPlural {
            get {
                return ResourceManager.GetString("strCutOutPlural", resourceCulture);
            }
        }
        
        internal static string strCutOutSingular {
            get {
                return ResourceManager.GetString("strCutOutSingular", resourceCulture);
            }
        }
        
        internal static string strDefaultApartmentName {
            get {
                return ResourceManager.GetString("strDefaultApartmentName", resourceCulture);
            }
        }
        
        internal static string strDefaultBuildingName {
            get {
                return ResourceManager.GetString("strDefaultBuildingName", resourceCulture);
            }
        }
        
        internal static string strDefaultLayerName {
            get {
                return ResourceManager.GetString("strDefaultLayerName", resourceCulture);
            }
        }
        
        internal static string strDefaultLowerStoryName {
            get {
                return ResourceManager.GetString("strDefaultLowerStoryName", resourceCulture);
            }
        }
        
        internal static string strDefaultMaterialName {
            get {
                return ResourceManager.GetString("strDefaultMaterialName", resourceCulture);
            }
        }
        
        internal static string strDefaultMountingName {
            get {
                return ResourceManager.GetString("strDefaultMountingName", resourceCulture);
            }
        }
        
        internal static string strDefaultNewStoryName {
            get {
                return ResourceManager.GetString("strDefaultNewStoryName", resourceCulture);
            }
        }
        
        internal static string strDefaultOpeningConstructionName {
            get {
                return ResourceManager.GetString("strDefaultOpeningConstructionName", resourceCulture);
            }
        }
        
        internal static string strDefaultStoryName {
            get {
                return ResourceManager.GetString("strDefaultStoryName", resourceCulture);
            }
        }
        
        internal static string strDefaultUpperStoryName {
            get {
                return ResourceManager.GetString("strDefaultUpperStoryName", resourceCulture);
            }
        }
        
        internal static string strDepth {
            get {
                return ResourceManager.GetString("strDepth", resourceCulture);
            }
        }
        
        internal static string strDepthOffset {
            get {
                return ResourceManager.GetString("strDepthOffset", resourceCulture);
            }
        }
        
        internal static string strDiscount {
            get {
                return ResourceManager.GetString("strDiscount", resourceCulture);
            }
        }
        
        internal static string strDistance {
            get {
                return ResourceManager.GetString("strDistance", resourceCulture);
            }
        }
        
        internal static string strDistanceToNext {
            get {
                return ResourceManager.GetString("strDistanceToNext", resourceCulture);
            }
        }
        
        internal static string strDistanceToOpening {
            get {
                return ResourceManager.GetString("strDistanceToOpening", resourceCulture);
            }
        }
        
        internal static string strDivideRoomWallGenitive {
            get {
                return ResourceManager.GetString("strDivideRoomWallGenitive", resourceCulture);
            }
        }
        
        internal static string strDivideRoomWallPlural {
            get {
                return ResourceManager.GetString("strDivideRoomWallPlural", resourceCulture);
            }
        }
        
        internal static string strDivideRoomWallSingular {
            get {
                return ResourceManager.GetString("strDivideRoomWallSingular", resourceCulture);
            }
        }
        
        internal static string strDoorGenitive {
            get {
                return ResourceManager.GetString("strDoorGenitive", resourceCulture);
            }
        }
        
        internal static string strDoorOverlap {
            get {
                return ResourceManager.GetString("strDoorOverlap", resourceCulture);
            }
        }
        
        internal static string strDoorPlural {
            get {
                return ResourceManager.GetString("strDoorPlural", resourceCulture);
            }
        }
        
        internal static string strDoorRebate {
            get {
                return ResourceManager.GetString("strDoorRebate", resourceCulture);
            }
        }
        
        internal static string strDoorSingular {
            get {
                return ResourceManager.GetString("strDoorSingular", resourceCulture);
            }
        }
        
        internal static string strDormerGenitive {
            get {
                return ResourceManager.GetString("strDormerGenitive", resourceCulture);
            }
        }
        
        internal static string strDormerPlural {
            get {
                return ResourceManager.GetString("strDormerPlural", resourceCulture);
            }
        }
        
        internal static string strDormerSingular {
            get {
                return ResourceManager.GetString("strDormerSingular", resourceCulture);
            }
        }
        
        internal static string strDoubleLeaf {
            get {
                return ResourceManager.GetString("strDoubleLeaf", resourceCulture);
            }
        }
        
        internal static string strEditContourPointTitle {
            get {
                return ResourceManager.GetString("strEditContourPointTitle", resourceCulture);
            }
        }
        
        internal static string strEditSegment {
            get {
                return ResourceManager.GetString("strEditSegment", resourceCulture);
            }
        }
        
        internal static string strElementFillProps {
            get {
                return ResourceManager.GetString("strElementFillProps", resourceCulture);
            }
        }
        
        internal static string strElementFloorOffset {
            get {
                return ResourceManager.GetString("strElementFloorOffset", resourceCulture);
            }
        }
        
        internal static string strElementFrameExtension {
            get {
                return ResourceManager.GetString("strElementFrameExtension", resourceCulture);
            }
        }
        
        internal static string strElementFrameExtensionExternal {
            get {
                return ResourceManager.GetString("strElementFrameExtensionExternal", resourceCulture);
            }
        }
        
        internal static string strElementFrameMullion {
            get {
                return ResourceManager.GetString("strElementFrameMullion", resourceCulture);
            }
        }
        
        internal static string strElementFrameTransom {
            get {
                return ResourceManager.GetString("strElementFrameTransom", resourceCulture);
            }
        }
        
        internal static string strElementLineProps {
            get {
                return ResourceManager.GetString("strElementLineProps", resourceCulture);
            }
        }
        
        internal static string strElementProps {
            get {
                return ResourceManager.GetString("strElementProps", resourceCulture);
            }
        }
        
        internal static string strEnvironment {
            get {
                return ResourceManager.GetString("strEnvironment", resourceCulture);
            }
        }
        
        internal static string strEstate {
            get {
                return ResourceManager.GetString("strEstate", resourceCulture);
            }
        }
        
        internal static string strExcavationDepth {
            get {
                return ResourceManager.GetString("strExcavationDepth", resourceCulture);
            }
        }
        
        internal static string strFacadeWallColumnPlural {
            get {
                return ResourceManager.GetString("strFacadeWallColumnPlural", resourceCulture);
            }
        }
        
        internal static string strFacadeWallGenitive {
            get {
                return ResourceManager.GetString("strFacadeWallGenitive", resourceCulture);
            }
        }
        
        internal static string strFacadeWallPlural {
            get {
                return ResourceManager.GetString("strFacadeWallPlural", resourceCulture);
            }
        }
        
        internal static string strFacadeWallRowPlural {
            get {
                return ResourceManager.GetString("strFacadeWallRowPlural", resourceCulture);
            }
        }
        
        internal static string strFacadeWallSingular {
            get {
                return ResourceManager.GetString("strFacadeWallSingular", resourceCulture);
            }
        }
        
        internal static string strFence {
            get {
                return ResourceManager.GetString("strFence", resourceCulture);
            }
        }
        
        internal static string strFenceDetailsFormat {
            get {
                return ResourceManager.GetString("strFenceDetailsFormat", resourceCulture);
            }
        }
        
        internal static string strFenceFileDescription {
            get {
                return ResourceManager.GetString("strFenceFileDescription", resourceCulture);
            }
        }
        
        internal static string strFencePlural {
            get {
                return ResourceManager.GetString("strFencePlural", resourceCulture);
            }
        }
        
        internal static string strFerroConcrete {
            get {
                return ResourceManager.GetString("strFerroConcrete", resourceCulture);
            }
        }
        
        internal static string strFilling {
            get {
                return ResourceManager.GetString("strFilling", resourceCulture);
            }
        }
        
        internal static string strFillingEmpty {
            get {
                return ResourceManager.GetString("strFillingEmpty", resourceCulture);
            }
        }
        
        internal static string strFillingFins {
            get {
                return ResourceManager.GetString("strFillingFins", resourceCulture);
            }
        }
        
        internal static string strFillingObject {
            get {
                return ResourceManager.GetString("strFillingObject", resourceCulture);
            }
        }
        
        internal static string strFillingSolid {
            get {
                return ResourceManager.GetString("strFillingSolid", resourceCulture);
            }
        }
        
        internal static string strFillPropertiesPageText {
            get {
                return ResourceManager.GetString("strFillPropertiesPageText", resourceCulture);
            }
        }
        
        internal static string strFixedHeight {
            get {
                return ResourceManager.GetString("strFixedHeight", resourceCulture);
            }
        }
        
        internal static string strFloorGenitive {
            get {
                return ResourceManager.GetString("strFloorGenitive", resourceCulture);
            }
        }
        
        internal static string strFloorPlural {
            get {
                return ResourceManager.GetString("strFloorPlural", resourceCulture);
            }
        }
        
        internal static string strFloorSingular {
            get {
                return ResourceManager.GetString("strFloorSingular", resourceCulture);
            }
        }
        
        internal static string strFluesCount {
            get {
                return ResourceManager.GetString("strFluesCount", resourceCulture);
            }
        }
        
        internal static string strFluesDimension {
            get {
                return ResourceManager.GetString("strFluesDimension", resourceCulture);
            }
        }
        
        internal static string strFoil {
            get {
                return ResourceManager.GetString("strFoil", resourceCulture);
            }
        }
        
        internal static string strFoilPlanView {
            get {
                return ResourceManager.GetString("strFoilPlanView", resourceCulture);
            }
        }
        
        internal static string strFoldRotating {
            get {
                return ResourceManager.GetString("strFoldRotating", resourceCulture);
            }
        }
        
        internal static string strFolds {
            get {
                return ResourceManager.GetString("strFolds", resourceCulture);
            }
        }
        
        internal static string strFormulaArea {
            get {
                return ResourceManager.GetString("strFormulaArea", resourceCulture);
            }
        }
        
        internal static string strFoundationPlural {
            get {
                return ResourceManager.GetString("strFoundationPlural", resourceCulture);
            }
        }
        
        internal static string strFoundations {
            get {
                return ResourceManager.GetString("strFoundations", resourceCulture);
            }
        }
        
        internal static string strFoundationSingular {
            get {
                return ResourceManager.GetString("strFoundationSingular", resourceCulture);
            }
        }
        
        internal static string strFoundationType {
            get {
                return ResourceManager.GetString("strFoundationType", resourceCulture);
            }
        }
        
        internal static string strFrameDepth {
            get {
                return ResourceManager.GetString("strFrameDepth", resourceCulture);
            }
        }
        
        internal static string strFrameMaterial {
            get {
                return ResourceManager.GetString("strFrameMaterial", resourceCulture);
            }
        }
        
        internal static string strFrameTexTransform {
            get {
                return ResourceManager.GetString("strFrameTexTransform", resourceCulture);
            }
        }
        
        internal static string strFrameType {
            get {
                return ResourceManager.GetString("strFrameType", resourceCulture);
            }
        }
        
        internal static string strFrameWidth {
            get {
                return ResourceManager.GetString("strFrameWidth", resourceCulture);
            }
        }
        
        internal static string strFullMeasurementSingular {
            get {
                return ResourceManager.GetString("strFullMeasurementSingular", resourceCulture);
            }
        }
        
        internal static string strGraphicsElement {
            get {
                return ResourceManager.GetString("strGraphicsElement", resourceCulture);
            }
        }
        
        internal static string strGrid {
            get {
                return ResourceManager.GetString("strGrid", resourceCulture);
            }
        }
        
        internal static string strHandrail {
            get {
                return ResourceManager.GetString("strHandrail", resourceCulture);
            }
        }
        
        internal static string strHandrailPlural {
            get {
                return ResourceManager.GetString("strHandrailPlural", resourceCulture);
            }
        }
        
        internal static string strHeight {
            get {
                return ResourceManager.GetString("strHeight", resourceCulture);
            }
        }
        
        internal static string strHeightAboveTerrain {
            get {
                return ResourceManager.GetString("strHeightAboveTerrain", resourceCulture);
            }
        }
        
        internal static string strHeightPositionType {
            get {
                return ResourceManager.GetString("strHeightPositionType", resourceCulture);
            }
        }
        
        internal static string strHinged {
            get {
                return ResourceManager.GetString("strHinged", resourceCulture);
            }
        }
        
        internal static string strHipRafter {
            get {
                return ResourceManager.GetString("strHipRafter", resourceCulture);
            }
        }
        
        internal static string strHoleGenitive {
            get {
                return ResourceManager.GetString("strHoleGenitive", resourceCulture);
            }
        }
        
        internal static string strHolePlural {
            get {
                return ResourceManager.GetString("strHolePlural", resourceCulture);
            }
        }
        
        internal static string strHoleSingular {
            get {
                return ResourceManager.GetString("strHoleSingular", resourceCulture);
            }
        }
        
        internal static string strHoriStabDefaultFile {
            get {
                return ResourceManager.GetString("strHoriStabDefaultFile", resourceCulture);
            }
        }
        
        internal static string strInferiorPurlin {
            get {
                return ResourceManager.GetString("strInferiorPurlin", resourceCulture);
            }
        }
        
        internal static string String1 {
            get {
                return ResourceManager.GetString("String1", resourceCulture);
            }
        }
        
        internal static string strInnerEdgeLineProps {
            get {
                return ResourceManager.GetString("strInnerEdgeLineProps", resourceCulture);
            }
        }
        
        internal static string strInsertFacade {
            get {
                return ResourceManager.GetString("strInsertFacade", resourceCulture);
            }
        }
        
        internal static string strInsertStoryAbove {
            get {
                return ResourceManager.GetString("strInsertStoryAbove", resourceCulture);
            }
        }
        
        internal static string strInsertStoryAboveCurrent {
            get {
                return ResourceManager.GetString("strInsertStoryAboveCurrent", resourceCulture);
            }
        }
        
        internal static string strInsertStoryBelow {
            get {
                return ResourceManager.GetString("strInsertStoryBelow", resourceCulture);
            }
        }
        
        internal static string strInsertStoryBelowCurrent {
            get {
                return ResourceManager.GetString("strInsertStoryBelowCurrent", resourceCulture);
            }
        }
        
        internal static string strInternalCladding {
            get {
                return ResourceManager.GetString("strInternalCladding", resourceCulture);
            }
        }
        
        internal static string strLabelProps {
            get {
                return ResourceManager.GetString("strLabelProps", resourceCulture);
            }
        }
        
        internal static string strLabels {
            get {
                return ResourceManager.GetString("strLabels", resourceCulture);
            }
        }
        
        internal static string strLayerNameBatton {
            get {
                return ResourceManager.GetString("strLayerNameBatton", resourceCulture);
            }
        }
        
        internal static string strLayerNameCeiling {
            get {
                return ResourceManager.GetString("strLayerNameCeiling", resourceCulture);
            }
        }
        
        internal static string strLayerNameConstructionBelow {
            get {
                return ResourceManager.GetString("strLayerNameConstructionBelow", resourceCulture);
            }
        }
        
        internal static string strLayerNameDamping {
            get {
                return ResourceManager.GetString("strLayerNameDamping", resourceCulture);
            }
        }
        
        internal static string strLayerNameDefault {
            get {
                return ResourceManager.GetString("strLayerNameDefault", resourceCulture);
            }
        }
        
        internal static string strLayerNamePlasterCarton {
            get {
                return ResourceManager.GetString("strLayerNamePlasterCarton", resourceCulture);
            }
        }
        
        internal static string strLayerNameStoneFloor {
            get {
                return ResourceManager.GetString("strLayerNameStoneFloor", resourceCulture);
            }
        }
        
        internal static string strLayoutDetailsFormat {
            get {
                return ResourceManager.GetString("strLayoutDetailsFormat", resourceCulture);
            }
        }
        
        internal static string strLayoutFileDescription {
            get {
                return ResourceManager.GetString("strLayoutFileDescription", resourceCulture);
            }
        }
        
        internal static string strLayoutProps {
            get {
                return ResourceManager.GetString("strLayoutProps", resourceCulture);
            }
        }
        
        internal static string strLayoutUnknown {
            get {
                return ResourceManager.GetString("strLayoutUnknown", resourceCulture);
            }
        }
        
        internal static string strLeft {
            get {
                return ResourceManager.GetString("strLeft", resourceCulture);
            }
        }
        
        internal static string strLeftHinge {
            get {
                return ResourceManager.GetString("strLeftHinge", resourceCulture);
            }
        }
        
        internal static string strLength {
            get {
                return ResourceManager.GetString("strLength", resourceCulture);
            }
        }
        
        internal static string strLengthUnitToken {
            get {
                return ResourceManager.GetString("strLengthUnitToken", resourceCulture);
            }
        }
        
        internal static string strLevel {
            get {
                return ResourceManager.GetString("strLevel", resourceCulture);
            }
        }
        
        internal static string strLineProps {
            get {
                return ResourceManager.GetString("strLineProps", resourceCulture);
            }
        }
        
        internal static string strLintelPlural {
            get {
                return ResourceManager.GetString("strLintelPlural", resourceCulture);
            }
        }
        
        internal static string strLintelTextureTransform {
            get {
                return ResourceManager.GetString("strLintelTextureTransform", resourceCulture);
            }
        }
        
        internal static string strLoadBearing {
            get {
                return ResourceManager.GetString("strLoadBearing", resourceCulture);
            }
        }
        
        internal static string strMaterial {
            get {
                return ResourceManager.GetString("strMaterial", resourceCulture);
            }
        }
        
        internal static string strMaterialDatabaseFileName {
            get {
                return ResourceManager.GetString("strMaterialDatabaseFileName", resourceCulture);
            }
        }
        
        internal static string strMaterialDatabaseRootName {
            get {
                return ResourceManager.GetString("strMaterialDatabaseRootName", resourceCulture);
            }
        }
        
        internal static string strMaterialDefaultsFileName {
            get {
                return ResourceManager.GetString("strMaterialDefaultsFileName", resourceCulture);
            }
        }
        
        internal static string strMaterialInside {
            get {
                return ResourceManager.GetString("strMaterialInside", resourceCulture);
            }
        }
        
        internal static string strMaterialOutside {
            get {
                return ResourceManager.GetString("strMaterialOutside", resourceCulture);
            }
        }
        
        internal static string strMatWallFaceBottom {
            get {
                return ResourceManager.GetString("strMatWallFaceBottom", resourceCulture);
            }
        }
        
        internal static string strMatWallFaceInner {
            get {
                return ResourceManager.GetString("strMatWallFaceInner", resourceCulture);
            }
        }
        
        internal static string strMatWallFaceOuter {
            get {
                return ResourceManager.GetString("strMatWallFaceOuter", resourceCulture);
            }
        }
        
        internal static string strMatWallFaceTop {
            get {
                return ResourceManager.GetString("strMatWallFaceTop", resourceCulture);
            }
        }
        
        internal static string strMeasureDecimalPlaces {
            get {
                return ResourceManager.GetString("strMeasureDecimalPlaces", resourceCulture);
            }
        }
        
        internal static string strMeasureGlobalUnit {
            get {
                return ResourceManager.GetString("strMeasureGlobalUnit", resourceCulture);
            }
        }
        
        internal static string strMeasurelineDir {
            get {
                return ResourceManager.GetString("strMeasurelineDir", resourceCulture);
            }
        }
        
        internal static string strMeasurelineLength {
            get {
                return ResourceManager.GetString("strMeasurelineLength", resourceCulture);
            }
        }
        
        internal static string strMeasureLineProps {
            get {
                return ResourceManager.GetString("strMeasureLineProps", resourceCulture);
            }
        }
        
        internal static string strMeasureLineRep {
            get {
                return ResourceManager.GetString("strMeasureLineRep", resourceCulture);
            }
        }
        
        internal static string strMeasureRoundLastPlace05 {
            get {
                return ResourceManager.GetString("strMeasureRoundLastPlace05", resourceCulture);
            }
        }
        
        internal static string strMeasureShowUnit {
            get {
                return ResourceManager.GetString("strMeasureShowUnit", resourceCulture);
            }
        }
        
        internal static string strMeasureTextProps {
            get {
                return ResourceManager.GetString("strMeasureTextProps", resourceCulture);
            }
        }
        
        internal static string strMeasureUnit {
            get {
                return ResourceManager.GetString("strMeasureUnit", resourceCulture);
            }
        }
        
        internal static string strMitreLeftAllowed {
            get {
                return ResourceManager.GetString("strMitreLeftAllowed", resourceCulture);
            }
        }
        
        internal static string strMitreRightAllowed {
            get {
                return ResourceManager.GetString("strMitreRightAllowed", resourceCulture);
            }
        }
        
        internal static string strMountingFormatEndClamps {
            get {
                return ResourceManager.GetString("strMountingFormatEndClamps", resourceCulture);
            }
        }
        
        internal static string strMountingFormatMidClamps {
            get {
                return ResourceManager.GetString("strMountingFormatMidClamps", resourceCulture);
            }
        }
        
        internal static string strMountingFormatModules {
            get {
                return ResourceManager.GetString("strMountingFormatModules", resourceCulture);
            }
        }
        
        internal static string strMountingFormatPeakPower {
            get {
                return ResourceManager.GetString("strMountingFormatPeakPower", resourceCulture);
            }
        }
        
        internal static string strMountingFormatProfileH {
            get {
                return ResourceManager.GetString("strMountingFormatProfileH", resourceCulture);
            }
        }
        
        internal static string strMountingFormatProfileV {
            get {
                return ResourceManager.GetString("strMountingFormatProfileV", resourceCulture);
            }
        }
        
        internal static string strMountingFormatRailClamps {
            get {
                return ResourceManager.GetString("strMountingFormatRailClamps", resourceCulture);
            }
        }
        
        internal static string strMountingFormatRoofHooks {
            get {
                return ResourceManager.GetString("strMountingFormatRoofHooks", resourceCulture);
            }
        }
        
        internal static string strMountingLineProps {
            get {
                return ResourceManager.GetString("strMountingLineProps", resourceCulture);
            }
        }
        
        internal static string strMoveBy {
            get {
                return ResourceManager.GetString("strMoveBy", resourceCulture);
            }
        }
        
        internal static string strMoveOpening {
            get {
                return ResourceManager.GetString("strMoveOpening", resourceCulture);
            }
        }
        
        internal static string strMoveWall {
            get {
                return ResourceManager.GetString("strMoveWall", resourceCulture);
            }
        }
        
        internal static string strMultiMeasure {
            get {
                return ResourceManager.GetString("strMultiMeasure", resourceCulture);
            }
        }
        
        internal static string strMultiMeasureTopViewOnly {
            get {
                return ResourceManager.GetString("strMultiMeasureTopViewOnly", resourceCulture);
            }
        }
        
        internal static string strName {
            get {
                return ResourceManager.GetString("strName", resourceCulture);
            }
        }
        
        internal static string strNameOwner {
            get {
                return ResourceManager.GetString("strNameOwner", resourceCulture);
            }
        }
        
        internal static string strNamePlanner {
            get {
                return ResourceManager.GetString("strNamePlanner", resourceCulture);
            }
        }
        
        internal static string strNameSite {
            get {
                return ResourceManager.GetString("strNameSite", resourceCulture);
            }
        }
        
        internal static string strNetAreaLower {
            get {
                return ResourceManager.GetString("strNetAreaLower", resourceCulture);
            }
        }
        
        internal static string strNetAreaUpper {
            get {
                return ResourceManager.GetString("strNetAreaUpper", resourceCulture);
            }
        }
        
        internal static string strNewBarHori {
            get {
                return ResourceManager.GetString("strNewBarHori", resourceCulture);
            }
        }
        
        internal static string strNewBarVert {
            get {
                return ResourceManager.GetString("strNewBarVert", resourceCulture);
            }
        }
        
        internal static string strNewContourPointTitle {
            get {
                return ResourceManager.GetString("strNewContourPointTitle", resourceCulture);
            }
        }
        
        internal static string strNewFoil {
            get {
                return ResourceManager.GetString("strNewFoil", resourceCulture);
            }
        }
        
        internal static string strNewStory {
            get {
                return ResourceManager.GetString("strNewStory", resourceCulture);
            }
        }
        
        internal static string strNoApartment {
            get {
                return ResourceManager.GetString("strNoApartment", resourceCulture);
            }
        }
        
        internal static string strNoMountingName {
            get {
                return ResourceManager.GetString("strNoMountingName", resourceCulture);
            }
        }
        
        internal static string strNoValidContour {
            get {
                return ResourceManager.GetString("strNoValidContour", resourceCulture);
            }
        }
        
        internal static string strObjectFile {
            get {
                return ResourceManager.GetString("strObjectFile", resourceCulture);
            }
        }
        
        internal static string strObjectGroupDetailsFormat {
            get {
                return ResourceManager.GetString("strObjectGroupDetailsFormat", resourceCulture);
            }
        }
        
        internal static string strObjectGroupFileDescription {
            get {
                return ResourceManager.GetString("strObjectGroupFileDescription", resourceCulture);
            }
        }
        
        internal static string strObjectGroupsPlural {
            get {
                return ResourceManager.GetString("strObjectGroupsPlural", resourceCulture);
            }
        }
        
        internal static string strObjectName {
            get {
                return ResourceManager.GetString("strObjectName", resourceCulture);
            }
        }
        
        internal static string strOnCladding {
            get {
                return ResourceManager.GetString("strOnCladding", resourceCulture);
            }
        }
        
        internal static string strOnConstruction {
            get {
                return ResourceManager.GetString("strOnConstruction", resourceCulture);
            }
        }
        
        internal static string strOpenIn3D {
            get {
                return ResourceManager.GetString("strOpenIn3D", resourceCulture);
            }
        }
        
        internal static string strOpeningConstructionDetailsFormat {
            get {
                return ResourceManager.GetString("strOpeningConstructionDetailsFormat", resourceCulture);
            }
        }
        
        internal static string strOpeningConstructionFileDescription {
            get {
                return ResourceManager.GetString("strOpeningConstructionFileDescription", resourceCulture);
            }
        }
        
        internal static string strOpeningConstructionUnknown {
            get {
                return ResourceManager.GetString("strOpeningConstructionUnknown", resourceCulture);
            }
        }
        
        internal static string strOpeningMeasuretextGenetive {
            get {
                return ResourceManager.GetString("strOpeningMeasuretextGenetive", resourceCulture);
            }
        }
        
        internal static string strOpeningMeasureTextPlural {
            get {
                return ResourceManager.GetString("strOpeningMeasureTextPlural", resourceCulture);
            }
        }
        
        internal static string strOpeningMeasureTextSingular {
            get {
                return ResourceManager.GetString("strOpeningMeasureTextSingular", resourceCulture);
            }
        }
        
        internal static string strOpeningProps {
            get {
                return ResourceManager.GetString("strOpeningProps", resourceCulture);
            }
        }
        
        internal static string strOuterEdgeLineProps {
            get {
                return ResourceManager.GetString("strOuterEdgeLineProps", resourceCulture);
            }
        }
        
        internal static string strOuterWall {
            get {
                return ResourceManager.GetString("strOuterWall", resourceCulture);
            }
        }
        
        internal static string strOuterWallPlural {
            get {
                return ResourceManager.GetString("strOuterWallPlural", resourceCulture);
            }
        }
        
        internal static string strOverlapBottom {
            get {
                return ResourceManager.GetString("strOverlapBottom", resourceCulture);
            }
        }
        
        internal static string strOverlapTop {
            get {
                return ResourceManager.GetString("strOverlapTop", resourceCulture);
            }
        }
        
        internal static string strPackingPiece {
            get {
                return ResourceManager.GetString("strPackingPiece", resourceCulture);
            }
        }
        
        internal static string strPanelingThickness {
            get {
                return ResourceManager.GetString("strPanelingThickness", resourceCulture);
            }
        }
        
        internal static string strParameter {
            get {
                return ResourceManager.GetString("strParameter", resourceCulture);
            }
        }
        
        internal static string strParameterFrame {
            get {
                return ResourceManager.GetString("strParameterFrame", resourceCulture);
            }
        }
        
        internal static string strParameterRaster {
            get {
                return ResourceManager.GetString("strParameterRaster", resourceCulture);
            }
        }
        
        internal static string strParapetHeight {
            get {
                return ResourceManager.GetString("strParapetHeight", resourceCulture);
            }
        }
        
        internal static string strPeakPower {
            get {
                return ResourceManager.GetString("strPeakPower", resourceCulture);
            }
        }
        
        internal static string strPoleDefaultFile {
            get {
                return ResourceManager.GetString("strPoleDefaultFile", resourceCulture);
            }
        }
        
        internal static string strPoleSettings {
            get {
                return ResourceManager.GetString("strPoleSettings", resourceCulture);
            }
        }
        
        internal static string strPoleSingular {
            get {
                return ResourceManager.GetString("strPoleSingular", resourceCulture);
            }
        }
        
        internal static string strPositionType {
            get {
                return ResourceManager.GetString("strPositionType", resourceCulture);
            }
        }
        
        internal static string strPowerFoil {
            get {
                return ResourceManager.GetString("strPowerFoil", resourceCulture);
            }
        }
        
        internal static string strPowerSymbolDetailsFormat {
            get {
                return ResourceManager.GetString("strPowerSymbolDetailsFormat", resourceCulture);
            }
        }
        
        internal static string strPowerSymbolUnknown {
            get {
                return ResourceManager.GetString("strPowerSymbolUnknown", resourceCulture);
            }
        }
        
        internal static string strPredefDefault {
            get {
                return ResourceManager.GetString("strPredefDefault", resourceCulture);
            }
        }
        
        internal static string strPredefFoldingDoor {
            get {
                return ResourceManager.GetString("strPredefFoldingDoor", resourceCulture);
            }
        }
        
        internal static string strPredefSlidingDoor {
            get {
                return ResourceManager.GetString("strPredefSlidingDoor", resourceCulture);
            }
        }
        
        internal static string strPrefix {
            get {
                return ResourceManager.GetString("strPrefix", resourceCulture);
            }
        }
        
        internal static string strProfile {
            get {
                return ResourceManager.GetString("strProfile", resourceCulture);
            }
        }
        
        internal static string strProfileBars {
            get {
                return ResourceManager.GetString("strProfileBars", resourceCulture);
            }
        }
        
        internal static string strProfileCasement {
            get {
                return ResourceManager.GetString("strProfileCasement", resourceCulture);
            }
        }
        
        internal static string strProfileDetailsFormat {
            get {
                return ResourceManager.GetString("strProfileDetailsFormat", resourceCulture);
            }
        }
        
        internal static string strProfileFileDescription {
            get {
                return ResourceManager.GetString("strProfileFileDescription", resourceCulture);
            }
        }
        
        internal static string strProfileFrame {
            get {
                return ResourceManager.GetString("strProfileFrame", resourceCulture);
            }
        }
        
        internal static string strProfileUnknown {
            get {
                return ResourceManager.GetString("strProfileUnknown", resourceCulture);
            }
        }
        
        internal static string strProjectOwner {
            get {
                return ResourceManager.GetString("strProjectOwner", resourceCulture);
            }
        }
        
        internal static string strProjectPlanner {
            get {
                return ResourceManager.GetString("strProjectPlanner", resourceCulture);
            }
        }
        
        internal static string strProjectSettingsTitle {
            get {
                return ResourceManager.GetString("strProjectSettingsTitle", resourceCulture);
            }
        }
        
        internal static string strProjectSite {
            get {
                return ResourceManager.GetString("strProjectSite", resourceCulture);
            }
        }
        
        internal static string strRabbetBottom {
            get {
                return ResourceManager.GetString("strRabbetBottom", resourceCulture);
            }
        }
        
        internal static string strRabbetDepth {
            get {
                return ResourceManager.GetString("strRabbetDepth", resourceCulture);
            }
        }
        
        internal static string strRabbetLeft {
            get {
                return ResourceManager.GetString("strRabbetLeft", resourceCulture);
            }
        }
        
        internal static string strRabbetRight {
            get {
                return ResourceManager.GetString("strRabbetRight", resourceCulture);
            }
        }
        
        internal static string strRabbetTop {
            get {
                return ResourceManager.GetString("strRabbetTop", resourceCulture);
            }
        }
        
        internal static string strRabbetType {
            get {
                return ResourceManager.GetString("strRabbetType", resourceCulture);
            }
        }
        
        internal static string strRafter {
            get {
                return ResourceManager.GetString("strRafter", resourceCulture);
            }
        }
        
        internal static string strRailingDetailsFormat {
            get {
                return ResourceManager.GetString("strRailingDetailsFormat", resourceCulture);
            }
        }
        
        internal static string strRailingFileDescription {
            get {
                return ResourceManager.GetString("strRailingFileDescription", resourceCulture);
            }
        }
        
        internal static string strRailingProps {
            get {
                return ResourceManager.GetString("strRailingProps", resourceCulture);
            }
        }
        
        internal static string strRailingSegmentPlural {
            get {
                return ResourceManager.GetString("strRailingSegmentPlural", resourceCulture);
            }
        }
        
        internal static string strRememberProps {
            get {
                return ResourceManager.GetString("strRememberProps", resourceCulture);
            }
        }
        
        internal static string strRemoveMutatorChunk {
            get {
                return ResourceManager.GetString("strRemoveMutatorChunk", resourceCulture);
            }
        }
        
        internal static string strReportPostalCodeOwner {
            get {
                return ResourceManager.GetString("strReportPostalCodeOwner", resourceCulture);
            }
        }
        
        internal static string strReportPostalCodePlanner {
            get {
                return ResourceManager.GetString("strReportPostalCodePlanner", resourceCulture);
            }
        }
        
        internal static string strReportPostalCodeSite {
            get {
                return ResourceManager.GetString("strReportPostalCodeSite", resourceCulture);
            }
        }
        
        internal static string strRepresentationProps {
            get {
                return ResourceManager.GetString("strRepresentationProps", resourceCulture);
            }
        }
        
        internal static string strRepType {
            get {
                return ResourceManager.GetString("strRepType", resourceCulture);
            }
        }
        
        internal static string strRevealAngles {
            get {
                return ResourceManager.GetString("strRevealAngles", resourceCulture);
            }
        }
        
        internal static string strRevealBottomVertical {
            get {
                return ResourceManager.GetString("strRevealBottomVertical", resourceCulture);
            }
        }
        
        internal static string strRevealDepth {
            get {
                return ResourceManager.GetString("strRevealDepth", resourceCulture);
            }
        }
        
        internal static string strRevealLineProps {
            get {
                return ResourceManager.GetString("strRevealLineProps", resourceCulture);
            }
        }
        
        internal static string strRevealTopHorizontal {
            get {
                return ResourceManager.GetString("strRevealTopHorizontal", resourceCulture);
            }
        }
        
        internal static string strRevealTypes {
            get {
                return ResourceManager.GetString("strRevealTypes", resourceCulture);
            }
        }
        
        internal static string strRidgeHeight {
            get {
                return ResourceManager.GetString("strRidgeHeight", resourceCulture);
            }
        }
        
        internal static string strRidgePurlin {
            get {
                return ResourceManager.GetString("strRidgePurlin", resourceCulture);
            }
        }
        
        internal static string strRight {
            get {
                return ResourceManager.GetString("strRight", resourceCulture);
            }
        }
        
        internal static string strRoofDialogTitle {
            get {
                return ResourceManager.GetString("strRoofDialogTitle", resourceCulture);
            }
        }
        
        internal static string strRoofGenitive {
            get {
                return ResourceManager.GetString("strRoofGenitive", resourceCulture);
            }
        }
        
        internal static string strRoofMounting {
            get {
                return ResourceManager.GetString("strRoofMounting", resourceCulture);
            }
        }
        
        internal static string strRoofPlural {
            get {
                return ResourceManager.GetString("strRoofPlural", resourceCulture);
            }
        }
        
        internal static string strRoofSingular {
            get {
                return ResourceManager.GetString("strRoofSingular", resourceCulture);
            }
        }
        
        internal static string strRoofWindowGenitive {
            get {
                return ResourceManager.GetString("strRoofWindowGenitive", resourceCulture);
            }
        }
        
        internal static string strRoofWindowPlural {
            get {
                return ResourceManager.GetString("strRoofWindowPlural", resourceCulture);
            }
        }
        
        internal static string strRoofWindowSingular {
            get {
                return ResourceManager.GetString("strRoofWindowSingular", resourceCulture);
            }
        }
        
        internal static string strRoomAreaContribution000 {
            get {
                return ResourceManager.GetString("strRoomAreaContribution000", resourceCulture);
            }
        }
        
        internal static string strRoomAreaContribution025 {
            get {
                return ResourceManager.GetString("strRoomAreaContribution025", resourceCulture);
            }
        }
        
        internal static string strRoomAreaContribution050 {
            get {
                return ResourceManager.GetString("strRoomAreaContribution050", resourceCulture);
            }
        }
        
        internal static string strRoomAreaContribution100 {
            get {
                return ResourceManager.GetString("strRoomAreaContribution100", resourceCulture);
            }
        }
        
        internal static string strRoomBoundaryTypeA {
            get {
                return ResourceManager.GetString("strRoomBoundaryTypeA", resourceCulture);
            }
        }
        
        internal static string strRoomBoundaryTypeB {
            get {
                return ResourceManager.GetString("strRoomBoundaryTypeB", resourceCulture);
            }
        }
        
        internal static string strRoomBoundaryTypeC {
            get {
                return ResourceManager.GetString("strRoomBoundaryTypeC", resourceCulture);
            }
        }
        
        internal static string strRoomGenitive {
            get {
                return ResourceManager.GetString("strRoomGenitive", resourceCulture);
            }
        }
        
        internal static string strRoomLabelApartment {
            get {
                return ResourceManager.GetString("strRoomLabelApartment", resourceCulture);
            }
        }
        
        internal static string strRoomLabelContourVolume {
            get {
                return ResourceManager.GetString("strRoomLabelContourVolume", resourceCulture);
            }
        }
        
        internal static string strRoomLabelDin277AreaUsage {
            get {
                return ResourceManager.GetString("strRoomLabelDin277AreaUsage", resourceCulture);
            }
        }
        
        internal static string strRoomLabelDin277NetAreaLower {
            get {
                return ResourceManager.GetString("strRoomLabelDin277NetAreaLower", resourceCulture);
            }
        }
        
        internal static string strRoomLabelDin277NetAreaSum {
            get {
                return ResourceManager.GetString("strRoomLabelDin277NetAreaSum", resourceCulture);
            }
        }
        
        internal static string strRoomLabelDin277NetAreaUpper {
            get {
                return ResourceManager.GetString("strRoomLabelDin277NetAreaUpper", resourceCulture);
            }
        }
        
        internal static string strRoomLabelDin277NetVolume {
            get {
                return ResourceManager.GetString("strRoomLabelDin277NetVolume", resourceCulture);
            }
        }
        
        internal static string strRoomLabelFloorArea {
            get {
                return ResourceManager.GetString("strRoomLabelFloorArea", resourceCulture);
            }
        }
        
        internal static string strRoomLabelFloorOutline {
            get {
                return ResourceManager.GetString("strRoomLabelFloorOutline", resourceCulture);
            }
        }
        
        internal static string strRoomLabelName {
            get {
                return ResourceManager.GetString("strRoomLabelName", resourceCulture);
            }
        }
        
        internal static string strRoomLabelNotice {
            get {
                return ResourceManager.GetString("strRoomLabelNotice", resourceCulture);
            }
        }
        
        internal static string strRoomLabelPrefixArea01 {
            get {
                return ResourceManager.GetString("strRoomLabelPrefixArea01", resourceCulture);
            }
        }
        
        internal static string strRoomLabelPrefixArea02 {
            get {
                return ResourceManager.GetString("strRoomLabelPrefixArea02", resourceCulture);
            }
        }
        
        internal static string strRoomLabelPrefixOutline01 {
            get {
                return ResourceManager.GetString("strRoomLabelPrefixOutline01", resourceCulture);
            }
        }
        
        internal static string strRoomLabelPrefixOutline02 {
            get {
                return ResourceManager.GetString("strRoomLabelPrefixOutline02", resourceCulture);
            }
        }
        
        internal static string strRoomLabelPrefixVolume01 {
            get {
                return ResourceManager.GetString("strRoomLabelPrefixVolume01", resourceCulture);
            }
        }
        
        internal static string strRoomLabelPrefixVolume02 {
            get {
                return ResourceManager.GetString("strRoomLabelPrefixVolume02", resourceCulture);
            }
        }
        
        internal static string strRoomLabelWoFlVArea {
            get {
                return ResourceManager.GetString("strRoomLabelWoFlVArea", resourceCulture);
            }
        }
        
        internal static string strRoomLabelWoFlVAreaType {
            get {
                return ResourceManager.GetString("strRoomLabelWoFlVAreaType", resourceCulture);
            }
        }
        
        internal static string strRoomPlural {
            get {
                return ResourceManager.GetString("strRoomPlural", resourceCulture);
            }
        }
        
        internal static string strRoomSingular {
            get {
                return ResourceManager.GetString("strRoomSingular", resourceCulture);
            }
        }
        
        internal static string strRoomSolids {
            get {
                return ResourceManager.GetString("strRoomSolids", resourceCulture);
            }
        }
        
        internal static string strRoomTextGenitive {
            get {
                return ResourceManager.GetString("strRoomTextGenitive", resourceCulture);
            }
        }
        
        internal static string strRoomTextPlural {
            get {
                return ResourceManager.GetString("strRoomTextPlural", resourceCulture);
            }
        }
        
        internal static string strRoomTextSingular {
            get {
                return ResourceManager.GetString("strRoomTextSingular", resourceCulture);
            }
        }
        
        internal static string strRotation {
            get {
                return ResourceManager.GetString("strRotation", resourceCulture);
            }
        }
        
        internal static string strRowElementPlural {
            get {
                return ResourceManager.GetString("strRowElementPlural", resourceCulture);
            }
        }
        
        internal static string strScaleShutterObject {
            get {
                return ResourceManager.GetString("strScaleShutterObject", resourceCulture);
            }
        }
        
        internal static string strSegmentLength {
            get {
                return ResourceManager.GetString("strSegmentLength", resourceCulture);
            }
        }
        
        internal static string strSeparator {
            get {
                return ResourceManager.GetString("strSeparator", resourceCulture);
            }
        }
        
        internal static string strShowFinishedSillTHeight {
            get {
                return ResourceManager.GetString("strShowFinishedSillTHeight", resourceCulture);
            }
        }
        
        internal static string strShowMeasure {
            get {
                return ResourceManager.GetString("strShowMeasure", resourceCulture);
            }
        }
        
        internal static string strShowSillText {
            get {
                return ResourceManager.GetString("strShowSillText", resourceCulture);
            }
        }
        
        internal static string strShowSymbol {
            get {
                return ResourceManager.GetString("strShowSymbol", resourceCulture);
            }
        }
        
        internal static string strShutterDepth {
            get {
                return ResourceManager.GetString("strShutterDepth", resourceCulture);
            }
        }
        
        internal static string strShutterFile {
            get {
                return ResourceManager.GetString("strShutterFile", resourceCulture);
            }
        }
        
        internal static string strShutterFilePorch {
            get {
                return ResourceManager.GetString("strShutterFilePorch", resourceCulture);
            }
        }
        
        internal static string strShutterHeight {
            get {
                return ResourceManager.GetString("strShutterHeight", resourceCulture);
            }
        }
        
        internal static string strShutterMaterial {
            get {
                return ResourceManager.GetString("strShutterMaterial", resourceCulture);
            }
        }
        
        internal static string strShutterOffsetDepth {
            get {
                return ResourceManager.GetString("strShutterOffsetDepth", resourceCulture);
            }
        }
        
        internal static string strShutterOverlap {
            get {
                return ResourceManager.GetString("strShutterOverlap", resourceCulture);
            }
        }
        
        internal static string strShutterOverlapPorch {
            get {
                return ResourceManager.GetString("strShutterOverlapPorch", resourceCulture);
            }
        }
        
        internal static string strShutterPlural {
            get {
                return ResourceManager.GetString("strShutterPlural", resourceCulture);
            }
        }
        
        internal static string strShutterType {
            get {
                return ResourceManager.GetString("strShutterType", resourceCulture);
            }
        }
        
        internal static string strSillInside {
            get {
                return ResourceManager.GetString("strSillInside", resourceCulture);
            }
        }
        
        internal static string strSillOutside {
            get {
                return ResourceManager.GetString("strSillOutside", resourceCulture);
            }
        }
        
        internal static string strSillProps {
            get {
                return ResourceManager.GetString("strSillProps", resourceCulture);
            }
        }
        
        internal static string strSillTextGenitive {
            get {
                return ResourceManager.GetString("strSillTextGenitive", resourceCulture);
            }
        }
        
        internal static string strSillTextPlural {
            get {
                return ResourceManager.GetString("strSillTextPlural", resourceCulture);
            }
        }
        
        internal static string strSillTextSingular {
            get {
                return ResourceManager.GetString("strSillTextSingular", resourceCulture);
            }
        }
        
        internal static string strSingleLeafLeftHinge {
            get {
                return ResourceManager.GetString("strSingleLeafLeftHinge", resourceCulture);
            }
        }
        
        internal static string strSingleLeafRightHinge {
            get {
                return ResourceManager.GetString("strSingleLeafRightHinge", resourceCulture);
            }
        }
        
        internal static string strSolarAreaFillProps {
            get {
                return ResourceManager.GetString("strSolarAreaFillProps", resourceCulture);
            }
        }
        
        internal static string strSolarAreaLineProps {
            get {
                return ResourceManager.GetString("strSolarAreaLineProps", resourceCulture);
            }
        }
        
        internal static string strSolarCollector {
            get {
                return ResourceManager.GetString("strSolarCollector", resourceCulture);
            }
        }
        
        internal static string strSolarHoleFillProps {
            get {
                return ResourceManager.GetString("strSolarHoleFillProps", resourceCulture);
            }
        }
        
        internal static string strSolarHoleLineProps {
            get {
                return ResourceManager.GetString("strSolarHoleLineProps", resourceCulture);
            }
        }
        
        internal static string strSolarModule {
            get {
                return ResourceManager.GetString("strSolarModule", resourceCulture);
            }
        }
        
        internal static string strSolarPanelGenitive {
            get {
                return ResourceManager.GetString("strSolarPanelGenitive", resourceCulture);
            }
        }
        
        internal static string strSolarPanelPlural {
            get {
                return ResourceManager.GetString("strSolarPanelPlural", resourceCulture);
            }
        }
        
        internal static string strSolarPanelSingular {
            get {
                return ResourceManager.GetString("strSolarPanelSingular", resourceCulture);
            }
        }
        
        internal static string strSolarPlantGenitive {
            get {
                return ResourceManager.GetString("strSolarPlantGenitive", resourceCulture);
            }
        }
        
        internal static string strSolarPlantPlural {
            get {
                return ResourceManager.GetString("strSolarPlantPlural", resourceCulture);
            }
        }
        
        internal static string strSolarPlantSingular {
            get {
                return ResourceManager.GetString("strSolarPlantSingular", resourceCulture);
            }
        }
        
        internal static string strSolidConstructionGenitive {
            get {
                return ResourceManager.GetString("strSolidConstructionGenitive", resourceCulture);
            }
        }
        
        internal static string strSolidConstructionPlural {
            get {
                return ResourceManager.GetString("strSolidConstructionPlural", resourceCulture);
            }
        }
        
        internal static string strSolidConstructionSingular {
            get {
                return ResourceManager.GetString("strSolidConstructionSingular", resourceCulture);
            }
        }
        
        internal static string strSolidDetailsFormat {
            get {
                return ResourceManager.GetString("strSolidDetailsFormat", resourceCulture);
            }
        }
        
        internal static string strSolidFileDescription {
            get {
                return ResourceManager.GetString("strSolidFileDescription", resourceCulture);
            }
        }
        
        internal static string strSolidSubtractionGenitive {
            get {
                return ResourceManager.GetString("strSolidSubtractionGenitive", resourceCulture);
            }
        }
        
        internal static string strSolidSubtractionPathPlural {
            get {
                return ResourceManager.GetString("strSolidSubtractionPathPlural", resourceCulture);
            }
        }
        
        internal static string strSolidSubtractionPlural {
            get {
                return ResourceManager.GetString("strSolidSubtractionPlural", resourceCulture);
            }
        }
        
        internal static string strSolidSubtractionSingular {
            get {
                return ResourceManager.GetString("strSolidSubtractionSingular", resourceCulture);
            }
        }
        
        internal static string strSolidUnknown {
            get {
                return ResourceManager.GetString("strSolidUnknown", resourceCulture);
            }
        }
        
        internal static string strStair {
            get {
                return ResourceManager.GetString("strStair", resourceCulture);
            }
        }
        
        internal static string strStairs {
            get {
                return ResourceManager.GetString("strStairs", resourceCulture);
            }
        }
        
        internal static string strStairTextGenitive {
            get {
                return ResourceManager.GetString("strStairTextGenitive", resourceCulture);
            }
        }
        
        internal static string strStairTextPlural {
            get {
                return ResourceManager.GetString("strStairTextPlural", resourceCulture);
            }
        }
        
        internal static string strStairTextSingular {
            get {
                return ResourceManager.GetString("strStairTextSingular", resourceCulture);
            }
        }
        
        internal static string strStatusChooseContour {
            get {
                return ResourceManager.GetString("strStatusChooseContour", resourceCulture);
            }
        }
        
        internal static string strStoryGenitive {
            get {
                return ResourceManager.GetString("strStoryGenitive", resourceCulture);
            }
        }
        
        internal static string strStoryPlural {
            get {
                return ResourceManager.GetString("strStoryPlural", resourceCulture);
            }
        }
        
        internal static string strStorySingular {
            get {
                return ResourceManager.GetString("strStorySingular", resourceCulture);
            }
        }
        
        internal static string strStripFoundationGenetive {
            get {
                return ResourceManager.GetString("strStripFoundationGenetive", resourceCulture);
            }
        }
        
        internal static string strStripFoundationPlural {
            get {
                return ResourceManager.GetString("strStripFoundationPlural", resourceCulture);
            }
        }
        
        internal static string strStripFoundationSingular {
            get {
                return ResourceManager.GetString("strStripFoundationSingular", resourceCulture);
            }
        }
        
        internal static string strSubCategoryDoorConstructions {
            get {
                return ResourceManager.GetString("strSubCategoryDoorConstructions", resourceCulture);
            }
        }
        
        internal static string strSubCategoryDoors {
            get {
                return ResourceManager.GetString("strSubCategoryDoors", resourceCulture);
            }
        }
        
        internal static string strSubCategoryLayouts {
            get {
                return ResourceManager.GetString("strSubCategoryLayouts", resourceCulture);
            }
        }
        
        internal static string strSubCategoryRoofWindows {
            get {
                return ResourceManager.GetString("strSubCategoryRoofWindows", resourceCulture);
            }
        }
        
        internal static string strSubCategorySolarPanels {
            get {
                return ResourceManager.GetString("strSubCategorySolarPanels", resourceCulture);
            }
        }
        
        internal static string strSubCategoryWindowConstructions {
            get {
                return ResourceManager.GetString("strSubCategoryWindowConstructions", resourceCulture);
            }
        }
        
        internal static string strSubCategoryWindows {
            get {
                return ResourceManager.GetString("strSubCategoryWindows", resourceCulture);
            }
        }
        
        internal static string strSuperscriptLastPlace {
            get {
                return ResourceManager.GetString("strSuperscriptLastPlace", resourceCulture);
            }
        }
        
        internal static string strSupportEllipse {
            get {
                return ResourceManager.GetString("strSupportEllipse", resourceCulture);
            }
        }
        
        internal static string strSupportGenitive {
            get {
                return ResourceManager.GetString("strSupportGenitive", resourceCulture);
            }
        }
        
        internal static string strSupportPlural {
            get {
                return ResourceManager.GetString("strSupportPlural", resourceCulture);
            }
        }
        
        internal static string strSupportRect {
            get {
                return ResourceManager.GetString("strSupportRect", resourceCulture);
            }
        }
        
        internal static string strSupports {
            get {
                return ResourceManager.GetString("strSupports", resourceCulture);
            }
        }
        
        internal static string strSupportSingular {
            get {
                return ResourceManager.GetString("strSupportSingular", resourceCulture);
            }
        }
        
        internal static string strSupportType {
            get {
                return ResourceManager.GetString("strSupportType", resourceCulture);
            }
        }
        
        internal static string strSurface {
            get {
                return ResourceManager.GetString("strSurface", resourceCulture);
            }
        }
        
        internal static string strSymbol {
            get {
                return ResourceManager.GetString("strSymbol", resourceCulture);
            }
        }
        
        internal static string strTerrain {
            get {
                return ResourceManager.GetString("strTerrain", resourceCulture);
            }
        }
        
        internal static string strTerrainArea {
            get {
                return ResourceManager.GetString("strTerrainArea", resourceCulture);
            }
        }
        
        internal static string strTerrainDlgTitle {
            get {
                return ResourceManager.GetString("strTerrainDlgTitle", resourceCulture);
            }
        }
        
        internal static string strTerrainElement {
            get {
                return ResourceManager.GetString("strTerrainElement", resourceCulture);
            }
        }
        
        internal static string strTerrainElementBed {
            get {
                return ResourceManager.GetString("strTerrainElementBed", resourceCulture);
            }
        }
        
        internal static string strTerrainElementPath {
            get {
                return ResourceManager.GetString("strTerrainElementPath", resourceCulture);
            }
        }
        
        internal static string strTerrainElementTerrace {
            get {
                return ResourceManager.GetString("strTerrainElementTerrace", resourceCulture);
            }
        }
        
        internal static string strTerrainElementWater {
            get {
                return ResourceManager.GetString("strTerrainElementWater", resourceCulture);
            }
        }
        
        internal static string strTerrainFormBank {
            get {
                return ResourceManager.GetString("strTerrainFormBank", resourceCulture);
            }
        }
        
        internal static string strTerrainFormDrain {
            get {
                return ResourceManager.GetString("strTerrainFormDrain", resourceCulture);
            }
        }
        
        internal static string strTerrainFormHeightLinePlural {
            get {
                return ResourceManager.GetString("strTerrainFormHeightLinePlural", resourceCulture);
            }
        }
        
        internal static string strTerrainFormHeightPointPlural {
            get {
                return ResourceManager.GetString("strTerrainFormHeightPointPlural", resourceCulture);
            }
        }
        
        internal static string strTerrainFormHill {
            get {
                return ResourceManager.GetString("strTerrainFormHill", resourceCulture);
            }
        }
        
        internal static string strTerrainFormHollow {
            get {
                return ResourceManager.GetString("strTerrainFormHollow", resourceCulture);
            }
        }
        
        internal static string strTerrainFormPlateau {
            get {
                return ResourceManager.GetString("strTerrainFormPlateau", resourceCulture);
            }
        }
        
        internal static string strTerrainFormSlope {
            get {
                return ResourceManager.GetString("strTerrainFormSlope", resourceCulture);
            }
        }
        
        internal static string strTerrainHeightGenitive {
            get {
                return ResourceManager.GetString("strTerrainHeightGenitive", resourceCulture);
            }
        }
        
        internal static string strTerrainHeightPlural {
            get {
                return ResourceManager.GetString("strTerrainHeightPlural", resourceCulture);
            }
        }
        
        internal static string strTerrainHeightTextSingular {
            get {
                return ResourceManager.GetString("strTerrainHeightTextSingular", resourceCulture);
            }
        }
        
        internal static string strTerrainShaper {
            get {
                return ResourceManager.GetString("strTerrainShaper", resourceCulture);
            }
        }
        
        internal static string strTextureTransform {
            get {
                return ResourceManager.GetString("strTextureTransform", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectOwnerName {
            get {
                return ResourceManager.GetString("strTextVarProjectOwnerName", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectOwnerPostalCode {
            get {
                return ResourceManager.GetString("strTextVarProjectOwnerPostalCode", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectOwnerRemarks {
            get {
                return ResourceManager.GetString("strTextVarProjectOwnerRemarks", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectOwnerStreet1 {
            get {
                return ResourceManager.GetString("strTextVarProjectOwnerStreet1", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectOwnerStreet2 {
            get {
                return ResourceManager.GetString("strTextVarProjectOwnerStreet2", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectOwnerTitle {
            get {
                return ResourceManager.GetString("strTextVarProjectOwnerTitle", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectOwnerTown {
            get {
                return ResourceManager.GetString("strTextVarProjectOwnerTown", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectOwnerTownOnly {
            get {
                return ResourceManager.GetString("strTextVarProjectOwnerTownOnly", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectPlannerName {
            get {
                return ResourceManager.GetString("strTextVarProjectPlannerName", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectPlannerPostalCode {
            get {
                return ResourceManager.GetString("strTextVarProjectPlannerPostalCode", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectPlannerRemarks {
            get {
                return ResourceManager.GetString("strTextVarProjectPlannerRemarks", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectPlannerStreet1 {
            get {
                return ResourceManager.GetString("strTextVarProjectPlannerStreet1", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectPlannerStreet2 {
            get {
                return ResourceManager.GetString("strTextVarProjectPlannerStreet2", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectPlannerTitle {
            get {
                return ResourceManager.GetString("strTextVarProjectPlannerTitle", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectPlannerTown {
            get {
                return ResourceManager.GetString("strTextVarProjectPlannerTown", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectPlannerTownOnly {
            get {
                return ResourceManager.GetString("strTextVarProjectPlannerTownOnly", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectSiteName {
            get {
                return ResourceManager.GetString("strTextVarProjectSiteName", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectSitePostalCode {
            get {
                return ResourceManager.GetString("strTextVarProjectSitePostalCode", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectSiteRemarks {
            get {
                return ResourceManager.GetString("strTextVarProjectSiteRemarks", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectSiteStreet1 {
            get {
                return ResourceManager.GetString("strTextVarProjectSiteStreet1", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectSiteStreet2 {
            get {
                return ResourceManager.GetString("strTextVarProjectSiteStreet2", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectSiteTitle {
            get {
                return ResourceManager.GetString("strTextVarProjectSiteTitle", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectSiteTown {
            get {
                return ResourceManager.GetString("strTextVarProjectSiteTown", resourceCulture);
            }
        }
        
        internal static string strTextVarProjectSiteTownOnly {
            get {
                return ResourceManager.GetString("strTextVarProjectSiteTownOnly", resourceCulture);
            }
        }
        
        internal static string strThickness {
            get {
                return ResourceManager.GetString("strThickness", resourceCulture);
            }
        }
        
        internal static string strTitleOwner {
            get {
                return ResourceManager.GetString("strTitleOwner", resourceCulture);
            }
        }
        
        internal static string strTitlePlanner {
            get {
                return ResourceManager.GetString("strTitlePlanner", resourceCulture);
            }
        }
        
        internal static string strTop {
            get {
                return ResourceManager.GetString("strTop", resourceCulture);
            }
        }
        
        internal static string strTopViewFillProps {
            get {
                return ResourceManager.GetString("strTopViewFillProps", resourceCulture);
            }
        }
        
        internal static string strTopViewLineProps {
            get {
                return ResourceManager.GetString("strTopViewLineProps", resourceCulture);
            }
        }
        
        internal static string strTownOwner {
            get {
                return ResourceManager.GetString("strTownOwner", resourceCulture);
            }
        }
        
        internal static string strTownPlanner {
            get {
                return ResourceManager.GetString("strTownPlanner", resourceCulture);
            }
        }
        
        internal static string strTownSite {
            get {
                return ResourceManager.GetString("strTownSite", resourceCulture);
            }
        }
        
        internal static string strTransfer {
            get {
                return ResourceManager.GetString("strTransfer", resourceCulture);
            }
        }
        
        internal static string strTrimmerJoist {
            get {
                return ResourceManager.GetString("strTrimmerJoist", resourceCulture);
            }
        }
        
        internal static string strUpdateProgressClippingFormat {
            get {
                return ResourceManager.GetString("strUpdateProgressClippingFormat", resourceCulture);
            }
        }
        
        internal static string strUpdateProgressClippingTitle {
            get {
                return ResourceManager.GetString("strUpdateProgressClippingTitle", resourceCulture);
            }
        }
        
        internal static string strUpdateProgressGlobalClipping {
            get {
                return ResourceManager.GetString("strUpdateProgressGlobalClipping", resourceCulture);
            }
        }
        
        internal static string strUpdateProgressInitializing {
            get {
                return ResourceManager.GetString("strUpdateProgressInitializing", resourceCulture);
            }
        }
        
        internal static string strUseLayoutBearing {
            get {
                return ResourceManager.GetString("strUseLayoutBearing", resourceCulture);
            }
        }
        
        internal static string strUseMaterialFillProps {
            get {
                return ResourceManager.GetString("strUseMaterialFillProps", resourceCulture);
            }
        }
        
        internal static string strUseMeasureProps {
            get {
                return ResourceManager.GetString("strUseMeasureProps", resourceCulture);
            }
        }
        
        internal static string strUserMaterialsFileName {
            get {
                return ResourceManager.GetString("strUserMaterialsFileName", resourceCulture);
            }
        }
        
        internal static string strValleyBoard {
            get {
                return ResourceManager.GetString("strValleyBoard", resourceCulture);
            }
        }
        
        internal static string strValleyRafter {
            get {
                return ResourceManager.GetString("strValleyRafter", resourceCulture);
            }
        }
        
        internal static string strVentilation {
            get {
                return ResourceManager.GetString("strVentilation", resourceCulture);
            }
        }
        
        internal static string strVentilationWith {
            get {
                return ResourceManager.GetString("strVentilationWith", resourceCulture);
            }
        }
        
        internal static string strVertStabDefaultFile {
            get {
                return ResourceManager.GetString("strVertStabDefaultFile", resourceCulture);
            }
        }
        
        internal static string strVolumeUnitToken {
            get {
                return ResourceManager.GetString("strVolumeUnitToken", resourceCulture);
            }
        }
        
        internal static string strWall {
            get {
                return ResourceManager.GetString("strWall", resourceCulture);
            }
        }
        
        internal static string strWallAdjusted {
            get {
                return ResourceManager.GetString("strWallAdjusted", resourceCulture);
            }
        }
        
        internal static string strWallAutoHeight {
            get {
                return ResourceManager.GetString("strWallAutoHeight", resourceCulture);
            }
        }
        
        internal static string strWallFaceLineProps {
            get {
                return ResourceManager.GetString("strWallFaceLineProps", resourceCulture);
            }
        }
        
        internal static string strWallGenitive {
            get {
                return ResourceManager.GetString("strWallGenitive", resourceCulture);
            }
        }
        
        internal static string strWallLength {
            get {
                return ResourceManager.GetString("strWallLength", resourceCulture);
            }
        }
        
        internal static string strWallPlural {
            get {
                return ResourceManager.GetString("strWallPlural", resourceCulture);
            }
        }
        
        internal static string strWallSingular {
            get {
                return ResourceManager.GetString("strWallSingular", resourceCulture);
            }
        }
        
        internal static string strWallType {
            get {
                return ResourceManager.GetString("strWallType", resourceCulture);
            }
        }
        
        internal static string strWallTypeCarryingInner {
            get {
                return ResourceManager.GetString("strWallTypeCarryingInner", resourceCulture);
            }
        }
        
        internal static string strWallTypeDormer {
            get {
                return ResourceManager.GetString("strWallTypeDormer", resourceCulture);
            }
        }
        
        internal static string strWallTypeLightWeight {
            get {
                return ResourceManager.GetString("strWallTypeLightWeight", resourceCulture);
            }
        }
        
        internal static string strWallTypeMoveable {
            get {
                return ResourceManager.GetString("strWallTypeMoveable", resourceCulture);
            }
        }
        
        internal static string strWallTypeNotCarryingInner {
            get {
                return ResourceManager.GetString("strWallTypeNotCarryingInner", resourceCulture);
            }
        }
        
        internal static string strWallTypeOuter {
            get {
                return ResourceManager.GetString("strWallTypeOuter", resourceCulture);
            }
        }
        
        internal static string strWallTypeUnderBeam {
            get {
                return ResourceManager.GetString("strWallTypeUnderBeam", resourceCulture);
            }
        }
        
        internal static string strWallTypeUpstandBeam {
            get {
                return ResourceManager.GetString("strWallTypeUpstandBeam", resourceCulture);
            }
        }
        
        internal static string strWallTypeVirtual {
            get {
                return ResourceManager.GetString("strWallTypeVirtual", resourceCulture);
            }
        }
        
        internal static string strWidth {
            get {
                return ResourceManager.GetString("strWidth", resourceCulture);
            }
        }
        
        internal static string strWindowConstructionGenitive {
            get {
                return ResourceManager.GetString("strWindowConstructionGenitive", resourceCulture);
            }
        }
        
        internal static string strWindowConstructionPlural {
            get {
                return ResourceManager.GetString("strWindowConstructionPlural", resourceCulture);
            }
        }
        
        internal static string strWindowConstructionSingular {
            get {
                return ResourceManager.GetString("strWindowConstructionSingular", resourceCulture);
            }
        }
        
        internal static string strWindowGenitive {
            get {
                return ResourceManager.GetString("strWindowGenitive", resourceCulture);
            }
        }
        
        internal static string strWindowMaterials {
            get {
                return ResourceManager.GetString("strWindowMaterials", resourceCulture);
            }
        }
        
        internal static string strWindowPlural {
            get {
                return ResourceManager.GetString("strWindowPlural", resourceCulture);
            }
        }
        
        internal static string strWindowSingular {
            get {
                return ResourceManager.GetString("strWindowSingular", resourceCulture);
            }
        }
        
        internal static string strWireGenitive {
            get {
                return ResourceManager.GetString("strWireGenitive", resourceCulture);
            }
        }
        
        internal static string strWirePlural {
            get {
                return ResourceManager.GetString("strWirePlural", resourceCulture);
            }
        }
        
        internal static string strWireSingular {
            get {
                return ResourceManager.GetString("strWireSingular", resourceCulture);
            }
        }
        
        internal static string strWithBase {
            get {
                return ResourceManager.GetString("strWithBase", resourceCulture);
            }
        }
        
        internal static string strWithFillings {
            get {
                return ResourceManager.GetString("strWithFillings", resourceCulture);
            }
        }
        
        internal static string stShowSillTextDimensiosn {
            get {
                return ResourceManager.GetString("stShowSillTextDimensiosn", resourceCulture);
            }
        }
        
        internal static string Tile {
            get {
                return ResourceManager.GetString("Tile", resourceCulture);
            }
        }
        
        internal static string tipBarEditorDelete {
            get {
                return ResourceManager.GetString("tipBarEditorDelete", resourceCulture);
            }
        }
        
        internal static string tipBarEditorNew {
            get {
                return ResourceManager.GetString("tipBarEditorNew", resourceCulture);
            }
        }
        
        internal static string tipBarEditorNewBar {
            get {
                return ResourceManager.GetString("tipBarEditorNewBar", resourceCulture);
            }
        }
        
        internal static string tipBarEditorNewFromSymbol {
            get {
                return ResourceManager.GetString("tipBarEditorNewFromSymbol", resourceCulture);
            }
        }
        
        internal static string tipBarEditorSave {
            get {
                return ResourceManager.GetString("tipBarEditorSave", resourceCulture);
            }
        }
        
        internal static string Trapeze {
            get {
                return ResourceManager.GetString("Trapeze", resourceCulture);
            }
        }
        
        internal static string WallFaceLocation_Bottom {
            get {
                return ResourceManager.GetString("WallFaceLocation_Bottom", resourceCulture);
            }
        }
        
        internal static string WallFaceLocation_Front {
            get {
                return ResourceManager.GetString("WallFaceLocation_Front", resourceCulture);
            }
        }
        
        internal static string WallFaceLocation_Left {
            get {
                return ResourceManager.GetString("WallFaceLocation_Left", resourceCulture);
            }
        }
        
        internal static string WallFaceLocation_Rear {
            get {
                return ResourceManager.GetString("WallFaceLocation_Rear", resourceCulture);
            }
        }
        
        internal static string WallFaceLocation_Right {
            get {
                return ResourceManager.GetString("WallFaceLocation_Right", resourceCulture);
            }
        }
        
        internal static string WallFaceLocation_Top {
            get {
                return ResourceManager.GetString("WallFaceLocation_Top", resourceCulture);
            }
        }
    }
}
