/*
 * Exposes the plug-in's localized texts as static string properties, each of which looks up one
 * key in the embedded "Torvolio.PlugIns.RoofConsEx.Resources.Strings" resources of the same
 * assembly. Every property goes through ResourceManager, which builds a single manager on first
 * use, and passes resourceCulture, the value last set through Culture. With Culture left null, the
 * manager resolves each key against the calling thread's CurrentUICulture and falls back through
 * parent cultures to the neutral resources. The class keeps no other state, so properties can be
 * read in any order, and setting Culture needs no follow-up call.
 */
namespace Torvolio.PlugIns.RoofConsEx.Resources {
    /// <summary>
    /// Strongly typed wrapper over the embedded "Torvolio.PlugIns.RoofConsEx.Resources.Strings"
    /// resources. Every text property below reads the entry under its own name at call time.
    /// Nothing is cached, so a change of Culture applies to the next read. Regenerate from the
    /// resource file rather than editing by hand, or the keys and the properties can drift apart.
    /// </summary>
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    internal class Strings {
        
        /// <summary>
        /// Built on the first ResourceManager read and then reused by every text property. It is
        /// separate from the manager in Properties.Resources, which reads a different base name.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;
        
        /// <summary>
        /// Passed to every GetString call below. It is null by default, so each read uses the
        /// calling thread's CurrentUICulture at that moment.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        /// <summary>
        /// All members are static, so an instance plays no part in any lookup.
        /// </summary>
        internal Strings() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                // Two threads arriving together can each build a manager. The last assignment
                // wins, and both managers read the same embedded data, so the returned texts do
                // not differ.
                if (object.ReferenceEquals(resourceMan, null)) {
                    // This base name differs from the one in Properties.Resources. If it stops
                    // matching the embedded manifest name, the first GetString through this
                    // manager throws MissingManifestResourceException.
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Torvolio.PlugIns.RoofConsEx.Resources.Strings", typeof(Strings).Assembly);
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
        
        /// <summary>
        /// Like every property below, this returns null when the key is missing from the resolved
        /// culture and all its fallbacks. It throws MissingManifestResourceException when no
        /// neutral resources can be found at all.
        /// </summary>
        internal static string howBarEle2P {
            get {
                return ResourceManager.GetString("howBarEle2P", resourceCulture);
            }
        }
        
        /// <summary>
        /// howBarEleField, howBarElePlane2P and howBarElePlumb are separate entries, so each can be
        /// translated on its own, and a missing one does not affect the others.
        /// </summary>
        internal static string howBarEleField {
            get {
                return ResourceManager.GetString("howBarEleField", resourceCulture);
            }
        }
        
        internal static string howBarElePlane2P {
            get {
                return ResourceManager.GetString("howBarElePlane2P", resourceCulture);
            }
        }
        
        internal static string howBarElePlumb {
            get {
                return ResourceManager.GetString("howBarElePlumb", resourceCulture);
            }
        }
        
        /// <summary>
        /// The string literal must match the resource entry exactly, including case. Renaming the
        /// property alone leaves the lookup unchanged.
        /// </summary>
        internal static string howMoveGlobal {
            get {
                return ResourceManager.GetString("howMoveGlobal", resourceCulture);
            }
        }
        
        internal static string howMoveInPlane {
            get {
                return ResourceManager.GetString("howMoveInPlane", resourceCulture);
            }
        }
        
        /// <summary>
        /// GetString compares keys case-sensitively by default. The lowercase "how" prefix must
        /// therefore stay as written, or the entry is not found and null comes back.
        /// </summary>
        internal static string howRafterPlumb {
            get {
                return ResourceManager.GetString("howRafterPlumb", resourceCulture);
            }
        }
        
        /// <summary>
        /// Each access repeats the lookup. A caller that stores the returned string keeps the
        /// language it was read in, even after a later Culture change.
        /// </summary>
        internal static string msgHallConstructionExists {
            get {
                return ResourceManager.GetString("msgHallConstructionExists", resourceCulture);
            }
        }
        
        internal static string msgRafterConstructionExists {
            get {
                return ResourceManager.GetString("msgRafterConstructionExists", resourceCulture);
            }
        }
        
        /// <summary>
        /// PlugInAuthor, PlugInDescription and PlugInName go through the same culture as every
        /// other key, so they also change when Culture is set.
        /// </summary>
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
        
        /// <summary>
        /// The stored text is returned verbatim. If the entry holds format placeholders, the caller
        /// must fill them in.
        /// </summary>
        internal static string strAddRoofToConflateGroup {
            get {
                return ResourceManager.GetString("strAddRoofToConflateGroup", resourceCulture);
            }
        }
        
        /// <summary>
        /// strBar and strBars are two distinct keys, so a translation can give each its own form.
        /// </summary>
        internal static string strBar {
            get {
                return ResourceManager.GetString("strBar", resourceCulture);
            }
        }

        internal static string strBarBaseElement {
            get {
                return ResourceManager.GetString("strBarBaseElement", resourceCulture);
            }
        }

        internal static string strBarDivide {
            get {
                return ResourceManager.GetString("strBarDivide", resourceCulture);
            }
        }
        
        /// <summary>
        /// strBarEleEnterPoint1 and strBarEleEnterPoint2 are looked up independently. Nothing here
        /// links one to the other or checks that both entries exist.
        /// </summary>
        internal static string strBarEleEnterPoint1 {
            get {
                return ResourceManager.GetString("strBarEleEnterPoint1", resourceCulture);
            }
        }
        
        internal static string strBarEleEnterPoint2 {
            get {
                return ResourceManager.GetString("strBarEleEnterPoint2", resourceCulture);
            }
        }
        
        internal static string strBarField {
            get {
                return ResourceManager.GetString("strBarField", resourceCulture);
            }
        }
        
        internal static string strBars {
            get {
                return ResourceManager.GetString("strBars", resourceCulture);
            }
        }

        /// <summary>
        /// When the current culture lacks strBaseBeamArea, the manager tries the parent culture and
        /// then the neutral resources before returning null.
        /// </summary>
        internal static string strBaseBeamArea {
            get {
                return ResourceManager.GetString("strBaseBeamArea", resourceCulture);
            }
        }
        
        internal static string strBattensAllSurfaces {
            get {
                return ResourceManager.GetString("strBattensAllSurfaces", resourceCulture);
            }
        }
        
        internal static string strBattensSingleSurfaces {
            get {
                return ResourceManager.GetString("strBattensSingleSurfaces", resourceCulture);
            }
        }

        internal static string strBeamAngleValley {
            get {
                return ResourceManager.GetString("strBeamAngleValley", resourceCulture);
            }
        }

        /// <summary>
        /// strBeamBattens and strBattensAllSurfaces, read above, are unrelated entries. The shared
        /// word in their names creates no fallback between them.
        /// </summary>
        internal static string strBeamBattens {
            get {
                return ResourceManager.GetString("strBeamBattens", resourceCulture);
            }
        }
        
        internal static string strBeamCouplingPurlin {
            get {
                return ResourceManager.GetString("strBeamCouplingPurlin", resourceCulture);
            }
        }
        
        /// <summary>
        /// strBeamCouplingPurlinArea and strBeamCouplingPurlinAreas differ only by a trailing s. A
        /// typo that drops it silently returns null or the wrong entry, with no error.
        /// </summary>
        internal static string strBeamCouplingPurlinArea {
            get {
                return ResourceManager.GetString("strBeamCouplingPurlinArea", resourceCulture);
            }
        }
        
        internal static string strBeamCouplingPurlinAreas {
            get {
                return ResourceManager.GetString("strBeamCouplingPurlinAreas", resourceCulture);
            }
        }
        
        internal static string strBeamPurlin {
            get {
                return ResourceManager.GetString("strBeamPurlin", resourceCulture);
            }
        }
        
        internal static string strBeamRafter {
            get {
                return ResourceManager.GetString("strBeamRafter", resourceCulture);
            }
        }
        
        /// <summary>
        /// Reads are not cached here, so the cost of a property access is the manager's own lookup
        /// in its loaded resource set.
        /// </summary>
        internal static string strBeamTiePiece {
            get {
                return ResourceManager.GetString("strBeamTiePiece", resourceCulture);
            }
        }
        
        internal static string strBeamTrimmerJoint {
            get {
                return ResourceManager.GetString("strBeamTrimmerJoint", resourceCulture);
            }
        }

        internal static string strBeamValleyBoard {
            get {
                return ResourceManager.GetString("strBeamValleyBoard", resourceCulture);
            }
        }

        /// <summary>
        /// The three category keys that start here are independent entries. Each must exist in the
        /// neutral resources for the fallback to supply text when a translation lacks it.
        /// </summary>
        internal static string strCategoryRoofConsEx {
            get {
                return ResourceManager.GetString("strCategoryRoofConsEx", resourceCulture);
            }
        }

        internal static string strCategoryRoofConstruction {
            get {
                return ResourceManager.GetString("strCategoryRoofConstruction", resourceCulture);
            }
        }

        internal static string strCategoryRoofStructure {
            get {
                return ResourceManager.GetString("strCategoryRoofStructure", resourceCulture);
            }
        }
        
        /// <summary>
        /// Returns null rather than throwing when strCboFreeRemark is absent, so a caller that uses
        /// the result directly must expect null.
        /// </summary>
        internal static string strCboFreeRemark {
            get {
                return ResourceManager.GetString("strCboFreeRemark", resourceCulture);
            }
        }
        
        internal static string strCopyPlaneToPlane {
            get {
                return ResourceManager.GetString("strCopyPlaneToPlane", resourceCulture);
            }
        }

        /// <summary>
        /// strCorrugatedSheetCladding, strCorrugatedSheetElementAreas and
        /// strCorrugatedSheetElements are three separate lookups sharing one stem. Changing one
        /// entry leaves the others unchanged.
        /// </summary>
        internal static string strCorrugatedSheetCladding {
            get {
                return ResourceManager.GetString("strCorrugatedSheetCladding", resourceCulture);
            }
        }
        
        internal static string strCorrugatedSheetElementAreas {
            get {
                return ResourceManager.GetString("strCorrugatedSheetElementAreas", resourceCulture);
            }
        }
        
        internal static string strCorrugatedSheetElements {
            get {
                return ResourceManager.GetString("strCorrugatedSheetElements", resourceCulture);
            }
        }

        internal static string strCrossSectionTextNote {
            get {
                return ResourceManager.GetString("strCrossSectionTextNote", resourceCulture);
            }
        }
        
        /// <summary>
        /// The dialog keys here follow the same per-call lookup. A dialog that reads them once at
        /// build time will not pick up a Culture change made later.
        /// </summary>
        internal static string strDialogBarElement {
            get {
                return ResourceManager.GetString("strDialogBarElement", resourceCulture);
            }
        }
        
        internal static string strDialogBarPosition {
            get {
                return ResourceManager.GetString("strDialogBarPosition", resourceCulture);
            }
        }
        
        internal static string strDialogSizeElement {
            get {
                return ResourceManager.GetString("strDialogSizeElement", resourceCulture);
            }
        }

        /// <summary>
        /// strDummy is read like any other entry, and a missing value yields null.
        /// </summary>
        internal static string strDummy {
            get {
                return ResourceManager.GetString("strDummy", resourceCulture);
            }
        }
        
        /// <summary>
        /// strEavesTypeParallel, strEavesTypeVertical and strEavesTypeVerticalTop are looked up
        /// separately. This class does not relate them to any order or enumeration.
        /// </summary>
        internal static string strEavesTypeParallel {
            get {
                return ResourceManager.GetString("strEavesTypeParallel", resourceCulture);
            }
        }
        
        internal static string strEavesTypeVertical {
            get {
                return ResourceManager.GetString("strEavesTypeVertical", resourceCulture);
            }
        }
        
        internal static string strEavesTypeVerticalTop {
            get {
                return ResourceManager.GetString("strEavesTypeVerticalTop", resourceCulture);
            }
        }

        internal static string strEditElements {
            get {
                return ResourceManager.GetString("strEditElements", resourceCulture);
            }
        }
        
        internal static string strEnterPlane {
            get {
                return ResourceManager.GetString("strEnterPlane", resourceCulture);
            }
        }

        /// <summary>
        /// strEnterPolyP1, strEnterPolyP2, strEnterPolyP3 and strEnterPolyPx are four separate
        /// entries. Any sequence in which they are shown is decided by the caller, not by this
        /// class.
        /// </summary>
        internal static string strEnterPolyP1 {
            get {
                return ResourceManager.GetString("strEnterPolyP1", resourceCulture);
            }
        }
        
        internal static string strEnterPolyP2 {
            get {
                return ResourceManager.GetString("strEnterPolyP2", resourceCulture);
            }
        }
        
        internal static string strEnterPolyP3 {
            get {
                return ResourceManager.GetString("strEnterPolyP3", resourceCulture);
            }
        }
        
        internal static string strEnterPolyPx {
            get {
                return ResourceManager.GetString("strEnterPolyPx", resourceCulture);
            }
        }

        internal static string strHallPurAllSurfaces {
            get {
                return ResourceManager.GetString("strHallPurAllSurfaces", resourceCulture);
            }
        }
        
        /// <summary>
        /// The three strHallPurlinType keys are plain lookups. Nothing here maps them to values or
        /// checks that they form a complete set.
        /// </summary>
        internal static string strHallPurlinTypeBetween {
            get {
                return ResourceManager.GetString("strHallPurlinTypeBetween", resourceCulture);
            }
        }
        
        internal static string strHallPurlinTypeDouble {
            get {
                return ResourceManager.GetString("strHallPurlinTypeDouble", resourceCulture);
            }
        }
        
        internal static string strHallPurlinTypeSingle {
            get {
                return ResourceManager.GetString("strHallPurlinTypeSingle", resourceCulture);
            }
        }

        internal static string strHallPurSingleSurfaces {
            get {
                return ResourceManager.GetString("strHallPurSingleSurfaces", resourceCulture);
            }
        }

        /// <summary>
        /// Resolved against resourceCulture at the moment of the read, like every other property in
        /// this class.
        /// </summary>
        internal static string strHandlePoint {
            get {
                return ResourceManager.GetString("strHandlePoint", resourceCulture);
            }
        }
        
        /// <summary>
        /// This key has a lowercase h after "str", unlike strHowConflateRoofsInDifferentFoils
        /// below. The literal, not the naming style, decides which entry is found.
        /// </summary>
        internal static string strhowConflateRoofs {
            get {
                return ResourceManager.GetString("strhowConflateRoofs", resourceCulture);
            }
        }
        
        internal static string strHowConflateRoofsInDifferentFoils {
            get {
                return ResourceManager.GetString("strHowConflateRoofsInDifferentFoils", resourceCulture);
            }
        }
        
        internal static string strHowMove {
            get {
                return ResourceManager.GetString("strHowMove", resourceCulture);
            }
        }

        internal static string strHowRoofCircFloor {
            get {
                return ResourceManager.GetString("strHowRoofCircFloor", resourceCulture);
            }
        }
        
        internal static string strHowRoofHoleCircular {
            get {
                return ResourceManager.GetString("strHowRoofHoleCircular", resourceCulture);
            }
        }
        
        internal static string strHowRoofHolePoly {
            get {
                return ResourceManager.GetString("strHowRoofHolePoly", resourceCulture);
            }
        }
        
        internal static string strHowRoofHoleRect {
            get {
                return ResourceManager.GetString("strHowRoofHoleRect", resourceCulture);
            }
        }

        /// <summary>
        /// strhowRoofVerges also keeps the lowercase h. Its resource entry must be spelled the same
        /// way for the lookup to succeed.
        /// </summary>
        internal static string strhowRoofVerges {
            get {
                return ResourceManager.GetString("strhowRoofVerges", resourceCulture);
            }
        }
        
        internal static string strInsertBarElements {
            get {
                return ResourceManager.GetString("strInsertBarElements", resourceCulture);
            }
        }
        
        internal static string strInsertBattens {
            get {
                return ResourceManager.GetString("strInsertBattens", resourceCulture);
            }
        }
        
        /// <summary>
        /// strInsertConflateRoofs and strInsertConflateRoofsInDifferentFoils are distinct keys. A
        /// missing longer key does not fall back to the shorter one.
        /// </summary>
        internal static string strInsertConflateRoofs {
            get {
                return ResourceManager.GetString("strInsertConflateRoofs", resourceCulture);
            }
        }
        
        internal static string strInsertConflateRoofsInDifferentFoils {
            get {
                return ResourceManager.GetString("strInsertConflateRoofsInDifferentFoils", resourceCulture);
            }
        }
        
        internal static string strInsertHallPur {
            get {
                return ResourceManager.GetString("strInsertHallPur", resourceCulture);
            }
        }

        internal static string strInsertRoofHole {
            get {
                return ResourceManager.GetString("strInsertRoofHole", resourceCulture);
            }
        }

        internal static string strInsertRoofVerges {
            get {
                return ResourceManager.GetString("strInsertRoofVerges", resourceCulture);
            }
        }
        
        /// <summary>
        /// The key literals strMaterialManuel1 and strMaterialManuel2 must stay exactly as spelled.
        /// Changing the spelling here without changing the resource file makes the lookup return
        /// null.
        /// </summary>
        internal static string strMaterialManuel1 {
            get {
                return ResourceManager.GetString("strMaterialManuel1", resourceCulture);
            }
        }
        
        internal static string strMaterialManuel2 {
            get {
                return ResourceManager.GetString("strMaterialManuel2", resourceCulture);
            }
        }
        
        /// <summary>
        /// strMnuHideElements, strMnuShowAllElements and strMnuShowOnlySelectedElements are
        /// independent entries, each resolved afresh on every read.
        /// </summary>
        internal static string strMnuHideElements {
            get {
                return ResourceManager.GetString("strMnuHideElements", resourceCulture);
            }
        }
        
        internal static string strMnuShowAllElements {
            get {
                return ResourceManager.GetString("strMnuShowAllElements", resourceCulture);
            }
        }
        
        internal static string strMnuShowOnlySelectedElements {
            get {
                return ResourceManager.GetString("strMnuShowOnlySelectedElements", resourceCulture);
            }
        }

        internal static string strRafterField {
            get {
                return ResourceManager.GetString("strRafterField", resourceCulture);
            }
        }
        
        internal static string strReferencePlane {
            get {
                return ResourceManager.GetString("strReferencePlane", resourceCulture);
            }
        }

        /// <summary>
        /// Each read returns whatever the resolved resource set holds for strRoofHallConsPage, with
        /// no trimming or other post-processing.
        /// </summary>
        internal static string strRoofHallConsPage {
            get {
                return ResourceManager.GetString("strRoofHallConsPage", resourceCulture);
            }
        }

        internal static string strRoofHoles {
            get {
                return ResourceManager.GetString("strRoofHoles", resourceCulture);
            }
        }

        internal static string strRoofProfile {
            get {
                return ResourceManager.GetString("strRoofProfile", resourceCulture);
            }
        }

        /// <summary>
        /// Text that a caller keeps, for example in a stored entry, stays in the language that was
        /// current at the time of the read.
        /// </summary>
        internal static string strRoofShapeUndoText {
            get {
                return ResourceManager.GetString("strRoofShapeUndoText", resourceCulture);
            }
        }
        
        internal static string strRoofWindZoneElement {
            get {
                return ResourceManager.GetString("strRoofWindZoneElement", resourceCulture);
            }
        }
        
        /// <summary>
        /// The strRotateAroundAxis keys that start here and the strRotateInPlane keys further down
        /// are separate lookups. No shared prefix makes one stand in for another.
        /// </summary>
        internal static string strRotateAroundAxis {
            get {
                return ResourceManager.GetString("strRotateAroundAxis", resourceCulture);
            }
        }
        
        internal static string strRotateAroundAxisCatchPoint {
            get {
                return ResourceManager.GetString("strRotateAroundAxisCatchPoint", resourceCulture);
            }
        }
        
        internal static string strRotateAroundAxisP1 {
            get {
                return ResourceManager.GetString("strRotateAroundAxisP1", resourceCulture);
            }
        }
        
        internal static string strRotateAroundAxisP2 {
            get {
                return ResourceManager.GetString("strRotateAroundAxisP2", resourceCulture);
            }
        }
        
        internal static string strRotateAroundAxisTargetPoint {
            get {
                return ResourceManager.GetString("strRotateAroundAxisTargetPoint", resourceCulture);
            }
        }
        
        internal static string strRotateInPlaneCatchPoint {
            get {
                return ResourceManager.GetString("strRotateInPlaneCatchPoint", resourceCulture);
            }
        }
        
        internal static string strRotateInPlaneRotatePoint {
            get {
                return ResourceManager.GetString("strRotateInPlaneRotatePoint", resourceCulture);
            }
        }
        
        internal static string strRotateInPlaneTargetPoint {
            get {
                return ResourceManager.GetString("strRotateInPlaneTargetPoint", resourceCulture);
            }
        }

        /// <summary>
        /// strSheetCladdingAreaElement and strSheetCladdingAreaElements differ only by the trailing
        /// s, and each needs its own entry.
        /// </summary>
        internal static string strSheetCladdingAreaElement {
            get {
                return ResourceManager.GetString("strSheetCladdingAreaElement", resourceCulture);
            }
        }
        
        internal static string strSheetCladdingAreaElements {
            get {
                return ResourceManager.GetString("strSheetCladdingAreaElements", resourceCulture);
            }
        }
        
        /// <summary>
        /// The four strShortCut keys are resolved one by one. A translation may supply some of them
        /// and leave the rest to the neutral fallback.
        /// </summary>
        internal static string strShortCutHeight {
            get {
                return ResourceManager.GetString("strShortCutHeight", resourceCulture);
            }
        }
        
        internal static string strShortCutLowerWidth {
            get {
                return ResourceManager.GetString("strShortCutLowerWidth", resourceCulture);
            }
        }
        
        internal static string strShortCutSegWidth {
            get {
                return ResourceManager.GetString("strShortCutSegWidth", resourceCulture);
            }
        }
        
        internal static string strShortCutUpperWidth {
            get {
                return ResourceManager.GetString("strShortCutUpperWidth", resourceCulture);
            }
        }

        internal static string strSlabChangeLocation {
            get {
                return ResourceManager.GetString("strSlabChangeLocation", resourceCulture);
            }
        }
        
        internal static string strStandingSeamAreaElementAreas {
            get {
                return ResourceManager.GetString("strStandingSeamAreaElementAreas", resourceCulture);
            }
        }
        
        internal static string strStandingSeamCladding {
            get {
                return ResourceManager.GetString("strStandingSeamCladding", resourceCulture);
            }
        }
        
        internal static string strStandingSeamElements {
            get {
                return ResourceManager.GetString("strStandingSeamElements", resourceCulture);
            }
        }
        
        /// <summary>
        /// The status texts that start here are returned as stored. Combining them into one line is
        /// left to the caller.
        /// </summary>
        internal static string strStatusBarToolSelect {
            get {
                return ResourceManager.GetString("strStatusBarToolSelect", resourceCulture);
            }
        }
        
        internal static string strStatusSelectElements {
            get {
                return ResourceManager.GetString("strStatusSelectElements", resourceCulture);
            }
        }
        
        /// <summary>
        /// strStatusSeparator comes back with any whitespace it contains left as is, since nothing
        /// here trims the value.
        /// </summary>
        internal static string strStatusSeparator {
            get {
                return ResourceManager.GetString("strStatusSeparator", resourceCulture);
            }
        }
        
        /// <summary>
        /// strStatusSpace is fetched from the resources like any other key rather than built in
        /// code, so a translation can change it.
        /// </summary>
        internal static string strStatusSpace {
            get {
                return ResourceManager.GetString("strStatusSpace", resourceCulture);
            }
        }
        
        /// <summary>
        /// Each status key resolves independently, so a partly translated culture can mix
        /// translated and neutral texts on one line.
        /// </summary>
        internal static string strStatusToolLastStep {
            get {
                return ResourceManager.GetString("strStatusToolLastStep", resourceCulture);
            }
        }
        
        internal static string strStatusToolSelectMulti {
            get {
                return ResourceManager.GetString("strStatusToolSelectMulti", resourceCulture);
            }
        }
        
        internal static string strStatusToolSelectPlane {
            get {
                return ResourceManager.GetString("strStatusToolSelectPlane", resourceCulture);
            }
        }
        
        internal static string strStatusToolSelectPlanes {
            get {
                return ResourceManager.GetString("strStatusToolSelectPlanes", resourceCulture);
            }
        }
        
        internal static string strTargetPlane {
            get {
                return ResourceManager.GetString("strTargetPlane", resourceCulture);
            }
        }
        
        internal static string strTargetPoint {
            get {
                return ResourceManager.GetString("strTargetPoint", resourceCulture);
            }
        }
        
        internal static string strTimberWorkOnOff {
            get {
                return ResourceManager.GetString("strTimberWorkOnOff", resourceCulture);
            }
        }
        
        /// <summary>
        /// strTitleHallConstructionExists and strTitleRafterConstructionExists are separate entries
        /// from msgHallConstructionExists and msgRafterConstructionExists above, even though the
        /// names pair up.
        /// </summary>
        internal static string strTitleHallConstructionExists {
            get {
                return ResourceManager.GetString("strTitleHallConstructionExists", resourceCulture);
            }
        }
        
        internal static string strTitleRafterConstructionExists {
            get {
                return ResourceManager.GetString("strTitleRafterConstructionExists", resourceCulture);
            }
        }

        /// <summary>
        /// strTrapezMaterial and the strTrapezoidale keys below use different stems. Each literal
        /// must match its own entry exactly.
        /// </summary>
        internal static string strTrapezMaterial {
            get {
                return ResourceManager.GetString("strTrapezMaterial", resourceCulture);
            }
        }
        
        internal static string strTrapezoidaleCladding {
            get {
                return ResourceManager.GetString("strTrapezoidaleCladding", resourceCulture);
            }
        }
        
        internal static string strTrapezoidaleElement {
            get {
                return ResourceManager.GetString("strTrapezoidaleElement", resourceCulture);
            }
        }
        
        internal static string strTrapezoidaleElements {
            get {
                return ResourceManager.GetString("strTrapezoidaleElements", resourceCulture);
            }
        }
        
        /// <summary>
        /// strTrimOn1Plane and strTrimOn2Planes are separate keys. The digit in each name is part
        /// of the key and is not a parameter.
        /// </summary>
        internal static string strTrimOn1Plane {
            get {
                return ResourceManager.GetString("strTrimOn1Plane", resourceCulture);
            }
        }
        
        internal static string strTrimOn2Planes {
            get {
                return ResourceManager.GetString("strTrimOn2Planes", resourceCulture);
            }
        }

        /// <summary>
        /// If strTruss is missing from every culture, callers get null and no exception.
        /// </summary>
        internal static string strTruss {
            get {
                return ResourceManager.GetString("strTruss", resourceCulture);
            }
        }

        internal static string strUndoEleSelect {
            get {
                return ResourceManager.GetString("strUndoEleSelect", resourceCulture);
            }
        }
        
        /// <summary>
        /// strUndoEleSelect and strUndoRoofHoles are independent lookups, each evaluated at the
        /// time its property is read.
        /// </summary>
        internal static string strUndoRoofHoles {
            get {
                return ResourceManager.GetString("strUndoRoofHoles", resourceCulture);
            }
        }

        /// <summary>
        /// undoBarEle2P and howBarEle2P share a suffix but are distinct keys. Each needs its own
        /// entry in the neutral resources so the fallback can supply it.
        /// </summary>
        internal static string undoBarEle2P {
            get {
                return ResourceManager.GetString("undoBarEle2P", resourceCulture);
            }
        }
    }
}
