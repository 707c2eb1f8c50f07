namespace Torvolio.PlugIns.ConstructionalParts.Resources {
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "17.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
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
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Torvolio.PlugIns.ConstructionalParts.Resources.Strings", typeof(Strings).Assembly);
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
        
        internal static string CategoryName {
            get {
                return ResourceManager.GetString("CategoryName", resourceCulture);
            }
        }
        
        internal static string ChimneyTool {
            get {
                return ResourceManager.GetString("ChimneyTool", resourceCulture);
            }
        }
        
        internal static string Circle1 {
            get {
                return ResourceManager.GetString("Circle1", resourceCulture);
            }
        }
        
        internal static string CircleThreePoints {
            get {
                return ResourceManager.GetString("CircleThreePoints", resourceCulture);
            }
        }
        
        internal static string CircleTwoPointsDiameter {
            get {
                return ResourceManager.GetString("CircleTwoPointsDiameter", resourceCulture);
            }
        }
        
        internal static string CircleTwoPointsRadius {
            get {
                return ResourceManager.GetString("CircleTwoPointsRadius", resourceCulture);
            }
        }
        
        internal static string msgChimneyDepthToSmall {
            get {
                return ResourceManager.GetString("msgChimneyDepthToSmall", resourceCulture);
            }
        }
        
        internal static string msgChimneyWidthToSmall {
            get {
                return ResourceManager.GetString("msgChimneyWidthToSmall", resourceCulture);
            }
        }
        
        internal static string msgHoleWithoutInsertionObject {
            get {
                return ResourceManager.GetString("msgHoleWithoutInsertionObject", resourceCulture);
            }
        }
        
        internal static string msgLockedLayerLoadNewLayout {
            get {
                return ResourceManager.GetString("msgLockedLayerLoadNewLayout", resourceCulture);
            }
        }
        
        internal static string msgNoParallelFixedIntersections {
            get {
                return ResourceManager.GetString("msgNoParallelFixedIntersections", resourceCulture);
            }
        }
        
        internal static string msgNoWallSelected {
            get {
                return ResourceManager.GetString("msgNoWallSelected", resourceCulture);
            }
        }
        
        internal static string msgRemoveFixedIntersection {
            get {
                return ResourceManager.GetString("msgRemoveFixedIntersection", resourceCulture);
            }
        }
        
        internal static string NumInputWall {
            get {
                return ResourceManager.GetString("NumInputWall", resourceCulture);
            }
        }
        
        internal static string PlugInAuthor {
            get {
                return ResourceManager.GetString("PlugInAuthor", resourceCulture);
            }
        }
        
        internal static string PlugInDescription {
            get {
                return ResourceManager.GetString("PlugInDescription", resourceCulture);
            }
        }
        
        internal static string PlugInName {
            get {
                return ResourceManager.GetString("PlugInName", resourceCulture);
            }
        }
        
        internal static string strActivateOldNumericWallInput {
            get {
                return ResourceManager.GetString("strActivateOldNumericWallInput", resourceCulture);
            }
        }
        
        internal static string strBalconyHowPolygon {
            get {
                return ResourceManager.GetString("strBalconyHowPolygon", resourceCulture);
            }
        }
        
        internal static string strBalconyHowRect {
            get {
                return ResourceManager.GetString("strBalconyHowRect", resourceCulture);
            }
        }
        
        internal static string strBalconyToolName {
            get {
                return ResourceManager.GetString("strBalconyToolName", resourceCulture);
            }
        }
        
        internal static string strBarProfile {
            get {
                return ResourceManager.GetString("strBarProfile", resourceCulture);
            }
        }
        
        internal static string strBasePlate {
            get {
                return ResourceManager.GetString("strBasePlate", resourceCulture);
            }
        }
        
        internal static string strBearerFaceFront {
            get {
                return ResourceManager.GetString("strBearerFaceFront", resourceCulture);
            }
        }
        
        internal static string strBearerFaceLeft {
            get {
                return ResourceManager.GetString("strBearerFaceLeft", resourceCulture);
            }
        }
        
        internal static string strBearerFaceRear {
            get {
                return ResourceManager.GetString("strBearerFaceRear", resourceCulture);
            }
        }
        
        internal static string strBearerFaceRight {
            get {
                return ResourceManager.GetString("strBearerFaceRight", resourceCulture);
            }
        }
        
        internal static string strBearerTool {
            get {
                return ResourceManager.GetString("strBearerTool", resourceCulture);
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
        
        internal static string strBlockFrameDepth {
            get {
                return ResourceManager.GetString("strBlockFrameDepth", resourceCulture);
            }
        }
        
        internal static string strBlockFrameWidth {
            get {
                return ResourceManager.GetString("strBlockFrameWidth", resourceCulture);
            }
        }
        
        internal static string strBucketFoundation {
            get {
                return ResourceManager.GetString("strBucketFoundation", resourceCulture);
            }
        }
        
        internal static string strBuilding {
            get {
                return ResourceManager.GetString("strBuilding", resourceCulture);
            }
        }
        
        internal static string strCaptionTransferLinedates {
            get {
                return ResourceManager.GetString("strCaptionTransferLinedates", resourceCulture);
            }
        }
        
        internal static string strCeiling {
            get {
                return ResourceManager.GetString("strCeiling", resourceCulture);
            }
        }
        
        internal static string strCeilingOnOff {
            get {
                return ResourceManager.GetString("strCeilingOnOff", resourceCulture);
            }
        }
        
        internal static string strCeilingToolDescription {
            get {
                return ResourceManager.GetString("strCeilingToolDescription", resourceCulture);
            }
        }
        
        internal static string strCeilingToolName {
            get {
                return ResourceManager.GetString("strCeilingToolName", resourceCulture);
            }
        }
        
        internal static string strChange2DRep {
            get {
                return ResourceManager.GetString("strChange2DRep", resourceCulture);
            }
        }
        
        internal static string strChangeWall2DRepWizard {
            get {
                return ResourceManager.GetString("strChangeWall2DRepWizard", resourceCulture);
            }
        }
        
        internal static string strChooseHorizontalPlane {
            get {
                return ResourceManager.GetString("strChooseHorizontalPlane", resourceCulture);
            }
        }
        
        internal static string strConnectorProfile {
            get {
                return ResourceManager.GetString("strConnectorProfile", resourceCulture);
            }
        }
        
        internal static string strConus {
            get {
                return ResourceManager.GetString("strConus", resourceCulture);
            }
        }
        
        internal static string strCopyCurrentStory {
            get {
                return ResourceManager.GetString("strCopyCurrentStory", resourceCulture);
            }
        }
        
        internal static string strCopyMirroredBuilding {
            get {
                return ResourceManager.GetString("strCopyMirroredBuilding", resourceCulture);
            }
        }
        
        internal static string strCopyToNewProject {
            get {
                return ResourceManager.GetString("strCopyToNewProject", resourceCulture);
            }
        }
        
        internal static string strCutOut {
            get {
                return ResourceManager.GetString("strCutOut", resourceCulture);
            }
        }
        
        internal static string strCutOutHowDistance {
            get {
                return ResourceManager.GetString("strCutOutHowDistance", resourceCulture);
            }
        }
        
        internal static string strCutOutHowFree {
            get {
                return ResourceManager.GetString("strCutOutHowFree", resourceCulture);
            }
        }
        
        internal static string strCutOutToolName {
            get {
                return ResourceManager.GetString("strCutOutToolName", resourceCulture);
            }
        }
        
        internal static string strDistanceBottom {
            get {
                return ResourceManager.GetString("strDistanceBottom", resourceCulture);
            }
        }
        
        internal static string strDistanceFrameBottom {
            get {
                return ResourceManager.GetString("strDistanceFrameBottom", resourceCulture);
            }
        }
        
        internal static string strDistanceFrameHandrail {
            get {
                return ResourceManager.GetString("strDistanceFrameHandrail", resourceCulture);
            }
        }
        
        internal static string strDistanceHandrail {
            get {
                return ResourceManager.GetString("strDistanceHandrail", resourceCulture);
            }
        }
        
        internal static string strDistanceToRefLine {
            get {
                return ResourceManager.GetString("strDistanceToRefLine", resourceCulture);
            }
        }
        
        internal static string strDivideRoomWall {
            get {
                return ResourceManager.GetString("strDivideRoomWall", resourceCulture);
            }
        }
        
        internal static string strDoor {
            get {
                return ResourceManager.GetString("strDoor", resourceCulture);
            }
        }
        
        internal static string strDoorHowCentered {
            get {
                return ResourceManager.GetString("strDoorHowCentered", resourceCulture);
            }
        }
        
        internal static string strDoorHowDistance {
            get {
                return ResourceManager.GetString("strDoorHowDistance", resourceCulture);
            }
        }
        
        internal static string strDoorHowFree {
            get {
                return ResourceManager.GetString("strDoorHowFree", resourceCulture);
            }
        }
        
        internal static string strDoorToolName {
            get {
                return ResourceManager.GetString("strDoorToolName", resourceCulture);
            }
        }
        
        internal static string strEdit2DRep {
            get {
                return ResourceManager.GetString("strEdit2DRep", resourceCulture);
            }
        }
        
        internal static string strEditAndTransferLayout {
            get {
                return ResourceManager.GetString("strEditAndTransferLayout", resourceCulture);
            }
        }
        
        internal static string strEditBars {
            get {
                return ResourceManager.GetString("strEditBars", resourceCulture);
            }
        }
        
        internal static string strEditBuildingHow1 {
            get {
                return ResourceManager.GetString("strEditBuildingHow1", resourceCulture);
            }
        }
        
        internal static string strEditBuildingHow2 {
            get {
                return ResourceManager.GetString("strEditBuildingHow2", resourceCulture);
            }
        }
        
        internal static string strEditBuildingHow3 {
            get {
                return ResourceManager.GetString("strEditBuildingHow3", resourceCulture);
            }
        }
        
        internal static string strEditBuildingHow4 {
            get {
                return ResourceManager.GetString("strEditBuildingHow4", resourceCulture);
            }
        }
        
        internal static string strEditBuildingHow5 {
            get {
                return ResourceManager.GetString("strEditBuildingHow5", resourceCulture);
            }
        }
        
        internal static string strEditBuildingHow6 {
            get {
                return ResourceManager.GetString("strEditBuildingHow6", resourceCulture);
            }
        }
        
        internal static string strEditBuildingHow7 {
            get {
                return ResourceManager.GetString("strEditBuildingHow7", resourceCulture);
            }
        }
        
        internal static string strEditBuildingHow8 {
            get {
                return ResourceManager.GetString("strEditBuildingHow8", resourceCulture);
            }
        }
        
        internal static string strEditBuildingToolName {
            get {
                return ResourceManager.GetString("strEditBuildingToolName", resourceCulture);
            }
        }
        
        internal static string strEditLayout {
            get {
                return ResourceManager.GetString("strEditLayout", resourceCulture);
            }
        }
        
        internal static string strEditWallHowDirection {
            get {
                return ResourceManager.GetString("strEditWallHowDirection", resourceCulture);
            }
        }
        
        internal static string strEditWallHowExtend {
            get {
                return ResourceManager.GetString("strEditWallHowExtend", resourceCulture);
            }
        }
        
        internal static string strEditWallHowIntersect {
            get {
                return ResourceManager.GetString("strEditWallHowIntersect", resourceCulture);
            }
        }
        
        internal static string strEditWallHowSplit {
            get {
                return ResourceManager.GetString("strEditWallHowSplit", resourceCulture);
            }
        }
        
        internal static string strEditWallHowTrim {
            get {
                return ResourceManager.GetString("strEditWallHowTrim", resourceCulture);
            }
        }
        
        internal static string strEditWallLayout {
            get {
                return ResourceManager.GetString("strEditWallLayout", resourceCulture);
            }
        }
        
        internal static string strEditWallToolName {
            get {
                return ResourceManager.GetString("strEditWallToolName", resourceCulture);
            }
        }
        
        internal static string strEnclosingFrameDepth {
            get {
                return ResourceManager.GetString("strEnclosingFrameDepth", resourceCulture);
            }
        }
        
        internal static string strEnclosingFrameWidth {
            get {
                return ResourceManager.GetString("strEnclosingFrameWidth", resourceCulture);
            }
        }
        
        internal static string strExtendBuildingReferencePoint {
            get {
                return ResourceManager.GetString("strExtendBuildingReferencePoint", resourceCulture);
            }
        }
        
        internal static string strExtendWall {
            get {
                return ResourceManager.GetString("strExtendWall", resourceCulture);
            }
        }
        
        internal static string strFixedIntersectionInserted {
            get {
                return ResourceManager.GetString("strFixedIntersectionInserted", resourceCulture);
            }
        }
        
        internal static string strFixedIntersectionRemoved {
            get {
                return ResourceManager.GetString("strFixedIntersectionRemoved", resourceCulture);
            }
        }
        
        internal static string strFoundationToolName {
            get {
                return ResourceManager.GetString("strFoundationToolName", resourceCulture);
            }
        }
        
        internal static string strFoundationType {
            get {
                return ResourceManager.GetString("strFoundationType", resourceCulture);
            }
        }
        
        internal static string strFrameProfile {
            get {
                return ResourceManager.GetString("strFrameProfile", resourceCulture);
            }
        }
        
        internal static string strGridDeleteAddFieldTool {
            get {
                return ResourceManager.GetString("strGridDeleteAddFieldTool", resourceCulture);
            }
        }
        
        internal static string strGridToolName {
            get {
                return ResourceManager.GetString("strGridToolName", resourceCulture);
            }
        }
        
        internal static string strHandrail {
            get {
                return ResourceManager.GetString("strHandrail", resourceCulture);
            }
        }
        
        internal static string strHandrailProfile {
            get {
                return ResourceManager.GetString("strHandrailProfile", resourceCulture);
            }
        }
        
        internal static string strHeight {
            get {
                return ResourceManager.GetString("strHeight", resourceCulture);
            }
        }
        
        internal static string strHole {
            get {
                return ResourceManager.GetString("strHole", resourceCulture);
            }
        }
        
        internal static string strHoleCeilingToolName {
            get {
                return ResourceManager.GetString("strHoleCeilingToolName", resourceCulture);
            }
        }
        
        internal static string strHoleHowCircle {
            get {
                return ResourceManager.GetString("strHoleHowCircle", resourceCulture);
            }
        }
        
        internal static string strHoleHowFree {
            get {
                return ResourceManager.GetString("strHoleHowFree", resourceCulture);
            }
        }
        
        internal static string strHoleHowPolygon {
            get {
                return ResourceManager.GetString("strHoleHowPolygon", resourceCulture);
            }
        }
        
        internal static string strHoleHowRect {
            get {
                return ResourceManager.GetString("strHoleHowRect", resourceCulture);
            }
        }
        
        internal static string strHoleToolName {
            get {
                return ResourceManager.GetString("strHoleToolName", resourceCulture);
            }
        }
        
        internal static string strHoleToolPolygonDescription {
            get {
                return ResourceManager.GetString("strHoleToolPolygonDescription", resourceCulture);
            }
        }
        
        internal static string strHoleWallToolName {
            get {
                return ResourceManager.GetString("strHoleWallToolName", resourceCulture);
            }
        }
        
        internal static string strHowPlaceFree {
            get {
                return ResourceManager.GetString("strHowPlaceFree", resourceCulture);
            }
        }
        
        internal static string strHowPlaceMatrix {
            get {
                return ResourceManager.GetString("strHowPlaceMatrix", resourceCulture);
            }
        }
        
        internal static string strHowPlaceReference {
            get {
                return ResourceManager.GetString("strHowPlaceReference", resourceCulture);
            }
        }
        
        internal static string strHowPlaceRelative {
            get {
                return ResourceManager.GetString("strHowPlaceRelative", resourceCulture);
            }
        }
        
        internal static string strHowPolygon {
            get {
                return ResourceManager.GetString("strHowPolygon", resourceCulture);
            }
        }
        
        internal static string strHowPolyline {
            get {
                return ResourceManager.GetString("strHowPolyline", resourceCulture);
            }
        }
        
        internal static string strHowRect {
            get {
                return ResourceManager.GetString("strHowRect", resourceCulture);
            }
        }
        
        internal static string strLayerLayoutBearing {
            get {
                return ResourceManager.GetString("strLayerLayoutBearing", resourceCulture);
            }
        }
        
        internal static string strLayerName {
            get {
                return ResourceManager.GetString("strLayerName", resourceCulture);
            }
        }
        
        internal static string strLayerRepresentation {
            get {
                return ResourceManager.GetString("strLayerRepresentation", resourceCulture);
            }
        }
        
        internal static string strLayerSeparator {
            get {
                return ResourceManager.GetString("strLayerSeparator", resourceCulture);
            }
        }
        
        internal static string strLayerThickness {
            get {
                return ResourceManager.GetString("strLayerThickness", resourceCulture);
            }
        }
        
        internal static string strLength {
            get {
                return ResourceManager.GetString("strLength", resourceCulture);
            }
        }
        
        internal static string strLoadLayout {
            get {
                return ResourceManager.GetString("strLoadLayout", resourceCulture);
            }
        }
        
        internal static string strMirrorBuilding {
            get {
                return ResourceManager.GetString("strMirrorBuilding", resourceCulture);
            }
        }
        
        internal static string strMoveStory {
            get {
                return ResourceManager.GetString("strMoveStory", resourceCulture);
            }
        }
        
        internal static string strMultiTwoPoints {
            get {
                return ResourceManager.GetString("strMultiTwoPoints", resourceCulture);
            }
        }
        
        internal static string strNewBuilding {
            get {
                return ResourceManager.GetString("strNewBuilding", resourceCulture);
            }
        }
        
        internal static string strNoWallSelectedCaption {
            get {
                return ResourceManager.GetString("strNoWallSelectedCaption", resourceCulture);
            }
        }
        
        internal static string strRailing {
            get {
                return ResourceManager.GetString("strRailing", resourceCulture);
            }
        }
        
        internal static string strRelativeTo {
            get {
                return ResourceManager.GetString("strRelativeTo", resourceCulture);
            }
        }
        
        internal static string strRoofWindow {
            get {
                return ResourceManager.GetString("strRoofWindow", resourceCulture);
            }
        }
        
        internal static string strRoofWindowToolName {
            get {
                return ResourceManager.GetString("strRoofWindowToolName", resourceCulture);
            }
        }
        
        internal static string strSegment {
            get {
                return ResourceManager.GetString("strSegment", resourceCulture);
            }
        }
        
        internal static string strSingeFoundation {
            get {
                return ResourceManager.GetString("strSingeFoundation", resourceCulture);
            }
        }
        
        internal static string strSolarPanel {
            get {
                return ResourceManager.GetString("strSolarPanel", resourceCulture);
            }
        }
        
        internal static string strSolarPanelToolName {
            get {
                return ResourceManager.GetString("strSolarPanelToolName", resourceCulture);
            }
        }
        
        internal static string strSplitWallUndo01 {
            get {
                return ResourceManager.GetString("strSplitWallUndo01", resourceCulture);
            }
        }
        
        internal static string strSplitWallUndo02 {
            get {
                return ResourceManager.GetString("strSplitWallUndo02", resourceCulture);
            }
        }
        
        internal static string strStatusExtendWall {
            get {
                return ResourceManager.GetString("strStatusExtendWall", resourceCulture);
            }
        }
        
        internal static string strStatusHintEndRefinish {
            get {
                return ResourceManager.GetString("strStatusHintEndRefinish", resourceCulture);
            }
        }
        
        internal static string strStatusIntersectWall1 {
            get {
                return ResourceManager.GetString("strStatusIntersectWall1", resourceCulture);
            }
        }
        
        internal static string strStatusIntersectWall2 {
            get {
                return ResourceManager.GetString("strStatusIntersectWall2", resourceCulture);
            }
        }
        
        internal static string strStatusParallelChooseLine {
            get {
                return ResourceManager.GetString("strStatusParallelChooseLine", resourceCulture);
            }
        }
        
        internal static string strStatusSplitWall {
            get {
                return ResourceManager.GetString("strStatusSplitWall", resourceCulture);
            }
        }
        
        internal static string strStatusToolChooseGridField {
            get {
                return ResourceManager.GetString("strStatusToolChooseGridField", resourceCulture);
            }
        }
        
        internal static string strStatusTrimmingWall1 {
            get {
                return ResourceManager.GetString("strStatusTrimmingWall1", resourceCulture);
            }
        }
        
        internal static string strStatusTrimmingWall2 {
            get {
                return ResourceManager.GetString("strStatusTrimmingWall2", resourceCulture);
            }
        }
        
        internal static string strStatusTwoPointsSequenced {
            get {
                return ResourceManager.GetString("strStatusTwoPointsSequenced", resourceCulture);
            }
        }
        
        internal static string strStripFoundations {
            get {
                return ResourceManager.GetString("strStripFoundations", resourceCulture);
            }
        }
        
        internal static string strSupport {
            get {
                return ResourceManager.GetString("strSupport", resourceCulture);
            }
        }
        
        internal static string strSupportEllipse {
            get {
                return ResourceManager.GetString("strSupportEllipse", resourceCulture);
            }
        }
        
        internal static string strSupportEllipticalToolName {
            get {
                return ResourceManager.GetString("strSupportEllipticalToolName", resourceCulture);
            }
        }
        
        internal static string strSupportHowFree {
            get {
                return ResourceManager.GetString("strSupportHowFree", resourceCulture);
            }
        }
        
        internal static string strSupportPropertyPageTitle {
            get {
                return ResourceManager.GetString("strSupportPropertyPageTitle", resourceCulture);
            }
        }
        
        internal static string strSupportRect {
            get {
                return ResourceManager.GetString("strSupportRect", resourceCulture);
            }
        }
        
        internal static string strSupportRectToolName {
            get {
                return ResourceManager.GetString("strSupportRectToolName", resourceCulture);
            }
        }
        
        internal static string strSupportToolName {
            get {
                return ResourceManager.GetString("strSupportToolName", resourceCulture);
            }
        }
        
        internal static string strToolAbort {
            get {
                return ResourceManager.GetString("strToolAbort", resourceCulture);
            }
        }
        
        internal static string strToolHandrail {
            get {
                return ResourceManager.GetString("strToolHandrail", resourceCulture);
            }
        }
        
        internal static string strToolProperties {
            get {
                return ResourceManager.GetString("strToolProperties", resourceCulture);
            }
        }
        
        internal static string strTransferLinedates {
            get {
                return ResourceManager.GetString("strTransferLinedates", resourceCulture);
            }
        }
        
        internal static string strTransferWallLayoutRepWizard {
            get {
                return ResourceManager.GetString("strTransferWallLayoutRepWizard", resourceCulture);
            }
        }
        
        internal static string strTwoPoints {
            get {
                return ResourceManager.GetString("strTwoPoints", resourceCulture);
            }
        }
        
        internal static string strUndoWallChanged {
            get {
                return ResourceManager.GetString("strUndoWallChanged", resourceCulture);
            }
        }
        
        internal static string strUndoWallDeleted {
            get {
                return ResourceManager.GetString("strUndoWallDeleted", resourceCulture);
            }
        }
        
        internal static string strUndoWallInserted {
            get {
                return ResourceManager.GetString("strUndoWallInserted", resourceCulture);
            }
        }
        
        internal static string strUnknown {
            get {
                return ResourceManager.GetString("strUnknown", resourceCulture);
            }
        }
        
        internal static string strWall {
            get {
                return ResourceManager.GetString("strWall", resourceCulture);
            }
        }
        
        internal static string strWallBuildFacadeGrid {
            get {
                return ResourceManager.GetString("strWallBuildFacadeGrid", resourceCulture);
            }
        }
        
        internal static string strWallCarryingInner {
            get {
                return ResourceManager.GetString("strWallCarryingInner", resourceCulture);
            }
        }
        
        internal static string strWallDialogTitle {
            get {
                return ResourceManager.GetString("strWallDialogTitle", resourceCulture);
            }
        }
        
        internal static string strWallDivideRoom {
            get {
                return ResourceManager.GetString("strWallDivideRoom", resourceCulture);
            }
        }
        
        internal static string strWallFacade {
            get {
                return ResourceManager.GetString("strWallFacade", resourceCulture);
            }
        }
        
        internal static string strWallFixedIntersection {
            get {
                return ResourceManager.GetString("strWallFixedIntersection", resourceCulture);
            }
        }
        
        internal static string strWallHow3 {
            get {
                return ResourceManager.GetString("strWallHow3", resourceCulture);
            }
        }
        
        internal static string strWallHow4 {
            get {
                return ResourceManager.GetString("strWallHow4", resourceCulture);
            }
        }
        
        internal static string strWallInputNumeric {
            get {
                return ResourceManager.GetString("strWallInputNumeric", resourceCulture);
            }
        }
        
        internal static string strWallLightWeight {
            get {
                return ResourceManager.GetString("strWallLightWeight", resourceCulture);
            }
        }
        
        internal static string strWallMoveable {
            get {
                return ResourceManager.GetString("strWallMoveable", resourceCulture);
            }
        }
        
        internal static string strWallNotCarryingInner {
            get {
                return ResourceManager.GetString("strWallNotCarryingInner", resourceCulture);
            }
        }
        
        internal static string strWallOuter {
            get {
                return ResourceManager.GetString("strWallOuter", resourceCulture);
            }
        }
        
        internal static string strWalls {
            get {
                return ResourceManager.GetString("strWalls", resourceCulture);
            }
        }
        
        internal static string strWallToolDescription {
            get {
                return ResourceManager.GetString("strWallToolDescription", resourceCulture);
            }
        }
        
        internal static string strWallToolParallel {
            get {
                return ResourceManager.GetString("strWallToolParallel", resourceCulture);
            }
        }
        
        internal static string strWidth {
            get {
                return ResourceManager.GetString("strWidth", resourceCulture);
            }
        }
        
        internal static string strWindow {
            get {
                return ResourceManager.GetString("strWindow", resourceCulture);
            }
        }
        
        internal static string strWindowConstruction {
            get {
                return ResourceManager.GetString("strWindowConstruction", resourceCulture);
            }
        }
        
        internal static string strWindowConstructionToolName {
            get {
                return ResourceManager.GetString("strWindowConstructionToolName", resourceCulture);
            }
        }
        
        internal static string strWindowHowFree {
            get {
                return ResourceManager.GetString("strWindowHowFree", resourceCulture);
            }
        }
        
        internal static string strWindowToolName {
            get {
                return ResourceManager.GetString("strWindowToolName", resourceCulture);
            }
        }
        
        internal static string tipLoadSymbol {
            get {
                return ResourceManager.GetString("tipLoadSymbol", resourceCulture);
            }
        }
        
        internal static string WallCursorAngle {
            get {
                return ResourceManager.GetString("WallCursorAngle", resourceCulture);
            }
        }
        
        internal static string WallCursorEnd {
            get {
                return ResourceManager.GetString("WallCursorEnd", resourceCulture);
            }
        }
        
        internal static string WallCursorLength {
            get {
                return ResourceManager.GetString("WallCursorLength", resourceCulture);
            }
        }
        
        internal static string WallCursorStart {
            get {
                return ResourceManager.GetString("WallCursorStart", resourceCulture);
            }
        }
        
        internal static string WallFaceFront {
            get {
                return ResourceManager.GetString("WallFaceFront", resourceCulture);
            }
        }
        
        internal static string WallFaceLeft {
            get {
                return ResourceManager.GetString("WallFaceLeft", resourceCulture);
            }
        }
        
        internal static string WallFaceRear {
            get {
                return ResourceManager.GetString("WallFaceRear", resourceCulture);
            }
        }
        
        internal static string WallFaceRight {
            get {
                return ResourceManager.GetString("WallFaceRight", resourceCulture);
            }
        }
        
        internal static string WallMenuInputMode {
            get {
                return ResourceManager.GetString("WallMenuInputMode", resourceCulture);
            }
        }
        
        internal static string WallMenuIntersection {
            get {
                return ResourceManager.GetString("WallMenuIntersection", resourceCulture);
            }
        }
        
        internal static string WallMenuIS0 {
            get {
                return ResourceManager.GetString("WallMenuIS0", resourceCulture);
            }
        }
        
        internal static string WallMenuIS1 {
            get {
                return ResourceManager.GetString("WallMenuIS1", resourceCulture);
            }
        }
        
        internal static string WallMenuIS2 {
            get {
                return ResourceManager.GetString("WallMenuIS2", resourceCulture);
            }
        }
        
        internal static string WallMenuIS3 {
            get {
                return ResourceManager.GetString("WallMenuIS3", resourceCulture);
            }
        }
        
        internal static string WallMenuNumInput {
            get {
                return ResourceManager.GetString("WallMenuNumInput", resourceCulture);
            }
        }
        
        internal static string WallMenuToolDone {
            get {
                return ResourceManager.GetString("WallMenuToolDone", resourceCulture);
            }
        }
        
        internal static string WallTool {
            get {
                return ResourceManager.GetString("WallTool", resourceCulture);
            }
        }
    }
}
