namespace Torvolio.PlugIns.RoofConstruction.Resources {
    /// <summary>
    ///   Eine stark typisierte Ressourcenklasse zum Suchen von lokalisierten Zeichenfolgen usw.
    /// </summary>
    // Diese Klasse wurde von der StronglyTypedResourceBuilder automatisch generiert
    // -Klasse über ein Tool wie ResGen oder Visual Studio automatisch generiert.
    // Um Änderungen hinzuzufügen oder zu entfernen, bearbeiten Sie die .ResX-Datei und führen Sie dann ResGen
    // mit der /str-Option erneut aus, oder Sie erstellen Ihr VS-Projekt neu.
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    public class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        /// <summary>
        ///   Gibt die zwischengespeicherte ResourceManager-Instanz zurück, die von dieser Klasse verwendet wird.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Torvolio.PlugIns.RoofConstruction.Resources.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Überschreibt die CurrentUICulture-Eigenschaft des aktuellen Threads für alle
        ///   Ressourcenzuordnungen, die diese stark typisierte Ressourcenklasse verwenden.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dächer ähnelt.
        /// </summary>
        public static string CategoryName {
            get {
                return ResourceManager.GetString("CategoryName", resourceCulture);
            }
        }
        
        public static string CorrugatedSheet {
            get {
                return ResourceManager.GetString("CorrugatedSheet", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Firstlatten ähnelt.
        /// </summary>
        public static string CrownTile {
            get {
                return ResourceManager.GetString("CrownTile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bogen ähnelt.
        /// </summary>
        public static string DormerArc {
            get {
                return ResourceManager.GetString("DormerArc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachgauben-Standardprobleme ähnelt.
        /// </summary>
        public static string DormerDefaultDlg {
            get {
                return ResourceManager.GetString("DormerDefaultDlg", resourceCulture);
            }
        }
        
        public static string DormerEyebrow {
            get {
                return ResourceManager.GetString("DormerEyebrow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Vorn ähnelt.
        /// </summary>
        public static string DormerFront {
            get {
                return ResourceManager.GetString("DormerFront", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Spitzgiebel ähnelt.
        /// </summary>
        public static string DormerGable {
            get {
                return ResourceManager.GetString("DormerGable", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Walmdach ähnelt.
        /// </summary>
        public static string DormerHip {
            get {
                return ResourceManager.GetString("DormerHip", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Punkt 1 ähnelt.
        /// </summary>
        public static string DormerHow1 {
            get {
                return ResourceManager.GetString("DormerHow1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Klicken Sie das Abschlussfenster an.
        /// </summary>
        public static string DormerHow2P {
            get {
                return ResourceManager.GetString("DormerHow2P", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Links ähnelt.
        /// </summary>
        public static string DormerLeft {
            get {
                return ResourceManager.GetString("DormerLeft", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Rechts ähnelt.
        /// </summary>
        public static string DormerRight {
            get {
                return ResourceManager.GetString("DormerRight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dächer ähnelt.
        /// </summary>
        public static string Dormers {
            get {
                return ResourceManager.GetString("Dormers", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Lukarne ähnelt.
        /// </summary>
        public static string DormerShed {
            get {
                return ResourceManager.GetString("DormerShed", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Trapez ähnelt.
        /// </summary>
        public static string DormerTrapez {
            get {
                return ResourceManager.GetString("DormerTrapez", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dreieck ähnelt.
        /// </summary>
        public static string DormerTriangle {
            get {
                return ResourceManager.GetString("DormerTriangle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Zwerchgiebel ähnelt.
        /// </summary>
        public static string DormerWings {
            get {
                return ResourceManager.GetString("DormerWings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachaufsatz bestimmt sich aus der Bemaßung des Firstes bzw. der Trauf ähnelt.
        /// </summary>
        public static string howRoofAuto {
            get {
                return ResourceManager.GetString("howRoofAuto", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachaufsatz als Polygon in der 1. Ansicht zeichnen ähnelt.
        /// </summary>
        public static string howRoofPoly {
            get {
                return ResourceManager.GetString("howRoofPoly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachaufsatz als Rechteck in der 1. Ansicht zeichnen ähnelt.
        /// </summary>
        public static string howRoofRect {
            get {
                return ResourceManager.GetString("howRoofRect", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachaufsatz einfügen ähnelt.
        /// </summary>
        public static string insertRoofShape {
            get {
                return ResourceManager.GetString("insertRoofShape", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Aufschiebung ähnelt.
        /// </summary>
        public static string JampSill_cbo_aufschiebung {
            get {
                return ResourceManager.GetString("JampSill_cbo_aufschiebung", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bute ähnelt.
        /// </summary>
        public static string JampSill_cbo_crease {
            get {
                return ResourceManager.GetString("JampSill_cbo_crease", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Traufe ähnelt.
        /// </summary>
        public static string JampSill_cbo_eaves {
            get {
                return ResourceManager.GetString("JampSill_cbo_eaves", resourceCulture);
            }
        }
        
        public static string JampSill_cbo_ridge {
            get {
                return ResourceManager.GetString("JampSill_cbo_ridge", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Wertung ähnelt.
        /// </summary>
        public static string JampSillPage {
            get {
                return ResourceManager.GetString("JampSillPage", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bestandsliste Dach einfügen ähnelt.
        /// </summary>
        public static string menuTimberList {
            get {
                return ResourceManager.GetString("menuTimberList", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge mit dem Autor des PlugIns.
        /// </summary>
        public static string PlugInAuthor {
            get {
                return ResourceManager.GetString("PlugInAuthor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Ermöglicht die Konstruktion von Dächern und Dachgauben ...
        /// </summary>
        public static string PlugInDescription {
            get {
                return ResourceManager.GetString("PlugInDescription", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachkonstruktion ähnelt.
        /// </summary>
        public static string PlugInName {
            get {
                return ResourceManager.GetString("PlugInName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dach ähnelt.
        /// </summary>
        public static string Roof {
            get {
                return ResourceManager.GetString("Roof", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Punkt 1 ähnelt.
        /// </summary>
        public static string RoofHow1 {
            get {
                return ResourceManager.GetString("RoofHow1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Punkt 2 ähnelt.
        /// </summary>
        public static string RoofHow2 {
            get {
                return ResourceManager.GetString("RoofHow2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Klicken Sie die letztem Punkt an ähnelt.
        /// </summary>
        public static string RoofHow3 {
            get {
                return ResourceManager.GetString("RoofHow3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Wechsel auf Element Dachkante ähnelt.
        /// </summary>
        public static string RoofsideCopyDlg {
            get {
                return ResourceManager.GetString("RoofsideCopyDlg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Latte ähnelt.
        /// </summary>
        public static string Slat {
            get {
                return ResourceManager.GetString("Slat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Stehfalzblech ähnelt.
        /// </summary>
        public static string StandingSeam {
            get {
                return ResourceManager.GetString("StandingSeam", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Sparren-Anschlag ähnelt.
        /// </summary>
        public static string strAngleRafter {
            get {
                return ResourceManager.GetString("strAngleRafter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Unten ähnelt.
        /// </summary>
        public static string strBottom {
            get {
                return ResourceManager.GetString("strBottom", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachkonstruktion ähnelt.
        /// </summary>
        public static string strCategoryRoofConstruction {
            get {
                return ResourceManager.GetString("strCategoryRoofConstruction", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Mitte ähnelt.
        /// </summary>
        public static string strCenter {
            get {
                return ResourceManager.GetString("strCenter", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachdeckung nicht berechnen ähnelt.
        /// </summary>
        public static string strCladdingOnOff {
            get {
                return ResourceManager.GetString("strCladdingOnOff", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Hahnenbalken ähnelt.
        /// </summary>
        public static string strCollar {
            get {
                return ResourceManager.GetString("strCollar", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Allgemein ähnelt.
        /// </summary>
        public static string strCommon {
            get {
                return ResourceManager.GetString("strCommon", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Sparrenpfette ähnelt.
        /// </summary>
        public static string strCommonPurlin {
            get {
                return ResourceManager.GetString("strCommonPurlin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Tiefe ähnelt.
        /// </summary>
        public static string strDepth {
            get {
                return ResourceManager.GetString("strDepth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachgaube ähnelt.
        /// </summary>
        public static string strDormerDetails {
            get {
                return ResourceManager.GetString("strDormerDetails", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Untere Schnittfläche Dachschräge setzen ähnelt.
        /// </summary>
        public static string strDormerToolPoint1 {
            get {
                return ResourceManager.GetString("strDormerToolPoint1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Basis der Dachgaube in welcher Höhe?? ähnelt.
        /// </summary>
        public static string strDormerToolPoint2 {
            get {
                return ResourceManager.GetString("strDormerToolPoint2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachgaube einfügen ähnelt.
        /// </summary>
        public static string strDormerUndoText {
            get {
                return ResourceManager.GetString("strDormerUndoText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Freie Platzierung ähnelt.
        /// </summary>
        public static string strHowPlaceFree {
            get {
                return ResourceManager.GetString("strHowPlaceFree", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Matrix ähnelt.
        /// </summary>
        public static string strHowPlaceMatrix {
            get {
                return ResourceManager.GetString("strHowPlaceMatrix", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Referenzfläche ähnelt.
        /// </summary>
        public static string strHowPlaceReference {
            get {
                return ResourceManager.GetString("strHowPlaceReference", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Durchlaufpfette ähnelt.
        /// </summary>
        public static string strInferiorPurlin {
            get {
                return ResourceManager.GetString("strInferiorPurlin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bezeichnung ähnelt.
        /// </summary>
        public static string strLabel {
            get {
                return ResourceManager.GetString("strLabel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Länge ähnelt.
        /// </summary>
        public static string strLength {
            get {
                return ResourceManager.GetString("strLength", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Gesamtlänge ähnelt.
        /// </summary>
        public static string strLengthOverall {
            get {
                return ResourceManager.GetString("strLengthOverall", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Sonstiges Pfetten-Holz ähnelt.
        /// </summary>
        public static string strMiscellaneousWoodBeams {
            get {
                return ResourceManager.GetString("strMiscellaneousWoodBeams", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Nummer ähnelt.
        /// </summary>
        public static string strNumber {
            get {
                return ResourceManager.GetString("strNumber", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Position ähnelt.
        /// </summary>
        public static string strPosition {
            get {
                return ResourceManager.GetString("strPosition", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Projekt ähnelt.
        /// </summary>
        public static string strProjectName {
            get {
                return ResourceManager.GetString("strProjectName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Pfetten-Holz ähnelt.
        /// </summary>
        public static string strPurlin {
            get {
                return ResourceManager.GetString("strPurlin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachkonstruktionslage ähnelt.
        /// </summary>
        public static string strRafterFixDistance {
            get {
                return ResourceManager.GetString("strRafterFixDistance", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Firstpfette ähnelt.
        /// </summary>
        public static string strRidgePurlin {
            get {
                return ResourceManager.GetString("strRidgePurlin", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachkonstruktion ähnelt.
        /// </summary>
        public static string strRoof {
            get {
                return ResourceManager.GetString("strRoof", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachdeckung ähnelt.
        /// </summary>
        public static string strRoofCladding {
            get {
                return ResourceManager.GetString("strRoofCladding", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dach ähnelt.
        /// </summary>
        public static string strRoofDetails {
            get {
                return ResourceManager.GetString("strRoofDetails", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachaufsatz, Gebäudeerweiterung einfügen ähnelt.
        /// </summary>
        public static string strRoofInsert {
            get {
                return ResourceManager.GetString("strRoofInsert", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Giebelwand ähnelt.
        /// </summary>
        public static string strRoofSectionGableEnd {
            get {
                return ResourceManager.GetString("strRoofSectionGableEnd", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Walmdach ähnelt.
        /// </summary>
        public static string strRoofSectionHipped {
            get {
                return ResourceManager.GetString("strRoofSectionHipped", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Krüppelwalmdachwand ähnelt.
        /// </summary>
        public static string strRoofSectionHippedGableEnd {
            get {
                return ResourceManager.GetString("strRoofSectionHippedGableEnd", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Krüpelwalmdachwand mit Öffnung ähnelt.
        /// </summary>
        public static string strRoofSectionHippedGableEndWithHole {
            get {
                return ResourceManager.GetString("strRoofSectionHippedGableEndWithHole", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Mansarddach ähnelt.
        /// </summary>
        public static string strRoofSectionMansard {
            get {
                return ResourceManager.GetString("strRoofSectionMansard", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Mansarddach (Normgerecht)  ähnelt.
        /// </summary>
        public static string strRoofSectionMansardEx {
            get {
                return ResourceManager.GetString("strRoofSectionMansardEx", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachkonstruktion ähnelt.
        /// </summary>
        public static string strRoofSectionTitle {
            get {
                return ResourceManager.GetString("strRoofSectionTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Tragwerk ähnelt.
        /// </summary>
        public static string strRoofStructure {
            get {
                return ResourceManager.GetString("strRoofStructure", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachflächen ähnelt.
        /// </summary>
        public static string strRoofSurfaces {
            get {
                return ResourceManager.GetString("strRoofSurfaces", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dach zeichnen ähnelt.
        /// </summary>
        public static string strRoofUndoText {
            get {
                return ResourceManager.GetString("strRoofUndoText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachfenster ähnelt.
        /// </summary>
        public static string strRoofWindow {
            get {
                return ResourceManager.GetString("strRoofWindow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachfenster ähnelt.
        /// </summary>
        public static string strRoofWindowPlural {
            get {
                return ResourceManager.GetString("strRoofWindowPlural", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachfenster einfügen ähnelt.
        /// </summary>
        public static string strRoofWindowToolName {
            get {
                return ResourceManager.GetString("strRoofWindowToolName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Solar-Kollektoren ähnelt.
        /// </summary>
        public static string strSolarPanel {
            get {
                return ResourceManager.GetString("strSolarPanel", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Solarkollektor einfügen ähnelt.
        /// </summary>
        public static string strSolarPanelToolName {
            get {
                return ResourceManager.GetString("strSolarPanelToolName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Wähle eine geschlossene Kontur (neue Form setzen) ähnelt.
        /// </summary>
        public static string strStatusChooseContour {
            get {
                return ResourceManager.GetString("strStatusChooseContour", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Gesamtfläche ähnelt.
        /// </summary>
        public static string strSurfaceOverall {
            get {
                return ResourceManager.GetString("strSurfaceOverall", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bestandsliste ähnelt.
        /// </summary>
        public static string strTimberListTemplateFile {
            get {
                return ResourceManager.GetString("strTimberListTemplateFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Oben ähnelt.
        /// </summary>
        public static string strTop {
            get {
                return ResourceManager.GetString("strTop", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Gesamtvolumen ähnelt.
        /// </summary>
        public static string strVolumeOverall {
            get {
                return ResourceManager.GetString("strVolumeOverall", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Breite ähnelt.
        /// </summary>
        public static string strWidth {
            get {
                return ResourceManager.GetString("strWidth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Bestandsliste ähnelt.
        /// </summary>
        public static string strWoodenPartListRoof {
            get {
                return ResourceManager.GetString("strWoodenPartListRoof", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Import for the SDS (XML) ähnelt.
        /// </summary>
        public static string strXML_Import_SDS {
            get {
                return ResourceManager.GetString("strXML_Import_SDS", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Dachziegel ähnelt.
        /// </summary>
        public static string Tile {
            get {
                return ResourceManager.GetString("Tile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Sucht eine lokalisierte Zeichenfolge, die Trapezbleche ähnelt.
        /// </summary>
        public static string Trapeze {
            get {
                return ResourceManager.GetString("Trapeze", resourceCulture);
            }
        }
    }
}
