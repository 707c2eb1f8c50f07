using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.Configuration;
using System.IO;
using System.Web;
using System.Globalization;
using System.Threading;
using Microsoft.Win32;
using System.Diagnostics;
using evrilix.ListLabel14;
namespace evrilix.ListLabel14
{
    /// <summary>
    /// The main component used for printing, designing and exporting.
    /// </summary>
    [Description("The main component used for printing, designing and exporting.")]
    [CLSCompliant(true)]
    [DesignerCategory("Component")]
    [DefaultProperty("DataSource")]
    [DesignTimeVisible(true)]
    [DefaultEvent("DefineFields")]
    [ToolboxItem(true)]
    [DefaultBindingProperty("")]
    [ToolboxBitmap(typeof(resfinder), "listlabel14.ListLabel.bmp")]
    [ComplexBindingProperties("DataSource","DataMember")]
    [Designer(typeof(evrilix.ListLabel14.Design.ListLabelDesigner))]
    public class ListLabel : System.ComponentModel.Component, IDesignerFunctionEnumeration, IDesignerObjectEnumeration
    {
        #region Various properties and functions, all not affecting LL functionality
        /// <summary>
        /// Category attribute for the property grid that swaps the English category names for
        /// German captions when the UI culture asks for them; LlCategory is applied to most public
        /// members of ListLabel.
        /// </summary>
        protected class LlCategoryAttribute : CategoryAttribute
        {
            public LlCategoryAttribute(string category)
                : base(category)
            {
            }
            /// <summary>
            /// Returns a German caption only for the seven known category strings under a German
            /// UI; for any other culture or category it returns null, which the base
            /// CategoryAttribute takes as "no localization" and so keeps the English name.
            /// </summary>
            protected override string GetLocalizedString(string value)
            {
                // Only the calling thread's UI culture counts here; the component's Language
                // property and the culture passed to a constructor play no part in choosing the
                // caption.
                string culture = System.Threading.Thread.CurrentThread.CurrentUICulture.ThreeLetterWindowsLanguageName;
                // The comparison is against the exact three-letter code; any other culture,
                // including other German variants that report a different code, falls through to
                // the null result.
                if (culture == "DEU")
                    switch (value)
                    {
                        // The case labels are the private English constants below, so the string
                        // given to LlCategory must match one of them exactly, including case and
                        // the ampersand, to be translated.
                        case CategoryPrintDesign:
                            return "Print & Design Methoden";
                        case CategoryDesigner:
                            return "Designer";
                        case CategoryPreview:
                            return "Vorschau";
                        case CategoryPrint:
                            return "Druck";
                        case CategoryRepres:
                            return "Ersetzungscodes";
                        case CategoryConfigurations:
                            return "Konfigurationen";
                        case CategoryData:
                            return "Daten";
                    }
                // Null tells the base attribute to keep the original category text, so
                // untranslated categories still show up under their English name.
                return null;
            }
        }



        // constants
        private const string CategoryPrintDesign = "Print & Design methods";
        /// <summary>
        /// These strings serve twice: as the English names matched in GetLocalizedString and, for
        /// CategoryDesigner, as the fallback designer title that SimpleDesign uses when the caller
        /// passes a null title.
        /// </summary>
        private const string CategoryDesigner = "Designer";
        private const string CategoryPreview = "Preview";
        private const string CategoryPrint = "Print";
        private const string CategoryRepres = "Representation Codes";
        private const string CategoryConfigurations = "Configurations";
        private const string CategoryData = "Data";

        protected const int OBJ_ENHMETAFILE = 13;
        protected const int OBJ_BITMAP = 7;

        /// <summary>
        /// Holds the delegate handed to the native core as the notification callback; keeping it in
        /// a field keeps it reachable, so the garbage collector cannot collect the delegate while
        /// native code may still call through it.
        /// </summary>
        protected LlCallbackHandler m_cb;
        /// <summary>
        /// Decides whether Init and the Language setter register GeneralLlCallback and whether
        /// Dispose and the Language setter detach it first; the EnableCallbacks setter only changes
        /// this flag.
        /// </summary>
        private bool m_EnableCallbacks;
        /// <summary>
        /// Set from DataSource by PassDataStructure and AdvancedAutoPrint; DefineData and
        /// PrintDataView read its Relations to follow parent and child rows.
        /// </summary>
        private DataSet m_oDataSet;
        /// <summary>
        /// Only set when DataSource is a DataViewManager; when present, table views come from
        /// CreateDataView and nested views take their RowFilter from its DataViewSettings.
        /// </summary>
        private DataViewManager m_oDataViewManager;
        /// <summary>
        /// The three dialog style fields below are OR-ed together with the dialog mode in
        /// UpdateDlgboxMode; changing any of them through its property recomputes the whole mode.
        /// </summary>
        private LlDialog3DText m_Dialog3DText;
        private LlDialogFrame m_DialogFrame;
        /// <summary>
        /// Holds whatever was last assigned to PreviewControl: a ListLabelPreviewControl,
        /// PrintPreviewControl, PrintPreviewDialog, ListLabelDocument, or the marker string that
        /// the designer paths assign while their preview is active.
        /// </summary>
        private object m_PreviewControl;
        /// <summary>
        /// The next three collections are created empty in Init; UpdateLLXBase checks the function
        /// and object counts, and the callback consults the actions for menu selection and toolbar
        /// state.
        /// </summary>
        private DesignerFunctionCollection m_DesignerFunctions;
        private DesignerObjectCollection m_DesignerObjects;
        private DesignerActionCollection m_DesignerActions;
        private LlDebug m_Debug;
        private FieldCollection m_Fields;
        private VariableCollection m_Variables;
        private ChartFieldCollection m_ChartFields;
        /// <summary>
        /// The main core job, created in Init and used for everything unless Core routes a call to
        /// coreForDesignerPrint.
        /// </summary>
        protected LlCore m_Core;
        /// <summary>
        /// Non-null only while SimpleDesign or AdvancedAutoDesign has the designer open with
        /// preview enabled; Core returns it to threads other than the creating one, and
        /// OnNotifyProgress stays silent while it exists.
        /// </summary>
        protected LlCore coreForDesignerPrint;
        /// <summary>
        /// True while AutoDesign or AutoPrint runs; SimpleDesign and SimplePrint then raise the
        /// internal OnAutoDefineVariables and OnAutoDefineFields instead of the host's
        /// DefineVariables and DefineFields events.
        /// </summary>
        internal bool IsAutoDefineMode;
        /// <summary>
        /// Managed thread id recorded in Init; the Core getter compares the caller's id with it to
        /// choose between the two core instances.
        /// </summary>
        protected int CreatingThreadId;

        // event handlers
        private AutoDefineElementHandler autoDefineField;
        /// <summary>
        /// Backing delegates for the events below; GeneralLlCallback and the print loops test them
        /// for null before building event arguments, so an event without subscribers costs no
        /// structure marshalling.
        /// </summary>
        private AutoDefineElementHandler autoDefineVariable;
        private AutoDefineNewLineHandler autoDefineNewLine;
        private AutoDefineNewPageHandler autoDefineNewPage;
        private AutoDefineDataItemHandler autoDefineTable;
        private AutoDefineDataItemHandler autoDefineTableSortOrder;
        private AutoDefineDataItemHandler autoDefineTableRelation;
        private DefineVariablesHandler defineVariables;
        private DefineFieldsHandler defineFields;
        private DefinePrintOptionsHandler definePrintOptions;
        private ShowHelpHandler showHelp;
        private EnableMenuHandler enableMenu;
        private ModifyMenuHandler modifyMenu;
        private SelectMenuHandler selectMenu;
        private ViewerButtonStateHandler viewerButtonState;
        private ViewerButtonClickedHandler viewerButtonClicked;
        private VariableHelpTextHandler variableHelpText;
        private ExpressionErrorHandler expressionError;
        private FailsFilterHandler failsFilter;
        private ChangeDCPropertiesCreateHandler changeDCPropertiesCreate;
        private ChangeDCPropertiesPageHandler changeDCPropertiesPage;
        private ChangeDCPropertiesDocHandler changeDCPropertiesDoc;
        private InfoMeterHandler infoMeter;
        private DrawTableLineHandler drawTableLine;
        private DrawTableFieldHandler drawTableField;
        private DrawProjectHandler drawProject;
        private DrawPageHandler drawPage;
        private DrawObjectHandler drawObject;
        private HostPrinterHandler hostPrinter;
        private EvaluateHandler evaluate;
        private EditUserObjectHandler editUserObject;
        private DrawUserObjectHandler drawUserObject;
        private PrintJobInfoHandler printJobInfo;
        private SaveFilenameHandler saveFilename;
        private NotifyProgressHandler notifyProgress;
        private ProjectLoadedHandler projectLoaded;
        private DesignerPrintJobHandler designerPrintJob;

        /// <summary>
        /// Created in Init; PassDataStructure asks its Fields for display names when it declares
        /// sort orders, so replacing it changes how sort orders are labelled.
        /// </summary>
        [Description("Allows localization of database elements in the Designer.")]
        [Browsable(false)]
        [LlCategory("Data")]
        public ListLabelDictionary Dictionary = null;

        /// <summary>
        /// Any non-null value switches the parameterless Design and Print overloads and the full
        /// overloads to the databound paths and to the Auto* defaults.
        /// </summary>
        private object m_DataSource;
        /// <summary>
        /// Created by InitDataBinding from DataSource and DataMember; its enumerator's current
        /// record is what DefineMasterRow and DefineDetailRows declare.
        /// </summary>
        private LlDataSource m_MasterSource;
        private LlDataSourceEnumerator m_MasterSourceEnumerator;
        /// <summary>
        /// Enumerators kept between calls to the COM-style Next methods; null means the next call
        /// starts a fresh enumeration.
        /// </summary>
        private DesignerFunctionCollection.DesignerFunctionEnumerator m_DesignerFunctionEnumerator;
        private DesignerObjectCollection.DesignerObjectEnumerator m_DesignerObjectEnumerator;

        /// <summary>
        /// Draw handlers per user object, looked up by the lower-cased object name in
        /// GeneralLlCallback; a key stored with upper-case letters is never found and the general
        /// DrawUserObject event runs instead.
        /// </summary>
        internal Hashtable UserObjects = new Hashtable();
        /// <summary>
        /// Edit dialog handlers per user object, keyed and looked up the same lower-cased way as
        /// UserObjects.
        /// </summary>
        internal Hashtable UserObjectsDialogs = new Hashtable();
        /// <summary>
        /// Cached copies returned by LicensingInfo and ProjectPassword; the setters also push the
        /// values into the core, and the Language setter re-applies them after reopening the job.
        /// </summary>
        private string m_sLicensingInfo = string.Empty;
        private string m_sProjectPassword = string.Empty;
        private LlLanguage m_Language = LlLanguage.Default;
        /// <summary>
        /// Applied to the core as the RTF version limit before each LlJobOpen in the Language
        /// setter; the end of Init overwrites this start value with whatever the core reports.
        /// </summary>
        private int m_MaxRTFVersion = 1025;
        /// <summary>
        /// When false, AutoDesign and AutoPrint skip the DataSet and generic-list routes and
        /// DefineMasterRow skips the DataRow shortcut, leaving only the enumerator path.
        /// </summary>
        private bool m_bAdvancedDataBinding = true;
        private LlDialogBitmapButton m_DialogButtons = LlDialogBitmapButton.Without_Bitmaps;
        private LlDialogMode m_DialogMode = LlDialogMode.Office2003;
        /// <summary>
        /// Key/value pairs that SetExportOptions hands to the core's export extension on each print
        /// or preview; "Export.Target" is treated specially.
        /// </summary>
        private ListLabelExportOptions m_ExportOptions = new ListLabelExportOptions();
        /// <summary>
        /// Relation keys already followed during one DefineData walk; cleared at recursion level 0
        /// so each top-level row starts fresh, which stops the walk from looping over the same
        /// relation.
        /// </summary>
        private StringCollection m_VisitedRelations = new StringCollection();
        /// <summary>
        /// Names of tables already declared to the core in the current PassDataStructure run, so a
        /// table reachable by several relations is declared only once.
        /// </summary>
        private ArrayList passedTables = new ArrayList();

        // needed by RunReport
        private String m_DataMember = String.Empty;

        // auto design private members
        private string m_AutoDesignerFile = string.Empty;
        /// <summary>
        /// Defaults for the databound overloads: Print and Design read these properties whenever
        /// DataSource is set and the caller leaves the value out.
        /// </summary>
        private LlPrintMode m_AutoDestination = LlPrintMode.Preview;
        private string m_AutoDialogTitle = string.Empty;
        private LlBoxType m_AutoBoxType = LlBoxType.StandardAbort;
        private LlAutoMasterMode m_AutoMasterMode = LlAutoMasterMode.AsFields;
        private LlProject m_AutoProjectType = LlProject.List;
        private bool m_AutoFileAlsoNew = true;
        private bool m_AutoShowPrintOptions = true;
        private bool m_AutoShowSelectFile = true;
        private bool m_AutoDesignerPreview = true;
        /// <summary>
        /// Created lazily by the DesignerWorkspace getter.
        /// </summary>
        private ListLabelDesignerWorkspace internalDesignerWorkspace;
        #endregion

        #region Events

        /// <summary>
        /// Raised from DefineRecord for each item of an enumerator-bound record declared as a
        /// field; the handler can rename, retype or suppress the field. On the DataSet path the
        /// delegate is instead handed to Fields.AddFromDataRow.
        /// </summary>
        [Description("This event will be called when a field is declared in the databound mode. The parameters are supplied By Reference so that they could be modified.")]
        [LlCategory("Data")]
        public event AutoDefineElementHandler AutoDefineField
        {
            // Synchronized locks the ListLabel instance during add and remove, so subscriptions
            // from several threads do not lose handlers; raising the event does not take that
            // lock.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { autoDefineField += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { autoDefineField -= value; }
        }

        /// <summary>
        /// Raised from DefineRecord for record items declared as variables; on the DataSet path the
        /// delegate goes to Variables.AddFromDataRow for the master level in AsVariables mode.
        /// </summary>
        [LlCategory("Data")]
        [Description("This event will be called when a variable is declared in the databound mode. The parameters are supplied By Reference so that they could be modified.")]
        public event AutoDefineElementHandler AutoDefineVariable
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { autoDefineVariable += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { autoDefineVariable -= value; }
        }

        /// <summary>
        /// Raised by PrintDataView before each LlPrintFields attempt, by OnAutoDefineFields on
        /// every call, and once with the design flag true at the end of PassDataStructure, so
        /// handlers can add virtual fields in both design and print.
        /// </summary>
        [LlCategory("Data")]
        [Description("Will be called when a new table line is about to begin in the databound mode. Useful to define additional fields that could even be virtual (not from the database).")]
        public event AutoDefineNewLineHandler AutoDefineNewLine
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { autoDefineNewLine += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { autoDefineNewLine -= value; }
        }

        /// <summary>
        /// Raised before each LlPrint attempt in the databound loops, while LlPrintFields or
        /// LlPrintFieldsEnd report -998 in PrintDataView, at the start of OnAutoDefineVariables,
        /// and once with the design flag true at the end of PassDataStructure.
        /// </summary>
        [Description("Will be called when a new page is about to begin in the databound mode. Useful to define additional variables that could even be virtual (not from the database).")]
        [LlCategory("Data")]
        public event AutoDefineNewPageHandler AutoDefineNewPage
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { autoDefineNewPage += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { autoDefineNewPage -= value; }
        }

        /// <summary>
        /// PassDataStructure and DefineChildTables raise this once per table; setting Suppress
        /// skips LlDbAddTable and that table's fields and sort orders.
        /// </summary>
        [LlCategory("Data")]
        [Description("Will be called when a sort order is declared in the databound mode. Useful to suppress the table or give it an alternative name.")]
        public event AutoDefineDataItemHandler AutoDefineTable
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { autoDefineTable += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { autoDefineTable -= value; }
        }

        /// <summary>
        /// Raised twice per column of each declared table, first with "&lt;column&gt; ASC" and then
        /// "&lt;column&gt; DESC"; the possibly renamed Name is what the core receives as the sort
        /// order key.
        /// </summary>
        [LlCategory("Data")]
        [Description("Will be called when a sort order is declared in the databound mode. Useful to suppress the sort order or give it an alternative name.")]
        public event AutoDefineDataItemHandler AutoDefineTableSortOrder
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { autoDefineTableSortOrder += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { autoDefineTableSortOrder -= value; }
        }

        /// <summary>
        /// Raised once per relation declared; setting Suppress keeps the relation from the core, so
        /// the designer cannot nest that child table under its parent.
        /// </summary>
        [LlCategory("Data")]
        [Description("Will be called when a data relation is declared in the databound mode. Useful to suppress the relation or give it an alternative name.")]
        public event AutoDefineDataItemHandler AutoDefineTableRelation
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { autoDefineTableRelation += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { autoDefineTableRelation -= value; }
        }

        /// <summary>
        /// Raised through OnDefineVariables when IsAutoDefineMode is false: once in SimpleDesign,
        /// and in SimplePrint once with the design flag set, then per page or per record; the
        /// handler reports progress and the last record through the event arguments.
        /// </summary>
        [Description("This event is called by the methods Print or Design. All variables should be defined here.")]
        [LlCategory("Print & Design methods")]
        public event DefineVariablesHandler DefineVariables
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { defineVariables += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { defineVariables -= value; }
        }

        /// <summary>
        /// Raised for list projects only: once in SimpleDesign, and in SimplePrint once in design
        /// mode and then once per table line; the handler's IsLastRecord and ResetProjectState
        /// drive the print loop.
        /// </summary>
        [LlCategory("Print & Design methods")]
        [Description("This event is called by the methods Print or Design for list typed projects. All fields should be defined here.")]
        public event DefineFieldsHandler DefineFields
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { defineFields += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { defineFields -= value; }
        }

        /// <summary>
        /// Raised after LlPrintWithBoxStart and before SetExportOptions, so ExportOptions entries
        /// are applied after anything the handler sets; in a web app a subscriber here also lifts
        /// the empty-ExportOptions check.
        /// </summary>
        [LlCategory("Print & Design methods")]
        [Description("This event is called by the methods Print or Design for allowing any Options to be set after LlPrint[WithBox]Start.")]
        public event DefinePrintOptionsHandler DefinePrintOptions
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { definePrintOptions += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { definePrintOptions -= value; }
        }

        /// <summary>
        /// Raised for callback message 30; the event arguments carry the help type and id unpacked
        /// from the high and low words of the message parameter.
        /// </summary>
        [LlCategory("Designer")]
        [Description("This event can be used to provide an external help system.")]
        public event ShowHelpHandler ShowHelp
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { showHelp += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { showHelp -= value; }
        }

        /// <summary>
        /// Raised for callback message 31 with the raw message parameter.
        /// </summary>
        [LlCategory("Designer")]
        [Description("This event can be used by the application to control which menu items and buttons are available in the Designer. The event is called when a menu is changed.")]
        public event EnableMenuHandler EnableMenu
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { enableMenu += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { enableMenu -= value; }
        }

        /// <summary>
        /// Raised for callback message 32 with the raw message parameter.
        /// </summary>
        [Description("This event can be used by the application to disable menu items and toolbar buttons. It is called whenever a menu is created.")]
        [LlCategory("Designer")]
        public event ModifyMenuHandler ModifyMenu
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { modifyMenu += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { modifyMenu -= value; }
        }

        /// <summary>
        /// Raised for callback message 33 only when no entry in DesignerActions has the selected
        /// menu id; IsProcessed decides whether 1 or 0 goes back to the core.
        /// </summary>
        [LlCategory("Designer")]
        [Description("This event is triggered, if a menu item or toolbar button was clicked in the Designer.")]
        public event SelectMenuHandler SelectMenu
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { selectMenu += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { selectMenu -= value; }
        }

        /// <summary>
        /// Raised for callback message 34; the State the handler leaves in the arguments is
        /// returned to the core as the button state.
        /// </summary>
        [Description("This event is used to query the status of the toolbar buttons in the stand alone real data preview.")]
        [LlCategory("Preview")]
        public event ViewerButtonStateHandler ViewerButtonState
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { viewerButtonState += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { viewerButtonState -= value; }
        }

        /// <summary>
        /// Raised for callback message 38; IsProcessed is returned to the core as 1 or 0.
        /// </summary>
        [Description("This event is called if a button was clicked in the stand alone real data preview.")]
        [LlCategory("Preview")]
        public event ViewerButtonClickedHandler ViewerButtonClicked
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { viewerButtonClicked += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { viewerButtonClicked -= value; }
        }

        /// <summary>
        /// Raised for callback message 35; the HelpText the handler sets is copied to unmanaged
        /// memory and its address is returned to the core.
        /// </summary>
        [Description("This event can be used by the application to provide description texts for a variable or field.")]
        [LlCategory("Designer")]
        public event VariableHelpTextHandler VariableHelpText
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { variableHelpText += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { variableHelpText -= value; }
        }

        /// <summary>
        /// Raised for callback message 51 with the error text read as an ANSI string from the
        /// message parameter.
        /// </summary>
        [Description("This event is called if an expression error was detected within a project.")]
        [LlCategory("Print")]
        public event ExpressionErrorHandler ExpressionError
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { expressionError += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { expressionError -= value; }
        }

        /// <summary>
        /// Raised for callback message 1000 with empty event arguments.
        /// </summary>
        [Description("This event is called if the last record passed was not printed because it did not match the filter condition.")]
        [LlCategory("Print")]
        public event FailsFilterHandler FailsFilter
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { failsFilter += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { failsFilter -= value; }
        }

        /// <summary>
        /// Raised for callback message 52; the printer structure is copied back to native memory
        /// after the handler runs, so changes to CallbackData reach the core.
        /// </summary>
        [Description("This event allows the host application to modify the printer DC.")]
        [LlCategory("Print")]
        public event ChangeDCPropertiesCreateHandler ChangeDCPropertiesCreate
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { changeDCPropertiesCreate += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { changeDCPropertiesCreate -= value; }
        }

        /// <summary>
        /// Raised for callback message 54; like the other DC events, CallbackData is written back
        /// after the handler.
        /// </summary>
        [Description("This event allows the host application to modify the printer DC.")]
        [LlCategory("Print")]
        public event ChangeDCPropertiesPageHandler ChangeDCPropertiesPage
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { changeDCPropertiesPage += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { changeDCPropertiesPage -= value; }
        }

        /// <summary>
        /// Raised for callback message 53, with CallbackData written back after the handler.
        /// </summary>
        [Description("This event allows the host application to modify the printer DC.")]
        [LlCategory("Print")]
        public event ChangeDCPropertiesDocHandler ChangeDCPropertiesDoc
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { changeDCPropertiesDoc += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { changeDCPropertiesDoc -= value; }
        }

        /// <summary>
        /// Raised for callback message 37 with the meter structure read from the message parameter.
        /// </summary>
        [Description("An event indicating that a possibly time consuming operation with the objects will be performed.")]
        [LlCategory("Designer")]
        public event InfoMeterHandler InfoMeter
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { infoMeter += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { infoMeter -= value; }
        }

        /// <summary>
        /// Raised for callback message 10; the arguments are disposed right after the handlers
        /// return, so handlers must not keep them.
        /// </summary>
        [LlCategory("Print")]
        [Description("This event can be used to modify the colouring of table lines, e.g. colour every second line. It is triggered if the property TableColoring is set to COLORING_PROGRAM or COLORING_DONTCARE.")]
        public event DrawTableLineHandler DrawTableLine
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { drawTableLine += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { drawTableLine -= value; }
        }

        /// <summary>
        /// Raised for callback message 11 and disposed right after the handlers return.
        /// </summary>
        [Description("This event can be used to modify the colouring of table fields. It is triggered if TableColoring is set to COLORING_PROGRAM or COLORING_DONTCARE.")]
        [LlCategory("Print")]
        public event DrawTableFieldHandler DrawTableField
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { drawTableField += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { drawTableField -= value; }
        }

        /// <summary>
        /// Raised for callback message 22 and disposed right after the handlers return.
        /// </summary>
        [LlCategory("Print")]
        [Description("This event can be used by the application to provide additional drawings on label- or card-projects. Important: No method resulting in output (e.g. LlPrint) may be called within the event.")]
        public event DrawProjectHandler DrawProject
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { drawProject += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { drawProject -= value; }
        }

        /// <summary>
        /// Raised for callback message 21 and disposed right after the handlers return.
        /// </summary>
        [Description("This event can be used by the application to provide additional drawings on a page.")]
        [LlCategory("Print")]
        public event DrawPageHandler DrawPage
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { drawPage += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { drawPage -= value; }
        }

        /// <summary>
        /// Raised for callback message 20; HideObject decides whether 1 or 0 is returned to the
        /// core, and CallbackData is written back first.
        /// </summary>
        [Description("This event can be used by the application to influence the output of a certain object. The application itself can draw into the object rectangle or hide the object. Important: No method resulting in output (e.g. LlPrint) may be called within the event. ")]
        [LlCategory("Print")]
        public event DrawObjectHandler DrawObject
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { drawObject += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { drawObject -= value; }
        }

        /// <summary>
        /// Raised for callback message 40; the printer structure is written back and ResultValue is
        /// returned to the core.
        /// </summary>
        [LlCategory("Print")]
        [Description("This event allows the application to provide one or two device contexts to use with the Designer and for printing.")]
        public event HostPrinterHandler HostPrinter
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { hostPrinter += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { hostPrinter -= value; }
        }

        /// <summary>
        /// Raised for callback message 12; the function structure in CallbackData is written back
        /// so the core sees the result the handler filled in.
        /// </summary>
        [Description("Asks the application for the interpretation of the contents of the function External$ in an expression.")]
        [LlCategory("Print")]
        public event EvaluateHandler Evaluate
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { evaluate += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { evaluate -= value; }
        }

        /// <summary>
        /// Raised for callback message 1 only when no UserObjectsDialogs entry matches the
        /// lower-cased object name; CallbackData is written back afterwards.
        /// </summary>
        [Category("Designer")]
        [Description("This event asks the program to provide an object specific dialog for an user object. This dialog should provide settings for the object parameters. It is only called for variables/fields declared as LL_DRAWING_USEROBJ_DLG. Important: No method resulting in output (e.g. LlPrint) may be called within the event.")]
        public event EditUserObjectHandler EditUserObject
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { editUserObject += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { editUserObject -= value; }
        }

        /// <summary>
        /// Raised for callback message 0 only when no UserObjects entry matches; the Graphics is
        /// flushed and CallbackData written back before the arguments are disposed.
        /// </summary>
        [Description("This event is called to provide drawing routines for an user object. Important: No method resulting in output (e.g. LlPrint) may be called within the event.")]
        [LlCategory("Print")]
        public event DrawUserObjectHandler DrawUserObject
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { drawUserObject += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { drawUserObject -= value; }
        }

        /// <summary>
        /// Raised for callback message 58 with the job info structure read from the message
        /// parameter.
        /// </summary>
        [Description("This event informs the application about the progress of the print job. For status codes, see JOB_STATUS_XXX constants in the Windows API documentation.")]
        [LlCategory("Print")]
        public event PrintJobInfoHandler PrintJobInfo
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { printJobInfo += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { printJobInfo -= value; }
        }

        /// <summary>
        /// Raised for callback message 61 and also directly after every file selection dialog in
        /// the design and print paths, with the name the dialog left.
        /// </summary>
        [Description("This event is called if a project file is stored in the Designer.")]
        [LlCategory("Designer")]
        public event SaveFilenameHandler SaveFilename
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { saveFilename += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { saveFilename -= value; }
        }

        /// <summary>
        /// Raised through OnNotifyProgress from the print loops with a progress value clamped or
        /// computed to 0..100; it stays silent while the designer preview core exists.
        /// </summary>
        [LlCategory("Print")]
        [Description("This event is called whenever the progress information is updated in databound mode.")]
        public event NotifyProgressHandler NotifyProgress
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { notifyProgress += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { notifyProgress -= value; }
        }

        /// <summary>
        /// Raised for callback message 63 with empty event arguments.
        /// </summary>
        [Description("This event is called whenever a project is loaded in the Designer.")]
        [LlCategory("Designer")]
        public event ProjectLoadedHandler ProjectLoaded
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { projectLoaded += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { projectLoaded -= value; }
        }

        /// <summary>
        /// Raised for callback message 66, whose ReturnValue goes back to the core; the designer
        /// paths subscribe AutoDesignerPrintJobHandler here for the lifetime of the designer.
        /// </summary>
        [Description("This event is used to provide printing events for the Designer.")]
        [LlCategory("Designer")]
        public event DesignerPrintJobHandler DesignerPrintJob
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { designerPrintJob += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { designerPrintJob -= value; }
        }
        #endregion

        #region Initialization

        /// <summary>
        /// Initializes a new instance of the ListLabel class.
        /// </summary>
        public ListLabel()
        {
            // Initialize printing core and designer
            Init(m_Language, null, true, null);
        }
        /// <summary>
        /// Initializes a new instance of the ListLabel class.
        /// </summary>
        /// <param name="language">The language for dialogs and standard functions</param>
        public ListLabel(LlLanguage language)
        {
            // Callbacks are enabled and no log file is set; the language still may be replaced
            // from appSettings when it is LlLanguage.Default.
            Init(language, null, true, null);
        }

        /// <summary>
        /// With enableCallbacks false no notification callback is registered, so none of the
        /// callback-driven events (drawing, menus, help, DC and job events) can fire.
        /// </summary>
        public ListLabel(LlLanguage language, bool enableCallbacks)
        {
            Init(language, null, enableCallbacks, null);
        }

        /// <summary>
        /// A non-null path overrides any path from appSettings and switches logging to file on.
        /// </summary>
        public ListLabel(LlLanguage language, bool enableCallbacks, string debugLogFilePath)
        {
            Init(language, null, enableCallbacks, debugLogFilePath);
        }

        /// <summary>
        /// The job is opened with the culture's LCID instead of a language value; m_Language stays
        /// Default, and the appSettings language is read but not used for opening.
        /// </summary>
        public ListLabel(CultureInfo culture)
        {
            Init(LlLanguage.Default, culture, true, null);
        }

        public ListLabel(CultureInfo culture, bool enableCallbacks)
        {
            Init(LlLanguage.Default, culture, enableCallbacks, null);
        }

        public ListLabel(CultureInfo culture, bool enableCallbacks, string debugLogFilePath)
        {
            Init(LlLanguage.Default, culture, enableCallbacks, debugLogFilePath);
        }


        /// <summary>
        /// Runs once from every constructor; the order matters, because the job must be open before
        /// the callback, collections and option properties are set, and the worker and dictionary
        /// need this instance.
        /// </summary>
        protected void Init(LlLanguage language, CultureInfo culture, bool enableCallbacks, string debugLogFilePath)
        {
            // Recorded before anything else so the Core getter can tell the creating thread from
            // the designer preview's worker threads.
            CreatingThreadId = GetCurrentThreadId();

            // The worker runs designer preview and export jobs on a separate thread in
            // AutoDesignerPrintJobHandler.
            worker = new ListLabelPrintWorker(this);

            // Printing core
            if (Core == null)
                m_Core = new LlCore(this);
            // The dictionary is created before any data is declared, since PassDataStructure
            // queries it for sort order display names.
            Dictionary = new ListLabelDictionary(this);

            // setting up debugging
            Debug = LlDebug.Disabled;
            // Settings come from appSettings of the application configuration; a missing key
            // yields null and leaves the defaults untouched.
            string tempDebugLogFilePath = System.Configuration.ConfigurationManager.AppSettings["ListLabel DebugLogFilePath"];
            if (tempDebugLogFilePath != null)
            {
                // The configured path is applied to the core at once, but logging is only switched
                // on when the enable setting below is present.
                Core.LlSetOptionString(LlOptionString.LogFilePath, tempDebugLogFilePath);
            }
            // Only the exact string "1" enables logging; values such as "true" or "yes" leave
            // debugging disabled.
            string tempEnableDebug = System.Configuration.ConfigurationManager.AppSettings["ListLabel EnableDebug"];
            if (tempEnableDebug != null && tempEnableDebug == "1")
            {
                // File logging is chosen only when a log path was also configured; otherwise
                // logging is enabled without LogToFile.
                if (tempDebugLogFilePath != null)
                    Debug = LlDebug.Enabled | LlDebug.LogToFile;
                else
                    Debug = LlDebug.Enabled;
            }
            // The configured language is consulted only when the caller passed Default, so an
            // explicit language argument always wins.
            if (language == LlLanguage.Default)
            {
                string tempLanguage = System.Configuration.ConfigurationManager.AppSettings["ListLabel Language"];
                if (tempLanguage != null)
                {
                    // Parsing ignores case; a value that matches no member makes Enum.Parse throw,
                    // and the catch falls back to Default without reporting it.
                    try
                    {
                        language = (LlLanguage)Enum.Parse(typeof(LlLanguage), tempLanguage, true);
                    }
                    catch
                    {
                        language = LlLanguage.Default;
                    }
                }
            }
            // A path given to the constructor overrides any configured path and forces file
            // logging, even when the enable setting is absent.
            if (debugLogFilePath != null)
            {
                Core.LlSetOptionString(LlOptionString.LogFilePath, debugLogFilePath);
                Debug = LlDebug.Enabled | LlDebug.LogToFile;
            }
            // A culture, when given, wins over the language: the job is opened by LCID and
            // m_Language is left unchanged.
            if (culture != null)
                Core.LlJobOpenLCID(culture.LCID);
            else
            {
                m_Language = language;
                Core.LlJobOpen((int)language);
            }
            // The dialog style fields still hold their declared defaults here, so the first dialog
            // mode reflects Office2003 and the zero values of frame and 3D text.
            UpdateDlgboxMode();
            // Registration needs the open job; int.MaxValue sets every mask bit except the sign
            // bit, asking the core for every notification kind.
            m_EnableCallbacks = enableCallbacks;
            if (m_EnableCallbacks)
            {
                m_cb = new LlCallbackHandler(GeneralLlCallback);
                Core.LlSetNotificationCallback(m_cb);
                Core.LlSetOption(LlOption.CallbackMask, int.MaxValue);
            }

            // Collections
            m_Fields = new FieldCollection(this);
            // Collections are created after the job is open because they are bound to this
            // component and declare their items through it.
            m_Variables = new VariableCollection(this);
            m_ChartFields = new ChartFieldCollection(this);

            // Designer functions
            m_DesignerFunctions = new DesignerFunctionCollection();

            // Designer objects
            m_DesignerObjects = new DesignerObjectCollection();

            // Designer actions
            m_DesignerActions = new DesignerActionCollection();

            // Designer related
            LicensingInfo = string.Empty;

            // From here on the defaults are written through the option properties, most of which
            // push straight into the core; reordering them before the job is open would break.
            ProjectPassword = string.Empty;
            HelpAvailable = true;

            // Printing core
            AutoMultipage = true;

            // The core holds these values, not the component, which is why the Language setter has
            // to snapshot and restore them when it reopens the job.
            SpaceOptimization = true;
            VarsCaseSensitive = false;
            XlatVarNames = true;
            CreateInfo = true;
            AddVarsToFields = false;
            ConvertCRLF = false;
            DelayTableHeader = true;
            EMFResolution = 0;
            MultipleTableLines = true;
            NewExpressions = LlNewExpressions.Formula;
            NoNoTableCheck = true;
            NoParameterCheck = false;
            OfnDialogExplorer = true;
            SortVariables = true;
            StorageSystem = LlStorageSystem.SingleFile;
            SupportPageBreak = true;
            TableColoring = LlTableColoring.ListLabel;
            UseBarcodeSizes = false;
            UseHostprinter = false;
            InterCharSpacing = false;
            IncludeFontDescent = true;
            UseChartFields = false;
            // Repeats the assignment made earlier so the property and the flag agree; it does not
            // register or remove the callback.
            EnableCallbacks = enableCallbacks;
            Dialog3DText = LlDialog3DText.Texts_2D;
            CompressStorage = false;
            // 100 is the starting zoom in percent for the preview window.
            PreviewZoom = 100;
            TabStops = LlTabStop.Delete;
            DialogButtons = LlDialogBitmapButton.Without_Bitmaps;
            DialogFrame = LlDialogFrame.Standard;
            DialogMode = LlDialogMode.Office2003;
            NoPrintJobSupervision = false;
            IncrementalPreview = true;
            // Reads the version limit back from the core so the Language setter later re-applies
            // the value the core actually uses.
            m_MaxRTFVersion = MaxRTFVersion;
        }

        /// <summary>
        /// Finalizes this instance (cleans up resources). If you dereference this ListLabel
        /// object you should still close it manually by using Close() because the finalizer
        /// is only called after the next automatic garbage collection.
        /// </summary>
        ~ListLabel()
        {
            // Runs only when Dispose was never called, because Dispose suppresses finalization;
            // callers should dispose explicitly.
            Dispose(false);
        }

        /// <summary>
        /// Releases the collections first, then detaches the notification callback before disposing
        /// the core so no native notification can arrive through a delegate being torn down.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (m_Fields != null)
                m_Fields.Dispose();
            if (m_Variables != null)
                m_Variables.Dispose();
            if (m_ChartFields != null)
                m_ChartFields.Dispose();
            // A handle of -1 is what the Language setter also treats as "job not open", so the
            // core is only disposed when a job exists.
            if (Core != null)
                if (Core.Handle != -1)
                {
                    if (m_EnableCallbacks)
                        Core.LlSetNotificationCallback(null);
                    Core.Dispose();
                }
            base.Dispose(disposing);
            // Once this has run, the finalizer is skipped, so Dispose(false) from the finalizer
            // does not run a second time.
            GC.SuppressFinalize(this);
        }
        #endregion

        #region Internal helpers

        /// <summary>
        /// Retrieves the internally stored callback handler.
        /// </summary>
        internal LlCallbackHandler GetCallback()
        {
            // Gives collaborating classes the same delegate instance that was registered, so
            // re-registering elsewhere does not create a second callback.
            return m_cb;
        }

        /// <summary>
        /// Hands this component's IUnknown to the core as its extension interface when designer
        /// functions or objects exist, so the core can enumerate them through the
        /// IDesigner*Enumeration implementations; otherwise the interface stays cleared.
        /// </summary>
        protected internal void UpdateLLXBase(Boolean alsoOuterJob)
        {
            // Clearing first means an empty function and object collection leaves no stale
            // interface registered.
            RemoveLLXBase(alsoOuterJob);
            if (m_DesignerFunctions.Count != 0 || m_DesignerObjects.Count != 0)
            {
                IntPtr ILLXActiveX = Marshal.GetIUnknownForObject(this);
                // With a designer preview core, that core always gets the interface and the main
                // core only when alsoOuterJob is true; without it, only the main core is set.
                if (coreForDesignerPrint != null)
                    coreForDesignerPrint.LlSetOption(LlOption.LLXInterface, (Int32)ILLXActiveX);
                if (coreForDesignerPrint == null || alsoOuterJob)
                    m_Core.LlSetOption(LlOption.LLXInterface, (Int32)ILLXActiveX);
                // GetIUnknownForObject adds a reference; releasing it right after handing the
                // pointer over keeps the count balanced, so the core must hold its own reference
                // if it keeps the pointer.
                Marshal.Release((IntPtr)ILLXActiveX);
            }
        }
        /// <summary>
        /// Mirrors UpdateLLXBase's choice of cores, writing 0 to clear the interface.
        /// </summary>
        protected internal void RemoveLLXBase(Boolean alsoOuterJob)
        {
            if (coreForDesignerPrint != null)
                coreForDesignerPrint.LlSetOption(LlOption.LLXInterface, 0);
            if (coreForDesignerPrint == null || alsoOuterJob)
                m_Core.LlSetOption(LlOption.LLXInterface, 0);
        }

        /// <summary>
        /// Converts a System.Date structure to a Julian Date.
        /// </summary>
        /// <param name="myDate">Date</param>
        /// <returns>Julian Date</returns>
        protected double DateToJulian(DateTime myDate)
        {
            // Returns days since the fixed start point as a double: whole days from the date part
            // plus the time of day as a fraction of a day.
            DateTime myStartOfJulian = new DateTime(1899, 12, 30, 0, 0, 0);
            DateTime myIntegerJulian = new DateTime(myDate.Year, myDate.Month, myDate.Day, 0, 0, 0);

            TimeSpan myTs = myIntegerJulian - myStartOfJulian;
            TimeSpan myFraction = myDate - myIntegerJulian;

            // The time part becomes a fraction of 86400 seconds; for example 18:00 gives
            // 64800/86400 = 0.75, so a date 10 days after the start at 18:00 yields 10.75.
            return myTs.TotalDays + myFraction.TotalSeconds / 86400;
        }

        /// <summary>
        /// Converts a Julian Date to a System.Date structure.
        /// </summary>
        /// <param name="myDate">Julian Date</param>
        /// <returns>Date</returns>
        protected DateTime JulianToDate(double myDate)
        {
            string sTemp = myDate.ToString("00000000");
            DateTime time = new DateTime(int.Parse(sTemp.Substring(4, 4)), int.Parse(sTemp.Substring(2, 2)), int.Parse(sTemp.Substring(0, 2)));
            return time;
        }

        /// <summary>
        /// Updates the dialog box mode.
        /// </summary>
        protected void UpdateDlgboxMode()
        {
            // Builds the core's dialog box mode and UI style from the four dialog properties; each
            // setter of those properties calls this, as do Init and the Language setter.
            int UIStyle;
            int DlgboxMode = 10;
            // Office2003 maps to UI style 1 and Office2007 to 2, both keeping the base value 10;
            // any other mode sets UI style 0 and uses the mode's own integer as the base.
            switch ((int)m_DialogMode)
            {
                case (int)LlDialogMode.Office2003:
                    UIStyle = 1;
                    break;
                case (int)LlDialogMode.Office2007:
                    UIStyle = 2;
                    break;
                default:
                    UIStyle = 0;
                    DlgboxMode = (int)m_DialogMode;
                    break;
            }
            // Frame, 3D text and button flags are OR-ed onto the base, so they must occupy bits
            // that do not clash with the mode value.
            DlgboxMode = DlgboxMode | (int)m_DialogFrame | (int)m_Dialog3DText | (int)m_DialogButtons;
            Core.LlSetDlgboxMode(DlgboxMode);
            Core.LlSetOption(LlOption.UIStyle, UIStyle);
        }

        /// <summary>
        /// Gets the high-order word of the specified value.
        /// </summary>
        /// <param name="Value">The numeric value.</param>
        private int GetHIWORD(int Value)
        {
            // Takes bits 16..31; for example 0x00030005 gives 3. The mask also removes the sign
            // bits an arithmetic shift brings in for negative values.
            return (Value >> 16) & 0xffff;
        }

        /// <summary>
        /// Gets the low-order word of the specified value.
        /// </summary>
        /// <param name="Value">The numeric value.</param>
        private int GetLOWORD(int Value)
        {
            // Takes bits 0..15; for 0x00030005 this gives 5.
            return (Value & 0xffff);
        }

        protected bool IsRunningInWebApp()
        {
            // HttpContext.Current is non-null on a thread serving an ASP.NET request, which is how
            // the design and print paths decide to throw or to switch off dialogs and progress
            // boxes.
            if (System.Web.HttpContext.Current != null)
            {
                return true;
            }
            return false;
        }
        //------------------------------------------------------------------------------
        // VerifyProjectType
        private bool VerifyProjectType(LlProject projectFlag, LlProject projectFlagToCheck)
        {
            // Compares only the low four bits, so flags such as FileAlsoNew or NoNameInTitle do
            // not affect the match; List combined with any higher flag still counts as List.
            return (projectFlag & (LlProject)0x0f) == projectFlagToCheck;
        }

        #endregion

        #region User callback handling

        /// <summary>
        /// The single notification entry point registered with the core: nMsg selects the
        /// notification, lParam is a pointer to a structure, a pointer to an ANSI string or a
        /// packed integer depending on the message, and the return value goes back to the core.
        /// Unhandled messages return 0.
        /// </summary>
        private int GeneralLlCallback(short nMsg, IntPtr lParam, int lUserParam)
        {
            switch (nMsg)
            {
                case 0: // draw user object
                    // Marshalling happens only when a per-object handler or a general handler
                    // exists; otherwise the message falls through to return 0.
                    if (UserObjects.Count > 0 || drawUserObject != null)
                    {
                        // The structure is copied out, handed to the event arguments, and later
                        // copied back so the core sees what the handler changed.
                        LlDrawUserObj data = (LlDrawUserObj)Marshal.PtrToStructure(lParam, typeof(LlDrawUserObj));
                        DrawUserObjectEventArgs e = new DrawUserObjectEventArgs(data);
                        // Per-object handlers registered in UserObjects take precedence over the
                        // general DrawUserObject event; exactly one of them runs.
                        if (UserObjects.Contains(e.Name.ToLower()))
                        {
                            DrawUserObjectHandler objDraw = (DrawUserObjectHandler)UserObjects[e.Name.ToLower()];
                            objDraw(this, e);
                        }
                        else
                        {
                            OnDrawUserObject(e);
                        }
                        // Flushing before copying back makes pending drawing reach the device
                        // context before the core continues.
                        e.Graphics.Flush();
                        // fDeleteOld is false, so the native structure is overwritten without
                        // freeing anything it points to.
                        Marshal.StructureToPtr(e.CallbackData, lParam, false);
                        e.Dispose();
                    }
                    break;
                case 1: // edit user object
                    // Same pattern as drawing: per-object dialog handlers from UserObjectsDialogs
                    // take precedence over the general EditUserObject event.
                    if (UserObjectsDialogs.Count > 0 || editUserObject != null)
                    {
                        LlEditUserObj data = (LlEditUserObj)Marshal.PtrToStructure(lParam, typeof(LlEditUserObj));
                        EditUserObjectEventArgs e = new EditUserObjectEventArgs(data);
                        if (UserObjectsDialogs.Contains(e.Name.ToLower()))
                        {
                            EditUserObjectHandler objDialog = (EditUserObjectHandler)UserObjectsDialogs[e.Name.ToLower()];
                            objDialog(this, e);
                        }
                        else
                        {
                            OnEditUserObject(e);
                        }
                        // Writes the possibly edited parameters back into the native structure.
                        Marshal.StructureToPtr(e.CallbackData, lParam, false);
                    }
                    break;
                // Table line and field drawing only read the structure; nothing is written back,
                // and the arguments are disposed once handlers return.
                case 10: // draw table line
                    if (drawTableLine != null)
                    {
                        DrawTableLineEventArgs e = new DrawTableLineEventArgs((LlTableLine)Marshal.PtrToStructure(lParam, typeof(LlTableLine)));
                        OnDrawTableLine(e);
                        e.Dispose();
                    }
                    break;
                case 11: // draw table field
                    if (drawTableField != null)
                    {
                        DrawTableFieldEventArgs e = new DrawTableFieldEventArgs((LlTableField)Marshal.PtrToStructure(lParam, typeof(LlTableField)));
                        OnDrawTableField(e);
                        e.Dispose();
                    }
                    break;
                // The handler fills the result into CallbackData, which is copied back into the
                // native structure the core passed.
                case 12: // LL_NTFY_USER_EVALUATE_EXT_FUNC
                    if (evaluate != null)
                    {
                        EvaluateEventArgs e = new EvaluateEventArgs((LlExtFct)Marshal.PtrToStructure(lParam, typeof(LlExtFct)));
                        OnEvaluate(e);
                        Marshal.StructureToPtr(e.CallbackData, lParam, false);
                    }
                    break;
                // The object's rectangle and data are copied back, and 1 is returned when the
                // handler hid the object, 0 otherwise.
                case 20: // LL_NTFY_USER_DRAWOBJEKT
                    if (drawObject != null)
                    {
                        DrawObjectEventArgs e = new DrawObjectEventArgs((LlObject)Marshal.PtrToStructure(lParam, typeof(LlObject)));
                        OnDrawObject(e);
                        int r = (e.HideObject == true ? 1 : 0);
                        Marshal.StructureToPtr(e.CallbackData, lParam, false);
                        e.Dispose();
                        return r;
                    }
                    break;
                case 21: // LL_NTFY_USER_DRAWPAGE
                    if (drawPage != null)
                    {
                        DrawPageEventArgs e = new DrawPageEventArgs((LlPage)Marshal.PtrToStructure(lParam, typeof(LlPage)));
                        OnDrawPage(e);
                        e.Dispose();
                    }
                    break;
                case 22: // LL_NTFY_USER_DRAWPROJECT
                    if (drawProject != null)
                    {
                        DrawProjectEventArgs e = new DrawProjectEventArgs((LlProjectStruct)Marshal.PtrToStructure(lParam, typeof(LlProjectStruct)));
                        OnDrawProject(e);
                        e.Dispose();
                    }
                    break;
                // The parameter packs the help type in the high word and the help id in the low
                // word; for example 0x00020007 gives type 2 and id 7. Returning 1 tells the core
                // the help request was handled.
                case 30: // LL_NTFY_SHOWHELP
                    if (showHelp != null)
                    {
                        ShowHelpEventArgs e = new ShowHelpEventArgs((LlHelpType)GetHIWORD((int)lParam), GetLOWORD((int)lParam), new DesignerWindow());
                        OnShowHelp(e);
                        if (!e.IsProcessed)
                            return 0;
                        return 1;
                    }
                    break;
                // The raw parameter is passed through; the handler's result is not returned, so
                // the message falls through to 0.
                case 31: // LL_NTFY_ENABLEMENU
                    if (enableMenu != null)
                        OnEnableMenu(new EnableMenuEventArgs(lParam, new DesignerWindow()));
                    break;
                case 32: // LL_NTFY_MODIFYMENU
                    if (modifyMenu != null)
                    {
                        ModifyMenuEventArgs e;
                        e = new ModifyMenuEventArgs(lParam, new DesignerWindow());
                        OnModifyMenu(e);
                    }
                    break;
                // DesignerActions are checked first; the first action whose MenuId equals the
                // whole parameter runs and 1 is returned, so SelectMenu never sees that menu id.
                case 33: // LL_NTFY_EDITOR_MENUSELECT
                    foreach (DesignerAction a in DesignerActions)
                    {
                        if (a.MenuId == (int)lParam)
                        {
                            a.OnExecuteAction(new EventArgs());
                            return 1;
                        }
                    }
                    // Forward this event if not processed by DesignerActions declared before
                    if (selectMenu != null)
                    {
                        SelectMenuEventArgs e;
                        e = new SelectMenuEventArgs((int)lParam, new DesignerWindow());
                        OnSelectMenu(e);
                        if (e.IsProcessed)
                            return 1;
                        else
                            return 0;
                    }
                    break;
                // The high word and low word of the parameter become the first two event arguments
                // in that order, and the handler's State is returned as the result.
                case 34: // LL_NTFY_USER_VIEWER_BUTTONSTATE
                    if (viewerButtonState != null)
                    {
                        ViewerButtonStateEventArgs e;
                        e = new ViewerButtonStateEventArgs(GetHIWORD((int)lParam), (LlViewerButtonState)GetLOWORD((int)lParam), new ViewerWindow());
                        OnViewerButtonState(e);
                        return (int)e.State;
                    }
                    break;
                // Returns 1 when the handler marks the click as processed, else 0.
                case 38: // LL_NTFY_USER_VIEWER_BUTTONCLICKED
                    if (viewerButtonClicked != null)
                    {
                        ViewerButtonClickedEventArgs e;
                        e = new ViewerButtonClickedEventArgs((int)lParam, new ViewerWindow());
                        OnViewerButtonClicked(e);
                        if (e.IsProcessed)
                            return 1;
                        else
                            return 0;
                    }
                    break;
                // The parameter is an ANSI string pointer; the text is copied into a managed
                // string before the handler runs.
                case 51: // LL_NTFY_EDITOR_EXPRESSION_ERROR
                    if (expressionError != null)
                        OnExpressionError(new ExpressionErrorEventArgs(Marshal.PtrToStringAnsi(lParam)));
                    break;
                // The returned pointer is a CoTaskMem block holding an ANSI copy of HelpText, cast
                // to a 32-bit int; it is not freed here. A null HelpText yields IntPtr.Zero, so 0
                // is returned.
                case 35: // LL_NTFY_EDITOR_HELPTEXT
                    if (variableHelpText != null)
                    {
                        VariableHelpTextEventArgs e;
                        e = new VariableHelpTextEventArgs(Marshal.PtrToStringAnsi(lParam));
                        OnVariableHelpText(e);
                        return (int)Marshal.StringToCoTaskMemAnsi(e.HelpText);
                    }
                    break;
                // No data is read from the parameter for this message; handlers only learn that
                // the last record was filtered out.
                case 1000: // LL_NTFY_FAILSFILTER
                    if (failsFilter != null)
                        OnFailsFilter(new EventArgs());
                    break;
                case 37: // LL_NTFY_USER_INFOMETER
                    if (infoMeter != null)
                        OnInfoMeter(new InfoMeterEventArgs((LlMeterInfo)Marshal.PtrToStructure(lParam, typeof(LlMeterInfo))));
                    break;
                // The handler may change the printer structure, which is written back, and its
                // ResultValue is returned to the core.
                case 40: // LL_NTFY_USER_HOSTPRINTER
                    if (hostPrinter != null)
                    {
                        HostPrinterEventArgs e;
                        e = new HostPrinterEventArgs((LlPrinter)Marshal.PtrToStructure(lParam, typeof(LlPrinter)));
                        OnHostPrinter(e);
                        Marshal.StructureToPtr(e.CallbackData, lParam, false);
                        return e.ResultValue;
                    }
                    break;
                // The three DC management messages share one pattern: read the printer structure,
                // raise the event, write CallbackData back; their own return value stays 0.
                case 52: // LL_NTFY_USER_HOSTDC_MANAGEMENT_DC_CREATE
                    if (changeDCPropertiesCreate != null)
                    {
                        ChangeDCPropertiesCreateEventArgs e;
                        e = new ChangeDCPropertiesCreateEventArgs((LlPrinter)Marshal.PtrToStructure(lParam, typeof(LlPrinter)));
                        OnChangeDCPropertiesCreate(e);
                        Marshal.StructureToPtr(e.CallbackData, lParam, false);
                    }
                    break;
                case 53: // LL_NTFY_USER_HOSTDC_MANAGEMENT_DOC
                    if (changeDCPropertiesDoc != null)
                    {
                        ChangeDCPropertiesDocEventArgs e;
                        e = new ChangeDCPropertiesDocEventArgs((LlPrinter)Marshal.PtrToStructure(lParam, typeof(LlPrinter)));
                        OnChangeDCPropertiesDoc(e);
                        Marshal.StructureToPtr(e.CallbackData, lParam, false);
                    }
                    break;
                case 54: // LL_NTFY_USER_HOSTDC_MANAGEMENT_PAGE
                    if (changeDCPropertiesPage != null)
                    {
                        ChangeDCPropertiesPageEventArgs e;
                        e = new ChangeDCPropertiesPageEventArgs((LlPrinter)Marshal.PtrToStructure(lParam, typeof(LlPrinter)));
                        OnChangeDCPropertiesPage(e);
                        Marshal.StructureToPtr(e.CallbackData, lParam, false);
                    }
                    break;
                // Job information is only read and reported; nothing is written back.
                case 58: // LL_NTFY_USER_PRINTJOB
                    if (printJobInfo != null)
                    {
                        PrintJobInfoEventArgs e;
                        e = new PrintJobInfoEventArgs((LlPrintJobInfo)Marshal.PtrToStructure(lParam, typeof(LlPrintJobInfo)));
                        OnPrintJobInfo(e);
                    }
                    break;
                // The parameter is the file name as an ANSI string.
                case 61: // LL_NTFY_EDITOR_FILENAME
                    if (saveFilename != null)
                        OnSaveFilename(new SaveFilenameEventArgs(Marshal.PtrToStringAnsi(lParam)));
                    break;
                case 63: // LL_NTFY_EDITOR_PROJECTLOAD
                    if (projectLoaded != null)
                        OnProjectLoaded(new EventArgs());
                    break;
                // The menu id sits in the high word; converting to uint first makes the right
                // shift logical, so for example 0x00070002 gives menu index 7 even when the top
                // bit is set.
                case 64: // LL_NTFY_EDITOR_TOOLBAR_BUTTONSTATE
                    {
                        uint hashKey = (uint)((int)lParam);
                        uint menuIndex = (hashKey & 0xffff0000) >> 16;
                        // The first matching action decides the state, starting from Enabled so an
                        // action without a state handler stays enabled.
                        foreach (DesignerAction a in DesignerActions)
                        {
                            if (menuIndex == a.MenuId)
                            {
                                GetActionStateEventArgs e = new GetActionStateEventArgs(LlActionState.Enabled);
                                a.OnGetActionState(e);
                                return (int)e.ActionState;
                            }
                        }
                        // Forward this event if not processed by DesignerActions declared before
                        return 1;
                    }
                // The handler's ReturnValue is the answer the core gets;
                // AutoDesignerPrintJobHandler sets it for job state queries.
                case 66: // LL_NTFY_DESIGNER_PRINTJOB
                    if (designerPrintJob != null)
                    {
                        DesignerPrintJobEventArgs e;
                        e = new DesignerPrintJobEventArgs((LlDesignerPrintJobInfo)Marshal.PtrToStructure(lParam, typeof(LlDesignerPrintJobInfo)));
                        OnDesignerPrintJob(e);
                        return e.ReturnValue;
                    }
                    break;
            }
            return 0;
        }

        /// <summary>
        /// These protected virtual raisers let a subclass intercept an event; each one does nothing
        /// when no handler is attached.
        /// </summary>
        protected virtual void OnDefineVariables(DefineElementsEventArgs e)
        { if (defineVariables != null) defineVariables(this, e); }

        protected virtual void OnDefineFields(DefineElementsEventArgs e)
        { if (defineFields != null) defineFields(this, e); }

        protected virtual void OnDefinePrintOptions(EventArgs e)
        { if (definePrintOptions != null) definePrintOptions(this, e); }

        protected virtual void OnFailsFilter(EventArgs e)
        { if (failsFilter != null) failsFilter(this, e); }

        protected virtual void OnDrawUserObject(DrawUserObjectEventArgs e)
        { if (drawUserObject != null) drawUserObject(this, e); }

        protected virtual void OnEditUserObject(EditUserObjectEventArgs e)
        { if (editUserObject != null) editUserObject(this, e); }

        protected virtual void OnShowHelp(ShowHelpEventArgs e)
        { if (showHelp != null) showHelp(this, e); }

        protected virtual void OnEnableMenu(EnableMenuEventArgs e)
        { if (enableMenu != null) enableMenu(this, e); }

        protected virtual void OnModifyMenu(ModifyMenuEventArgs e)
        { if (modifyMenu != null) modifyMenu(this, e); }

        protected virtual void OnSelectMenu(SelectMenuEventArgs e)
        { if (selectMenu != null) selectMenu(this, e); }

        protected virtual void OnViewerButtonState(ViewerButtonStateEventArgs e)
        { if (viewerButtonState != null) viewerButtonState(this, e); }

        protected virtual void OnViewerButtonClicked(ViewerButtonClickedEventArgs e)
        { if (viewerButtonClicked != null) viewerButtonClicked(this, e); }

        protected virtual void OnVariableHelpText(VariableHelpTextEventArgs e)
        { if (variableHelpText != null) variableHelpText(this, e); }

        protected virtual void OnExpressionError(ExpressionErrorEventArgs e)
        { if (expressionError != null) expressionError(this, e); }

        protected virtual void OnEvaluate(EvaluateEventArgs e)
        { if (evaluate != null) evaluate(this, e); }

        protected virtual void OnChangeDCPropertiesCreate(ChangeDCPropertiesCreateEventArgs e)
        { if (changeDCPropertiesCreate != null) changeDCPropertiesCreate(this, e); }

        protected virtual void OnChangeDCPropertiesPage(ChangeDCPropertiesPageEventArgs e)
        { if (changeDCPropertiesPage != null) changeDCPropertiesPage(this, e); }

        protected virtual void OnChangeDCPropertiesDoc(ChangeDCPropertiesDocEventArgs e)
        { if (changeDCPropertiesDoc != null) changeDCPropertiesDoc(this, e); }

        protected virtual void OnInfoMeter(InfoMeterEventArgs e)
        { if (infoMeter != null) infoMeter(this, e); }

        protected virtual void OnPrintJobInfo(PrintJobInfoEventArgs e)
        { if (printJobInfo != null) printJobInfo(this, e); }

        protected virtual void OnDrawTableLine(DrawTableLineEventArgs e)
        { if (drawTableLine != null) drawTableLine(this, e); }

        protected virtual void OnDrawTableField(DrawTableFieldEventArgs e)
        { if (drawTableField != null) drawTableField(this, e); }

        protected virtual void OnDrawProject(DrawProjectEventArgs e)
        { if (drawProject != null) drawProject(this, e); }

        protected virtual void OnDrawPage(DrawPageEventArgs e)
        { if (drawPage != null) drawPage(this, e); }

        protected virtual void OnDrawObject(DrawObjectEventArgs e)
        { if (drawObject != null) drawObject(this, e); }

        protected virtual void OnHostPrinter(HostPrinterEventArgs e)
        { if (hostPrinter != null) hostPrinter(this, e); }

        protected virtual void OnAutoDefineVariable(AutoDefineElementEventArgs e)
        { if (autoDefineVariable != null) autoDefineVariable(this, e); }

        protected virtual void OnAutoDefineField(AutoDefineElementEventArgs e)
        { if (autoDefineField != null) autoDefineField(this, e); }

        protected virtual void OnAutoDefineTable(AutoDefineDataItemEventArgs e)
        { if (autoDefineTable != null) autoDefineTable(this, e); }


        protected virtual void OnAutoDefineTableRelation(AutoDefineDataItemEventArgs e)
        { if (autoDefineTableRelation != null) autoDefineTableRelation(this, e); }

        protected virtual void OnAutoDefineTableSortOrder(AutoDefineDataItemEventArgs e)
        { if (autoDefineTableSortOrder != null) autoDefineTableSortOrder(this, e); }

        protected virtual void OnAutoDefineNewLine(AutoDefineNewLineEventArgs e)
        { if (autoDefineNewLine != null) autoDefineNewLine(this, e); }

        protected virtual void OnAutoDefineNewPage(AutoDefineNewPageEventArgs e)
        { if (autoDefineNewPage != null) autoDefineNewPage(this, e); }

        protected virtual void OnSaveFilename(SaveFilenameEventArgs e)
        { if (saveFilename != null) saveFilename(this, e); }

        /// <summary>
        /// Progress is swallowed while the designer preview core exists, so handlers never see
        /// progress from designer preview or export jobs.
        /// </summary>
        protected virtual void OnNotifyProgress(NotifyProgressEventArgs e)
        { if (coreForDesignerPrint == null && notifyProgress != null) notifyProgress(this, e); }

        protected virtual void OnProjectLoaded(EventArgs e)
        { if (projectLoaded != null) projectLoaded(this, e); }

        protected virtual void OnDesignerPrintJob(DesignerPrintJobEventArgs e)
        { if (designerPrintJob != null) designerPrintJob(this, e); }     
        #endregion

        #region Methods

        /// <summary>
        /// Print or design a databound report. A LlProject.List project type is assumed.
        /// </summary>
        public void Design()
        {
            // Databound mode takes AutoProjectType and adds FileAlsoNew when AutoFileAlsoNew is
            // true; unbound mode always designs a list that may be created new.
            if (m_DataSource != null)
                Design(AutoFileAlsoNew ? AutoProjectType | LlProject.FileAlsoNew : AutoProjectType);
            else
                Design(LlProject.List | LlProject.FileAlsoNew);
        }

        /// <summary>
        /// Print or design a databound report. 
        /// </summary>
        /// <param name="projectType">List & Label project type.</param>
        public void Design(LlProject projectType)
        {
            // Databound mode uses AutoDialogTitle, AutoDesignerFile and AutoShowSelectFile;
            // unbound mode passes a null title (SimpleDesign turns it into "Designer"), no file
            // and always shows the file dialog.
            if (m_DataSource != null)
                Design(AutoDialogTitle, projectType, AutoDesignerFile, AutoShowSelectFile);
            else
                Design(null, projectType, string.Empty, true);
        }

        /// <summary>
        /// Print or design a databound report.
        /// </summary>
        /// <param name="projectType">List & Label project type.</param>
        /// <param name="projectFile">Project file name.</param>
        public void Design(LlProject projectType, string projectFile)
        {
            // With an explicit file the unbound path skips the file dialog, while the databound
            // path still follows AutoShowSelectFile.
            if (m_DataSource != null)
                Design(AutoDialogTitle, projectType, projectFile, AutoShowSelectFile);
            else
                Design(null, projectType, projectFile, false);
        }

        /// <summary>
        /// Print or design a databound report.
        /// </summary>
        /// <param name="designerTitle">Print or Designer dialog title.</param>
        /// <param name="projectType">List & Label project type.</param>
        /// <param name="projectFile">Project file name.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        public void Design(string designerTitle, LlProject projectType, string projectFile, bool showFileSelect)
        {
            // The owner window is the one the core reports as active and no user data is passed.
            Design(null, Core.GetActiveWindow(), designerTitle, projectType, projectFile, showFileSelect);
        }

        /// <summary>
        /// Print or design a databound report.
        /// </summary>
        /// <param name="userData">Arbitrary user data.</param>
        /// <param name="owner">Owner window interface.</param>
        /// <param name="designerTitle">Print or Designer dialog title.</param>
        /// <param name="projectType">List & Label project type.</param>
        /// <param name="projectFile">Project file name.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        public void Design(object userData, IWin32Window owner, string designerTitle, LlProject projectType, string projectFile, bool showFileSelect)
        {
            Design(userData, owner.Handle, designerTitle, projectType, projectFile, showFileSelect);
        }

        /// <summary>
        /// Print or design a databound report.
        /// </summary>
        /// <param name="userData">Arbitrary user data.</param>
        /// <param name="windowHandle">make sure that the handle is a valid window.</param>
        /// <param name="designerTitle">Print or Designer dialog title.</param>
        /// <param name="projectType">List & Label project type.</param>
        /// <param name="projectFile">Project file name.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        public void Design(object userData, IntPtr windowHandle, string designerTitle, LlProject projectType, string projectFile, bool showFileSelect)
        {
            // AutoProjectType is swapped in for the call because OnAutoDefineVariables reads it to
            // tell card and label projects from lists, and restored in finally even when designing
            // fails.
            LlProject autoProjectType = AutoProjectType;
            AutoProjectType = projectType;
            try
            {
                if (m_DataSource != null)
                    AutoDesign(designerTitle, projectType, projectFile, showFileSelect);
                else
                    SimpleDesign(userData, windowHandle, designerTitle, projectType, projectFile, showFileSelect);
            }
            finally
            {
                AutoProjectType = autoProjectType;
            }
        }

        /// <summary>
        /// Prints or designs a report.
        /// </summary>
        /// <param name="userData">Arbitrary user data.</param>
        /// <param name="windowHandle">Owner window.</param>
        /// <param name="designerTitle">Designer title.</param>
        /// <param name="projectType">LL-project type.</param>
        /// <param name="projectFile">Project filename.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        virtual protected void SimpleDesign(object userData, IntPtr windowHandle, string designerTitle, LlProject projectType, string projectFile, bool showFileSelect)
        {
            // The designer needs a desktop session, so any call made while serving a web request
            // fails before any dialog is shown.
            if (IsRunningInWebApp())
            {
                throw new LL_NoWebDesigner_Exception("The Designer is not available in web applications. Make sure to deploy predefined projects or a Winforms application for design.");
            }

            // Kept to re-add NoNameInTitle after the type is reduced to its kind below.
            LlProject projectTypeBackup = projectType;

            int progress = 0;
            bool isLastRec = false;

            if (designerTitle == null)
                designerTitle = CategoryDesigner;
            // The dialog may replace projectFile; SaveFilename is raised with whatever name it
            // leaves, even if it is unchanged.
            if (showFileSelect)
            {
                Core.LlSelectFileDlgTitleEx(windowHandle, designerTitle, projectType, ref projectFile);
                if (saveFilename != null)
                    OnSaveFilename(new SaveFilenameEventArgs(projectFile));
            }

            // Drops every flag except the project kind; for example List with FileAlsoNew becomes
            // plain List. A value whose low four bits match none of the three kinds is passed on
            // unchanged.
            if ((projectType & (LlProject)0x0f) == LlProject.Label)
                projectType = LlProject.Label;
            else if ((projectType & (LlProject)0x0f) == LlProject.Card)
                projectType = LlProject.Card;
            else if ((projectType & (LlProject)0x0f) == LlProject.List)
                projectType = LlProject.List;

            if ((projectTypeBackup & LlProject.NoNameInTitle) == LlProject.NoNameInTitle)
                projectType = projectType | LlProject.NoNameInTitle;

            // Variables and chart fields are rebuilt from scratch for every design session, with
            // the design flag set in the event arguments.
            ChartFields.Clear();
            Variables.Clear();
            DefineElementsEventArgs e = new DefineElementsEventArgs(userData, true, progress, isLastRec, false);
            if (IsAutoDefineMode)
                OnAutoDefineVariables(e);
            else
                OnDefineVariables(e);

            // Only list projects get fields; card and label projects are designed with variables
            // alone.
            if (VerifyProjectType(projectType, LlProject.List))
            {
                Fields.Clear();
                e = new DefineElementsEventArgs(userData, true, progress, isLastRec, false);
                if (IsAutoDefineMode)
                    OnAutoDefineFields(e);
                else
                    OnDefineFields(e);
            }

            object oldPreviewControl = PreviewControl;
            // The preview needs data that can be read again, so it is off for IDataReader sources
            // and for unbound use, where DataSource is null.
            bool usePreview = AutoDesignerPreview && this.DataSource != null && !(this.DataSource is IDataReader);
            // The marker string replaces the host's preview control, the core is told to allow
            // preview, export and single-threaded printing, and a second core is built from the
            // current one for the worker thread.
            if (usePreview)
            {
                PreviewControl = "LLDesignerPreview";
                Core.LlSetOption(LlOption.DesignerPreviewParameter, 1);
                Core.LlSetOption(LlOption.DesignerExportParameter, 1);
                Core.LlSetOption(LlOption.DesignerPrintSingleThreaded, 1);
                // to provide stable printing make two separate instances
                coreForDesignerPrint = new LlCore(Core);
                // While the designer is open, the designer's preview and export requests reach
                // AutoDesignerPrintJobHandler through callback message 66.
                this.designerPrintJob += new DesignerPrintJobHandler(AutoDesignerPrintJobHandler);
            }
            try
            {
                // m_Core is called directly so the designer always runs on the main job, even
                // though Core would now return the preview core to other threads.
                m_Core.LlDefineLayout(windowHandle, designerTitle, projectType, projectFile);
            }
            finally
            {
                // The finally block disposes the preview core, clears the field so Core falls back
                // to the main job, restores the host's preview control and unsubscribes; removing
                // a fresh delegate works because delegates compare by target and method.
                if (usePreview)
                {
                    coreForDesignerPrint.Dispose();
                    coreForDesignerPrint = null;
                    PreviewControl = oldPreviewControl;
                    this.designerPrintJob -= new DesignerPrintJobHandler(AutoDesignerPrintJobHandler);
                }
            }
        }

        /// <summary>
        /// Designs a databound report.
        /// </summary>
        /// <param name="designerTitle">Designer title.</param>
        /// <param name="projectType">LL-project type.</param>
        /// <param name="projectFile">Project filename.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        protected virtual void AutoDesign(string designerTitle, LlProject projectType, string projectFile, bool showFileSelect)
        {
            // Both collections start empty so declarations from a previous run do not leak into
            // this design session.
            Fields.Clear();
            Variables.Clear();
            object dataSourceBackup = null;
            string dataMemberBackup = null;
            try
            {
                // The exact type is compared, so only a plain BindingSource is unwrapped into its
                // underlying DataSource and DataMember; they are restored in finally.
                if (DataSource.GetType().Equals(typeof(BindingSource)))
                {
                    dataSourceBackup = this.DataSource;
                    dataMemberBackup = this.DataMember;
                    this.DataMember = ((DataSource as BindingSource).DataMember);
                    this.DataSource = (DataSource as BindingSource).DataSource;
                }

                if (AdvancedDataBinding)
                {
                    // A DataSet or DataViewManager bound to a list project with a master mode
                    // other than None is designed from the full table structure via
                    // PassDataStructure.
                    if ((DataSource is DataSet || DataSource is DataViewManager) && VerifyProjectType(projectType, LlProject.List) && m_AutoMasterMode != LlAutoMasterMode.None)
                    {
                        AdvancedAutoDesign(designerTitle, projectType, projectFile, showFileSelect);
                        // The null table call is the same reset PassDataStructure issues before
                        // declaring tables, clearing the declarations after the designer closes.
                        Core.LlDbAddTable(null);
                        return;
                    }
                    else if (DataSource.GetType().IsGenericType && (DataSource.GetType().GetGenericTypeDefinition().Equals(typeof(List<>)) || DataSource is System.Collections.IEnumerable))
                    {
                        GenericListHelper dh = new GenericListHelper();
                        object oldDataSource = this.DataSource;
                        this.DataSource = dh.ReturnDatasetFromEnumInterface(this.DataSource as System.Collections.IEnumerable, this.DataSource.GetType().GetGenericArguments()[0], this.DataMember);
                        AdvancedAutoDesign(designerTitle, projectType, projectFile, showFileSelect);
                        Core.LlDbAddTable(null);
                        this.DataSource = oldDataSource;
                        return;
                    }
                }

                // Every other source uses the enumerator path; InitDataBinding(true) accepts an
                // empty source because the designer only needs the shape of the data.
                IsAutoDefineMode = true;
                InitDataBinding(true);
                SimpleDesign(null, Core.GetActiveWindow(), designerTitle, projectType, projectFile, showFileSelect);
            }
            finally
            {
                // LlPrintEnd runs on every exit, including the early returns and exceptions above,
                // and IsAutoDefineMode is cleared so later unbound calls use the host events
                // again.
                Core.LlPrintEnd();
                if (dataMemberBackup != null && dataSourceBackup != null)
                {
                    this.DataSource = dataSourceBackup;
                    this.DataMember = dataMemberBackup;
                }
                IsAutoDefineMode = false;
            }
        }

        /// <summary>
        /// Prints a databound report.
        /// </summary>
        /// <param name="projectType">LL-project type.</param>
        /// <param name="projectFile">Project filename.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        /// <param name="printMode">Determines the output task.</param>
        /// <param name="boxType">Progress box type.</param>
        /// <param name="windowHandle">Window handle for all dialogs.</param>
        /// <param name="dialogTitle">Title for all dialogs.</param>
        /// <param name="showPrintOptions">Determines whether to show printer options dialog or not.</param>
        /// <param name="tempPath">The directory for using as temporary file directory.</param>
        protected virtual void AutoPrint(LlProject projectType, string projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, IntPtr windowHandle, string dialogTitle, bool showPrintOptions, string tempPath)
        {
            // Follows the same routing as AutoDesign: unwrap a BindingSource, prefer the DataSet
            // path, then the generic list path, and fall back to the enumerator path.
            object dataSourceBackup = null;
            string dataMemberBackup = null;
            try
            {
                // Set before routing, so even the advanced paths run with IsAutoDefineMode true
                // until finally clears it.
                IsAutoDefineMode = true;
                if (DataSource.GetType().Equals(typeof(BindingSource)))
                {
                    dataSourceBackup = this.DataSource;
                    dataMemberBackup = this.DataMember;
                    this.DataMember = ((DataSource as BindingSource).DataMember);
                    this.DataSource = (DataSource as BindingSource).DataSource;
                }

                if (AdvancedDataBinding)
                {
                    if ((DataSource is DataSet || DataSource is DataViewManager) && VerifyProjectType(projectType, LlProject.List) && m_AutoMasterMode != LlAutoMasterMode.None)
                    {
                        // The advanced print path receives no project type and always prints a
                        // list project.
                        AdvancedAutoPrint(projectFile, showFileSelect, printMode, boxType, windowHandle, dialogTitle, showPrintOptions, tempPath);
                        Core.LlDbAddTable(null);
                        return;
                    }
                    else if (DataSource.GetType().IsGenericType && (DataSource.GetType().GetGenericTypeDefinition().Equals(typeof(List<>)) || DataSource is System.Collections.IEnumerable))
                    {
                        GenericListHelper dh = new GenericListHelper();
                        object oldDataSource = this.DataSource;
                        this.DataSource = dh.ReturnDatasetFromEnumInterface(this.DataSource as System.Collections.IEnumerable, this.DataSource.GetType().GetGenericArguments()[0], this.DataMember);
                        AdvancedAutoPrint(projectFile, showFileSelect, printMode, boxType, windowHandle, dialogTitle, showPrintOptions, tempPath);
                        Core.LlDbAddTable(null);
                        this.DataSource = oldDataSource;
                        return;
                    }
                }

                // InitDataBinding(false) throws LL_NoData_Exception when the source has no first
                // record, so nothing is started for empty data.
                InitDataBinding(false);
                // No dialog title is passed on to SimplePrint in this branch; the progress box and
                // dialogs get a null title.
                SimplePrint(null, projectType, projectFile, showFileSelect, printMode, boxType, windowHandle, null, showPrintOptions, tempPath);
            }
            finally
            {
                Core.LlPrintEnd();
                if (dataMemberBackup != null && dataSourceBackup != null)
                {
                    this.DataSource = dataSourceBackup;
                    this.DataMember = dataMemberBackup;
                }
                IsAutoDefineMode = false;
            }
        }

        /// <summary>
        /// Prints or previews a report. A LlProject.List project type is assumed.
        /// </summary>
        public void Print()
        {
            // Unbound printing assumes a list project; databound printing uses AutoProjectType.
            if (m_DataSource != null)
                Print(AutoProjectType);
            else
                Print(LlProject.List);
        }

        /// <summary>
        /// Prints or previews a report.
        /// </summary>
        /// <param name="projectType">LL-project type.</param>
        public void Print(LlProject projectType)
        {
            // Databound mode takes AutoDesignerFile and AutoShowSelectFile; unbound mode shows the
            // file dialog with no file preset.
            if (m_DataSource != null)
                Print(projectType, AutoDesignerFile, AutoShowSelectFile);
            else
                Print(projectType, string.Empty, true);
        }

        /// <summary>
        /// Prints or previews a report.
        /// </summary>
        /// <param name="projectType">LL-project type.</param>
        /// <param name="projectFile">Project filename.</param>
        public void Print(LlProject projectType, string projectFile)
        {
            // An explicit file suppresses the dialog in unbound mode only.
            if (m_DataSource != null)
                Print(projectType, projectFile, AutoShowSelectFile);
            else
                Print(projectType, projectFile, false);
        }

        /// <summary>
        /// Prints or previews a report.
        /// </summary>
        /// <param name="projectType">LL-project type.</param>
        /// <param name="projectFile">Project filename.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        public void Print(LlProject projectType, string projectFile, bool showFileSelect)
        {
            // Without a DataSource the default destination is Export, so ExportOptions decide the
            // target; databound mode uses AutoDestination, which defaults to Preview.
            if (m_DataSource != null)
                Print(projectType, projectFile, showFileSelect, AutoDestination);
            else
                Print(projectType, projectFile, showFileSelect, LlPrintMode.Export);
        }

        /// <summary>
        /// Prints or previews a report.
        /// </summary>
        /// <param name="projectType">LL-project type.</param>
        /// <param name="projectFile">Project filename.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        /// <param name="printMode">Determines the output task.</param>
        public void Print(LlProject projectType, string projectFile, bool showFileSelect, LlPrintMode printMode)
        {
            // Unbound defaults are a normal wait box, an empty title, the print options dialog and
            // the core's temp path; databound mode reads the Auto* properties.
            if (m_DataSource != null)
                Print(null, projectType, projectFile, showFileSelect, printMode, AutoBoxType, Core.GetActiveWindow(), AutoDialogTitle, AutoShowPrintOptions, Core.TempPath);
            else
                Print(null, projectType, projectFile, showFileSelect, printMode, LlBoxType.Normalwait, Core.GetActiveWindow(), string.Empty, true, Core.TempPath);
        }

        /// <summary>
        /// Prints or previews a complete report.
        /// </summary>
        /// <param name="projectType">LL-project type.</param>
        /// <param name="projectFile">Project filename.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        /// <param name="printMode">Determines the output task.</param>
        /// <param name="boxType">Progress box type.</param>
        /// <param name="dialogTitle">Title for all dialogs.</param>
        /// <param name="showPrintOptions">Determines whether to show printer options dialog or not.</param>
        /// <param name="tempPath">The directory for using as temporary file directory.</param>
        /// <remarks>You need to set at least one element within the ExportOptions hastable, like "Export.Target"/"PRN" for printing.</remarks>
        public void Print(LlProject projectType, string projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, string dialogTitle, bool showPrintOptions, string tempPath)
        {
            // The core's currently active window becomes the owner of all dialogs.
            Print(null, projectType, projectFile, showFileSelect, printMode, boxType, Core.GetActiveWindow(), dialogTitle, showPrintOptions, tempPath);
        }

        /// <summary>
        /// Prints or previews a complete report.
        /// </summary>
        /// <param name="userData">Arbitrary user data.</param>
        /// <param name="projectType">LL-project type.</param>
        /// <param name="projectFile">Project filename.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        /// <param name="printMode">Determines the output task.</param>
        /// <param name="boxType">Progress box type.</param>
        /// <param name="owner">Owner window for all dialogs.</param>
        /// <param name="dialogTitle">Title for all dialogs.</param>
        /// <param name="showPrintOptions">Determines whether to show printer options dialog or not.</param>
        /// <param name="tempPath">The directory for using as temporary file directory.</param>
        /// <remarks>You need to set at least one element within the ExportOptions hashtable, like "Export.Target"/"PRN" for printing.</remarks>
        public void Print(object userData, LlProject projectType, string projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, IWin32Window owner, string dialogTitle, bool showPrintOptions, string tempPath)
        {
            Print(userData, projectType, projectFile, showFileSelect, printMode, boxType, owner.Handle, dialogTitle, showPrintOptions, tempPath);
        }

        /// <summary>
        /// Prints or previews a complete report.
        /// </summary>
        /// <param name="userData">Arbitrary user data.</param>
        /// <param name="projectType">LL-project type.</param>
        /// <param name="projectFile">Project filename.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        /// <param name="printMode">Determines the output task.</param>
        /// <param name="boxType">Progress box type.</param>
        /// <param name="windowHandle">Window handle for all dialogs.</param>
        /// <param name="dialogTitle">Title for all dialogs.</param>
        /// <param name="showPrintOptions">Determines whether to show printer options dialog or not.</param>
        /// <param name="tempPath">The directory for using as temporary file directory.</param>
        /// <remarks>You need to set at least one element within the ExportOptions hastable, like "Export.Target"/"PRN" for printing.</remarks>
        public void Print(object userData, LlProject projectType, string projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, IntPtr windowHandle, string dialogTitle, bool showPrintOptions, string tempPath)
        {
            // AutoProjectType is swapped in and restored for the same reason as in Design, since
            // OnAutoDefineVariables reads it.
            LlProject autoProjectType = AutoProjectType;
            AutoProjectType = projectType;
            try
            {
                if (m_DataSource != null)
                    AutoPrint(projectType, projectFile, showFileSelect, printMode, boxType, windowHandle, dialogTitle, showPrintOptions, tempPath);
                else
                    SimplePrint(userData, projectType, projectFile, showFileSelect, printMode, boxType, windowHandle, dialogTitle, showPrintOptions, tempPath);
            }
            finally
            {
                AutoProjectType = autoProjectType;
            }
        }

        /// <summary>
        /// Prints or previews a complete report.
        /// </summary>
        /// <param name="userData">Arbitrary user data.</param>
        /// <param name="projectType">LL-project type.</param>
        /// <param name="projectFile">Project filename.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        /// <param name="printMode">Determines the output task.</param>
        /// <param name="boxType">Progress box type.</param>
        /// <param name="windowHandle">Window handle for all dialogs.</param>
        /// <param name="dialogTitle">Title for all dialogs.</param>
        /// <param name="showPrintOptions">Determines whether to show printer options dialog or not.</param>
        /// <param name="tempPath">The directory for using as temporary file directory.</param>
        virtual protected void SimplePrint(object userData, LlProject projectType, string projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, IntPtr windowHandle, string dialogTitle, bool showPrintOptions, string tempPath)
        {
            // Drives a complete print job: define elements in design mode, start the job, apply
            // options, then loop records (cards) or pages and lines (lists), end the job and show
            // or hand over the preview file.
            bool printCancel, newMetafile;
            bool bIsLastRec = false;
            // Saved so the PreviewControl branch at the end can restore the incremental preview
            // flag it may switch off below.
            bool incrementalPreview = IncrementalPreview;
            bool resetProjectState = false;
            int progress = 0;
            // Starts from the mode, and the print options dialog may later switch it on or off
            // depending on the destination the user chooses.
            bool previewRequired = printMode == LlPrintMode.Preview;

            Core.LlGetOption(LlOption.DelayTableHeader);
            DefineElementsEventArgs e;
            int iArchive = 0;
            int iMasterRecCount = 0;

            // A known master row count lets the loops compute progress themselves; only DataTable
            // and DataView sources report one, other sources leave it 0 and the handler's
            // ProgressPercent is used.
            if (IsAutoDefineMode && AdvancedDataBinding)
            {
                if (DataSource is DataTable)
                    iMasterRecCount = (DataSource as DataTable).Rows.Count;
                else if (DataSource is DataView)
                    iMasterRecCount = (DataSource as DataView).Count;
            }

            // With no preview control assigned, incremental preview is switched off for this job;
            // an existing document in a PrintPreviewControl is disposed and a
            // ListLabelPreviewControl is cleared before new output arrives.
            if (printMode == LlPrintMode.PreviewControl)
            {
                if (PreviewControl == null)
                    IncrementalPreview = false;

                if (PreviewControl is PrintPreviewControl)
                {
                    if (((PrintPreviewControl)PreviewControl).Document != null)
                        ((PrintPreviewControl)PreviewControl).Document.Dispose();
                }
                else if (PreviewControl is ListLabelPreviewControl)
                    ((ListLabelPreviewControl)PreviewControl).FileName = String.Empty;
            }

            // The file dialog is never shown while serving a web request, even when requested.
            if (showFileSelect && !IsRunningInWebApp())
            {
                Core.LlSelectFileDlgTitleEx(windowHandle, dialogTitle, projectType, ref projectFile);

                if (saveFilename != null)
                    OnSaveFilename(new SaveFilenameEventArgs(projectFile));
            }
            if ((projectType & (LlProject)0x0f) == LlProject.Label)
                projectType = LlProject.Label;
            else if ((projectType & (LlProject)0x0f) == LlProject.Card)
                projectType = LlProject.Card;
            else if ((projectType & (LlProject)0x0f) == LlProject.List)
                projectType = LlProject.List;

            // The core learns the project file name before the job starts.
            Core.FileNamePendingPrint = projectFile;

            // Labels and cards are printed record by record without table fields; every other kind
            // goes through the page and line loop.
            bool useCardProject = (projectType == LlProject.Label || projectType == LlProject.Card);
            ChartFields.Clear();
            Variables.Clear();

            // This first definition pass uses the design flag, so the core knows all names before
            // the job starts; the returned progress carries into the print loops.
            e = new DefineElementsEventArgs(userData, true, progress, bIsLastRec, false);
            if (IsAutoDefineMode)
                OnAutoDefineVariables(e);
            else
                OnDefineVariables(e);
            progress = e.ProgressPercent;

            if (!useCardProject)
            {
                Fields.Clear();

                e = new DefineElementsEventArgs(userData, true, progress, bIsLastRec, false);
                if (IsAutoDefineMode)
                    OnAutoDefineFields(e);
                else
                    OnDefineFields(e);
                progress = e.ProgressPercent;
            }

            // A web request cannot pick a file interactively, so an empty file name is reported
            // right away.
            if (IsRunningInWebApp() && projectFile == string.Empty)
            {
                throw new LL_CfgNotFound_Exception("Make sure to set the AutoDesignerFile property to the project of your choice!");
            }

            LlBoxType updatedBoxType = boxType;
            if (IsRunningInWebApp())
            {
                updatedBoxType = LlBoxType.None;
            }

            // From here on the job is running; failures after this point leave the job for the
            // caller's LlPrintEnd in AutoPrint, while the unbound path ends it only at the bottom.
            Core.LlPrintWithBoxStart(projectType, projectFile, printMode, updatedBoxType, windowHandle, dialogTitle);
            
            int printCopies = 1;

            // In a web request there must be either export settings or a DefinePrintOptions
            // handler to set a destination, or the job is refused.
            if (IsRunningInWebApp() && ExportOptions.Count == 0 && definePrintOptions == null)
            {
                throw new LL_NoDestination_Exception("No destination error - make sure to add \"Export.File\", \"Export.Target\" and \"Export.Path\" to the ExportOptions enumeration!");
            }

            OnDefinePrintOptions(EventArgs.Empty);

            // Export settings only make sense for export and preview targets; a printer job
            // ignores ExportOptions.
            if (printMode == LlPrintMode.Export || printMode == LlPrintMode.Preview || printMode == LlPrintMode.PreviewControl)
            {
                SetExportOptions(printMode);
            }

            // For cards the copy count is read from the job and, without the options dialog, the
            // job is set to 1 copy; the loop below then prints each card printCopies times itself.
            // For example 3 copies print every card 3 times.
            if (useCardProject)
            {
                printCopies = Core.LlPrintGetOption(LlPrintOption.Copies);
                if (!showPrintOptions)
                    Core.LlPrintSetOption(LlPrintOption.Copies, 1);
            }

            // Cards show their real copy count in the dialog; lists restrict the dialog to printer
            // copies. After the dialog the start page is forced to 1.
            if (showPrintOptions && !IsRunningInWebApp())
            {
                if (useCardProject)
                    Core.LlPrintSetOption(LlPrintOption.Copies, printCopies);
                else
                    Core.LlPrintSetOption(LlPrintOption.Dialog_OnlyPrinterCopies, 1);
                Core.LlPrintOptionsDialog(windowHandle, dialogTitle);
                Core.LlPrintSetOption(LlPrintOption.StartPage, 1);

                // Outside PreviewControl mode the destination the user picked decides whether a
                // preview window is shown at the end.
                if (printMode != LlPrintMode.PreviewControl)
                    previewRequired = Core.LlPrintGetOption(LlPrintOption.Dialog_Destination) == (int)LlDestination.Preview;

                // Cards read the chosen copies back and reset the job to 1 so the loop does the
                // copying; lists fall back to 1 copy when the printer reports no copy support.
                if (useCardProject)
                {
                    printCopies = Core.LlPrintGetOption(LlPrintOption.Copies);
                    Core.LlPrintSetOption(LlPrintOption.Copies, 1);
                }
                else if (Core.LlPrintGetOption(LlPrintOption.Copies_Supported) == 0)
                    Core.LlPrintSetOption(LlPrintOption.Copies, 1);
            }
            
            string boxInfoText = string.Empty;
            string printerName = string.Empty;
            // The first value filled in becomes the progress box text for the whole job.
            Core.LlPrintGetPrinterInfo(ref boxInfoText, ref printerName);
            string sPrintBoxInfo = boxInfoText;

            // Preview output needs the temp path for its preview file.
            if (previewRequired || printMode == LlPrintMode.PreviewControl)
            {
                Core.LlPreviewSetTempPath(tempPath);
            }

            // Each pass of this loop defines one record's variables and prints it printCopies
            // times, until the handler or the enumerator reports the last record.
            if (useCardProject)
            {
                // Card project
                while (!bIsLastRec)
                {
                    // Call the DefineElements event
                    e = new DefineElementsEventArgs(userData, false, progress, bIsLastRec, false);
                    if (IsAutoDefineMode)
                        OnAutoDefineVariables(e);
                    else
                        OnDefineVariables(e);
                    // Counts records printed so far, used for the computed progress.
                    iArchive++;

                    // Progress from the record count: for example record 5 of 20 gives 5/20*100 =
                    // 25; otherwise the handler's value is used.
                    if (IsAutoDefineMode && AdvancedDataBinding && iMasterRecCount > 0)
                        progress = System.Convert.ToInt32(((double)iArchive / (double)iMasterRecCount) * 100);
                    else
                        progress = e.ProgressPercent;

                    // The record just defined is still printed even when it is the last one; the
                    // flag only stops the next pass.
                    bIsLastRec = e.IsLastRecord;

                    // Handler values are clamped to 0..100 before they reach the progress box and
                    // NotifyProgress.
                    if (progress < 0) progress = 0;
                    if (progress > 100) progress = 100;

                    if (notifyProgress != null)
                    {
                        NotifyProgressEventArgs npe = new NotifyProgressEventArgs(ref sPrintBoxInfo, progress);
                        OnNotifyProgress(npe);
                    }

                    Core.LlPrintSetBoxText(sPrintBoxInfo, progress);
                    // LlPrint is repeated until it reports success, once per copy.
                    int PrintReturn = printCopies;
                    // print a card
                    while (PrintReturn > 0)
                    {
                        while (!Core.LlPrint())
                        { }
                        PrintReturn--;
                    }
                }
            }
            else
            {
                // Tables
                printCancel = false; newMetafile = false;
                // Runs while records remain or a record is waiting to be printed on a new page,
                // and stops once cancelled.
                while ((newMetafile && printCancel == false)
                        || (bIsLastRec == false && printCancel == false))
                {
                    // After the last record only the new-page event is raised in auto mode, so no
                    // further record is consumed; otherwise page-level variables are defined and
                    // the flags read back.
                    if (bIsLastRec == true && IsAutoDefineMode == true)
                        OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                    else
                    {
                        // Call the DefineElements event
                        e = new DefineElementsEventArgs(userData, false, progress, bIsLastRec, false);
                        if (IsAutoDefineMode)
                            OnAutoDefineVariables(e);
                        else
                            OnDefineVariables(e);
                        progress = e.ProgressPercent;
                        bIsLastRec = e.IsLastRecord;
                    }

                    printCancel = false;

                    // A temp file failure is rethrown with a message about folder rights; the
                    // original exception is not kept as inner exception.
                    try
                    {
                        while (!Core.LlPrint())
                        { }
                    }
                    catch (LL_CannotCreateTempFile_Exception)
                    {
                        throw new LL_CannotCreateTempFile_Exception("No sufficient rights to create a file. When printing to export, make sure you have assigned sufficient rights to Export.Path and Export.File");
                    }

                    // Stops once the page index passes the last page allowed; in the designer
                    // preview with PreviewControl destination the job is aborted instead of
                    // finished.
                    if (Core.LlPrintGetOption(LlPrintOption.PageIndex) > Core.LlPrintGetOption(LlPrintOption.LastPage))
                    {
                        if (InternalCore(true) != null && AutoDestination == LlPrintMode.PreviewControl)
                            Core.LlPrintAbort();
                        break;
                    }

                    // The inner loop prints table lines until a page fills up or records run out.
                    while ((newMetafile && printCancel == false)
                        || (bIsLastRec == false && printCancel == false))
                    {
                        // When the previous line did not fit, the same record is printed again on
                        // the new page without redefining its fields.
                        if (!newMetafile)
                        {
                            // Call the DefineFields event
                            e = new DefineElementsEventArgs(userData, false, progress, bIsLastRec, resetProjectState);
                            if (IsAutoDefineMode)
                                OnAutoDefineFields(e);
                            else
                                OnDefineFields(e);
                            // Counts records for the computed progress, as in the card loop.
                            iArchive++;
                            if (IsAutoDefineMode && AdvancedDataBinding && iMasterRecCount > 0)
                                progress = System.Convert.ToInt32(((double)iArchive / (double)iMasterRecCount) * 100);
                            else
                                progress = e.ProgressPercent;
                            bIsLastRec = e.IsLastRecord;
                            // The handler can ask to reset the project state after this line,
                            // which is handled after the line has printed.
                            resetProjectState = e.ResetProjectState;
                        }

                        // Clamped to 0..100 before reporting, whichever way the value was
                        // obtained.
                        if (progress < 0)
                            progress = 0;
                        if (progress > 100)
                            progress = 100;

                        if (notifyProgress != null)
                        {
                            NotifyProgressEventArgs npe = new NotifyProgressEventArgs(ref sPrintBoxInfo, progress);
                            OnNotifyProgress(npe);
                        }

                        Core.LlPrintSetBoxText(sPrintBoxInfo, progress);

                        // Print the fields
                        printCancel = Core.LlPrintFields() == -998;
                        // The chart row is declared once per record, not on the retry after a page
                        // break; any exception from it is ignored.
                        if (!newMetafile)
                        {
                            try
                            {
                                if (UseChartFields)
                                    Core.LlPrintDeclareChartRow(LlDeclareChartRow.ForObjects);
                            }
                            catch { }
                        }

                        // LlPrintFields returned -998, meaning the page is full per the comment
                        // below; the outer loop calls LlPrint to start a new page and the pending
                        // record is printed again there.
                        if (printCancel)
                        {
                            // a new page is needed, continue with the page loop
                            newMetafile = true;
                            printCancel = false;
                            break;
                        }

                        // The line fitted, so the next record is fetched on the next pass.
                        newMetafile = false;
                        // Resetting closes the current table output, lets the core reset,
                        // redefines variables for the next part and starts a page, all while more
                        // records remain.
                        if (resetProjectState && bIsLastRec == false)
                        {
                            while (Core.LlPrintFieldsEnd() == -998)
                            { }
                            Core.LlPrintResetProjectState();
                            e = new DefineElementsEventArgs(userData, false, progress, bIsLastRec, false);
                            if (IsAutoDefineMode)
                                OnAutoDefineVariables(e);
                            else
                                OnDefineVariables(e);
                            while (!Core.LlPrint())
                            { }
                            resetProjectState = false;
                        }
                    }
                }
                // Finishing the table may need further pages; the call is repeated while it
                // returns -998.
                while (Core.LlPrintFieldsEnd() == -998)
                { }
            }
            Core.LlPrintEnd();
            // The preview file defaults to the project file with an .ll extension, and a temp path
            // moves it into that folder; for example "reports\sales.lst" with temp path "tmp"
            // gives "tmp\sales.ll".
            string previewFileName = Core.LlGetOptionString(LlOptionString.PreviewFileName);
            if (previewFileName == null || previewFileName.Length == 0)
                previewFileName = Path.ChangeExtension(projectFile, ".ll");
            if (tempPath != null && tempPath != "")
            {
                string tmpPrvFname = Path.GetFileName(previewFileName);
                previewFileName = Path.Combine(tempPath, tmpPrvFname);
            }
            // The preview window is shown and its files deleted afterwards, so the file is not
            // available once this returns.
            if (previewRequired)
            {
                Core.LlPreviewDisplay(previewFileName, string.Empty, windowHandle);
                Core.LlPreviewDeleteFiles(previewFileName, string.Empty);
            }

            if (printMode == LlPrintMode.PreviewControl)
            {
                // Reset incremental preview flag (PreviewControl may be declared shortly before this call)
                if (PreviewControl == null)
                    IncrementalPreview = incrementalPreview;
                // The preview file is handed to whichever kind of control is assigned;
                // PrintPreviewControl and PrintPreviewDialog get a new ListLabelDocument wrapping
                // it.
                if (PreviewControl != null)
                {
                    if (PreviewControl is PrintPreviewControl)
                        ((PrintPreviewControl)PreviewControl).Document = new ListLabelDocument(new PreviewFile(previewFileName, true));
                    if (PreviewControl is PrintPreviewDialog)
                        ((PrintPreviewDialog)PreviewControl).Document = new ListLabelDocument(new PreviewFile(previewFileName, true));
                    if (PreviewControl is ListLabelDocument)
                        ((ListLabelDocument)PreviewControl).PreviewFile = new PreviewFile(previewFileName, true);
                    if (PreviewControl is ListLabelPreviewControl)
                        ((ListLabelPreviewControl)PreviewControl).FileName = previewFileName;
                }
            }
        }

        /// <summary>
        /// Evaluates an expression. Only when the expression contains functions from
        /// the List & Label field and variable object model it is required to declare
        /// fields or variables first.
        /// </summary>
        /// <param name="expression">Expression</param>
        /// <param name="includeFields">Expand field data and incorporate fields as variables</param>
        /// <returns>Evaluation result. On error, an exception is thrown.</returns>
        public Object EvaluateExpression(String expression, bool includeFields)
        {
            // A zero handle means parsing failed; the error text from the core then goes into the
            // exception message.
            int ExpressionHandle = Core.LlExprParse(expression, includeFields);
            if (ExpressionHandle != 0)
            {
                // The finally block frees the parsed expression whether evaluation returns or
                // throws.
                try
                {
                    object result = Core.LlExprEvaluateVar(ExpressionHandle);
                    return result;
                }
                finally
                {
                    Core.LlExprFree(ExpressionHandle);
                }
            }
            throw new LL_Expression_Exception(String.Format("Expression invalid: \"{0}\"", Core.LlExprError()));
        }

        #endregion

        #region Public interface
        /// <summary>
        /// Gets the dictionary of the LL Designer functions for custom expressions.
        /// </summary>
        /// <value>The Designer functions.</value>
        [Description("Allows to add custom designer funtions.")]
        [Editor(typeof(System.ComponentModel.Design.CollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [LlCategory("Designer")]
        public DesignerFunctionCollection DesignerFunctions
        {
            // Entries here make UpdateLLXBase register this component with the core, which then
            // pulls them one by one through IDesignerFunctionEnumeration.Next.
            get { return m_DesignerFunctions; }
        }

        /// <summary>
        /// Gets the dictionary of the LL Designer objects for custom objects.
        /// </summary>
        /// <value>The Designer objects.</value>
        [Description("Allows to add custom designer objects.")]
        [Editor(typeof(System.ComponentModel.Design.CollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [LlCategory("Designer")]
        public DesignerObjectCollection DesignerObjects
        {
            // Read through IDesignerObjectEnumeration.Next when the core enumerates custom
            // designer objects.
            get { return m_DesignerObjects; }
        }



        /// <summary>
        /// Gets the collection of DesignerAction objects.
        /// </summary>
        /// <value>The Designer actions.</value>
        [Description("Allows to add custom designer actions.")]
        [Editor(typeof(System.ComponentModel.Design.CollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [LlCategory("Designer")]
        public DesignerActionCollection DesignerActions
        {
            // Consulted by the callback for menu selection (message 33) and toolbar button state
            // (message 64); a matching action takes precedence over SelectMenu.
            get { return m_DesignerActions; }
        }

        /// <summary>
        /// Stored settings the forms designer sets on the component.
        /// </summary>
        [Browsable(false)]
        public System.IO.Stream AutoPrinterSettingsStream { get; set; }

        [Browsable(false)]
        public System.IO.Stream AutoProjectStream { get; set; }

        [LlCategory("Data")]
        public DataBindingMode DataBindingMode { get; set; }

        [LlCategory("Print")]
        public bool DrilldownAvailable { get; set; }

        [Browsable(false)]
        public object FileRepository { get; set; }

        /// <summary>
        /// The largest number of records read from a generic data source; -1 for no limit.
        /// </summary>
        [LlCategory("Data")]
        public int GenericMaximumRecordCount { get; set; } = -1;

        [LlCategory("Print")]
        public bool Printerless { get; set; }

        [LlCategory("Print")]
        public bool UseHardwareCopiesForLabels { get; set; }

        [LlCategory("Data")]
        public bool UseTableSchemaForDesignMode { get; set; }

        /// <summary>
        /// Gets/sets a preview control that will serve as output target and preview.
        /// </summary>
        /// <value>Either ListLabelDocument, PrintPreviewControl or PrinterPreviewDialog.</value>
        [Description("Set the ListLabelDocument control.")]
        [Editor(typeof(evrilix.ListLabel14.Design.PreviewControlEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [LlCategory("Print")]
        public object PreviewControl
        {
            // Returns the stored object as is, including the marker string while the designer
            // preview runs.
            get
            {
                return m_PreviewControl;
            }
            // A ListLabelPreviewControl is detached from or attached to this component only while
            // IncrementalPreview is on; other kinds of object are only stored.
            set
            {
                if (m_PreviewControl != null && IncrementalPreview && m_PreviewControl is ListLabelPreviewControl)
                {
                    ListLabelPreviewControl preview = (ListLabelPreviewControl)m_PreviewControl;
                    preview.Detach();
                }
                m_PreviewControl = value;
                if (IncrementalPreview && value is ListLabelPreviewControl)
                {
                    ListLabelPreviewControl preview = (ListLabelPreviewControl)value;
                    preview.Attach(this);
                }
            }
        }

        /// <summary>
        /// Gets the core API access.
        /// </summary>
        /// <value>The core API.</value>
        [Description("Access to the internal core methods.")]
        [Browsable(false)]
        public LlCore Core
        {
            // While the designer preview core exists, calls from any thread other than the
            // creating one go to that second core, so the worker's printing does not touch the job
            // the designer is using.
            get
            {
                if (coreForDesignerPrint != null && GetCurrentThreadId() != this.CreatingThreadId)
                    return coreForDesignerPrint;
                else
                    return m_Core;
            }
        }

        /// <summary>
        /// Returns the managed thread id, which is what CreatingThreadId holds for comparison.
        /// </summary>
        internal Int32 GetCurrentThreadId()
        {
            return Thread.CurrentThread.ManagedThreadId;
        }

        /// <summary>
        /// Picks a core explicitly regardless of the calling thread; the print loops use it to test
        /// whether the designer preview core exists.
        /// </summary>
        internal LlCore InternalCore(Boolean designerPrintCore)
        {
            if (designerPrintCore)
                return coreForDesignerPrint;
            else
                return m_Core;
        }

        /// <summary>
        /// Gets or sets your personal license information. Has to be set before redistribution.
        /// </summary>
        /// <value>Your personal license information.</value>
        [Description("Sets your personal license information. Important: Has to be set before redistribution.")]
        [LlCategory("Configurations")]
        [DefaultValue("")]
        [Browsable(true)]
        public string LicensingInfo
        {
            get
            {
                return m_sLicensingInfo;
            }
            // The value goes to the core first and is then cached; the getter returns the cache
            // without asking the core.
            set
            {
                Core.LlSetOptionString(LlOptionString.LicensingInfo, value);
                m_sLicensingInfo = value;
            }
        }

        /// <summary>
        /// Gets or sets the project password. Affects subsequent printing only.
        /// </summary>
        /// <value>A string representing the password.</value>
        [Description("Sets a password for encryption of the project files")]
        [LlCategory("Configurations")]
        [DefaultValue("")]
        [Browsable(true)]
        public string ProjectPassword
        {
            get
            {
                return m_sProjectPassword;
            }
            // Affects only jobs started afterwards; the cached value is re-applied when the
            // Language setter reopens the job.
            set
            {
                Core.LlSetOptionString(LlOptionString.ProjectPassword, value);
                m_sProjectPassword = value;
            }
        }

        /// <summary>
        /// Gets the field collection.
        /// </summary>
        /// <value>The field collection.</value>
        /// <remarks>It is important that fields are completely defined before printing starts.</remarks>
        [Browsable(false)]
        [Description("Access and add fields")]
        public FieldCollection Fields
        {
            // Cleared and refilled by every design and print run, so fields added by hand before a
            // call are dropped unless a handler adds them again.
            get { return m_Fields; }
        }

        /// <summary>
        /// Gets the variable collection.
        /// </summary>
        [Description("Access and add variables")]
        [Browsable(false)]
        public VariableCollection Variables
        {
            get { return m_Variables; }
        }

        /// <summary>
        /// Gets the chart field collection.
        /// </summary>
        /// <value>The chart field collection.</value>
        [Browsable(false)]
        [Description("Access and add chart fields")]
        public ChartFieldCollection ChartFields
        {
            get { return m_ChartFields; }
        }

        /// <summary>
        /// Sets the language for the configuration dialogs.
        /// </summary>
        /// <value>The Language.</value>
        [DefaultValue(LlLanguage.Default)]
        [LlCategory("Designer")]
        [Localizable(true)]
        [Description("Sets the language for the configuration dialogs.")]
        public LlLanguage Language
        {
            get
            {
                return m_Language;
            }
            // Changing the language means closing and reopening the core job; since options live
            // in the core, every option is read first and written back after reopening.
            set
            {
                m_Language = value;

                // A handle of -1 means no job is open; then nothing is saved or restored and only
                // the open runs.
                bool wasOpen = Core.Handle != -1;
                // Every getter below reads from the still-open job, so this snapshot must be taken
                // before LlJobClose.
                LlUnits oldUnit = Unit;
                string oldLicenseInfo = LicensingInfo;
                string oldProjectPassword = ProjectPassword;
                bool oldHelpAvailable = HelpAvailable;
                bool oldAutoMultiPage = AutoMultipage;
                bool oldSpaceOptimization = SpaceOptimization;
                bool oldVarsCS = VarsCaseSensitive;
                bool oldXlatVarnames = XlatVarNames;
                bool oldNoPrintJobSupervision = NoPrintJobSupervision;
                bool oldSetCreationInfo = CreateInfo;
                bool oldAddVarsToFields = AddVarsToFields;
                bool oldConvertCrLf = ConvertCRLF;
                bool oldDelayTableHeader = DelayTableHeader;
                int oldEmfResolution = EMFResolution;
                bool oldMultipleTableLines = MultipleTableLines;
                LlNewExpressions oldNewExpressions = NewExpressions;
                bool oldNoNoTableCheck = NoNoTableCheck;
                bool oldNoParameterCheck = NoParameterCheck;
                bool oldOfnDialogExplorer = OfnDialogExplorer;
                bool oldSortVariables = SortVariables;
                LlStorageSystem oldStorageSystem = StorageSystem;
                bool oldSupportPageBreak = SupportPageBreak;
                LlTableColoring oldTableColoring = TableColoring;
                bool oldUseBarcodeSizes = UseBarcodeSizes;
                bool oldUseHostprinter = UseHostprinter;
                bool oldInterCharSpacing = InterCharSpacing;
                bool oldIncludeFontDescent = IncludeFontDescent;
                bool oldUseChartFields = UseChartFields;
                bool oldEnableCallbacks = EnableCallbacks;
                LlDialog3DText oldDialog3DText = Dialog3DText;
                bool oldCompressStorage = CompressStorage;
                int oldPreviewZoom = PreviewZoom;
                bool oldIncrementalPreview = IncrementalPreview;
                LlTabStop oldTabStops = TabStops;
                LlDialogBitmapButton oldDialogButtons = DialogButtons;
                LlDialogFrame oldDialogFrame = DialogFrame;
                LlDialogMode oldDialogMode = DialogMode;

                // The callback is detached before the job is closed so no notification arrives
                // while the job is gone.
                if (wasOpen)
                {
                    if (m_EnableCallbacks)
                        Core.LlSetNotificationCallback(null);
                    Core.LlJobClose();
                }

                // The RTF limit is applied before opening because MaxRTFVersion's setter relies on
                // this reopen to make a new limit take effect.
                Core.LlSetOption(LlOption.MaxRtfVersion, m_MaxRTFVersion); //RTF
                // The job is reopened by language, so a job first opened from a culture's LCID is
                // now opened by the Language value instead.
                Core.LlJobOpen((int)Language);
                // The restore order follows the snapshot; Unit comes last.
                if (wasOpen)
                {
                    LicensingInfo = oldLicenseInfo;
                    ProjectPassword = oldProjectPassword;
                    HelpAvailable = oldHelpAvailable;
                    AutoMultipage = oldAutoMultiPage;
                    SpaceOptimization = oldSpaceOptimization;
                    VarsCaseSensitive = oldVarsCS;
                    XlatVarNames = oldXlatVarnames;
                    CreateInfo = oldSetCreationInfo;
                    AddVarsToFields = oldAddVarsToFields;
                    ConvertCRLF = oldConvertCrLf;
                    DelayTableHeader = oldDelayTableHeader;
                    EMFResolution = oldEmfResolution;
                    MultipleTableLines = oldMultipleTableLines;
                    NewExpressions = oldNewExpressions;
                    NoNoTableCheck = oldNoNoTableCheck;
                    NoParameterCheck = oldNoParameterCheck;
                    OfnDialogExplorer = oldOfnDialogExplorer;
                    SortVariables = oldSortVariables;
                    StorageSystem = oldStorageSystem;
                    SupportPageBreak = oldSupportPageBreak;
                    TableColoring = oldTableColoring;
                    UseBarcodeSizes = oldUseBarcodeSizes;
                    UseHostprinter = oldUseHostprinter;
                    InterCharSpacing = oldInterCharSpacing;
                    IncludeFontDescent = oldIncludeFontDescent;
                    UseChartFields = oldUseChartFields;
                    EnableCallbacks = oldEnableCallbacks;
                    Dialog3DText = oldDialog3DText;
                    CompressStorage = oldCompressStorage;
                    PreviewZoom = oldPreviewZoom;
                    TabStops = oldTabStops;
                    DialogButtons = oldDialogButtons;
                    DialogFrame = oldDialogFrame;
                    DialogMode = oldDialogMode;
                    NoPrintJobSupervision = oldNoPrintJobSupervision;
                    IncrementalPreview = oldIncrementalPreview;
                    Unit = oldUnit;
                }
                // Dialog mode, debug mode and callback are tied to the job, so they are re-applied
                // for the new one even when no job was open before.
                UpdateDlgboxMode();
                Core.LlSetDebug(m_Debug);
                if (m_EnableCallbacks)
                {
                    // A delegate is created only if none exists, so the same m_cb instance stays
                    // registered and reachable.
                    if (m_cb == null)
                        m_cb = new LlCallbackHandler(GeneralLlCallback);
                    Core.LlSetNotificationCallback(m_cb);
                    Core.LlSetOption(LlOption.CallbackMask, int.MaxValue);
                }
            }
        }

        /// <summary>
        /// Gets/sets callback support.
        /// </summary>
        [DefaultValue(true)]
        [LlCategory("Configurations")]
        [Description("Allows to disable the callbacks/ events for performance purposes.")]
        public bool EnableCallbacks
        {
            get
            {
                return m_EnableCallbacks;
            }
            // Only the flag changes; the callback is registered or removed later, when the
            // Language setter reopens the job or Dispose runs.
            set
            {
                m_EnableCallbacks = value;
            }
        }

        /// <summary>
        /// Sets the debug mode.
        /// </summary>
        [LlCategory("Configurations")]
        [DefaultValue(LlDebug.Disabled)]
        [Description("Sets the debug mode. You may link multiple options like \"LlDebug.Enabled | LlDebug.LogToFile\".")]
        public LlDebug Debug
        {
            get
            {
                return m_Debug;
            }
            // The core receives the flags first, so a failing core call leaves the cached value
            // unchanged.
            set
            {
                Core.LlSetDebug(value);
                m_Debug = value;
            }
        }

        /// <summary>
        /// Get/sets the log file path.
        /// </summary>
        [Browsable(false)]
        [LlCategory("Configurations")]
        [Description("Sets the log file's path if log to file is enabled (Debug = LlDebug.Enabled | LlDebug.LogToFile.")]
        public String DebugLogFilePath
        {
            // Any exception from the core is swallowed and reported as null.
            get
            {
                try
                {
                    return Core.LlGetOptionString(LlOptionString.LogFilePath);
                }
                catch
                {
                    return null;
                }
            }
            set
            {
                // Null is stored as an empty path.
                string filePath = value == null ? String.Empty : value;
                Core.LlSetOptionString(LlOptionString.LogFilePath, filePath);
            }
        }

        /// <summary>
        /// Determines whether button texts are displayed in 3D-style or not.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(LlDialog3DText.Texts_2D)]
        [Description("Determines whether button texts are displayed in 3D-style or not.")]
        public LlDialog3DText Dialog3DText
        {
            get { return m_Dialog3DText; }
            // Each of the four dialog style setters stores its part and rebuilds the combined mode
            // through UpdateDlgboxMode.
            set
            {
                m_Dialog3DText = value;
                UpdateDlgboxMode();
            }
        }

        /// <summary>
        /// Determines whether button are displayed with bitmaps or not.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(LlDialogBitmapButton.Without_Bitmaps)]
        [Description("Determines whether button are displayed with bitmaps or not.")]
        public LlDialogBitmapButton DialogButtons
        {
            get { return m_DialogButtons; }
            set
            {
                m_DialogButtons = value;
                UpdateDlgboxMode();
            }
        }

        /// <summary>
        /// Sets different frame styles for dialogs.
        /// </summary>
        [DefaultValue(LlDialogFrame.Standard)]
        [LlCategory("Designer")]
        [Description("Sets different frame styles for dialogs.")]
        public LlDialogFrame DialogFrame
        {
            get { return m_DialogFrame; }
            set
            {
                m_DialogFrame = value;
                UpdateDlgboxMode();
            }
        }

        /// <summary>
        /// Sets the dialog box style.
        /// </summary>
        [DefaultValue(LlDialogMode.Office2003)]
        [LlCategory("Designer")]
        [Description(" Sets the dialog box style.")]
        public LlDialogMode DialogMode
        {
            get { return m_DialogMode; }
            set
            {
                m_DialogMode = value;
                UpdateDlgboxMode();
            }
        }

        /// <summary>
        /// If true, variables are also displayed in field select dialogs.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(false)]
        [Description("If true, variables are also displayed in field select dialogs.")]
        public Boolean AddVarsToFields
        {
            // The boolean option properties write true as 1 and false as 0, and their getters
            // return true only when the core reports exactly 1.
            get
            {
                return Core.LlGetOption(LlOption.AddVarsToFields) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.AddVarsToFields, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Page breaks are handled automatically. The user is still informed about page breaks.
        /// </summary>
        [DefaultValue(true)]
        [LlCategory("Print")]
        [Description("Page breaks are handled automatically. The user is still informed about page breaks.")]
        public Boolean AutoMultipage
        {
            get
            {
                return Core.LlGetOption(LlOption.AutoMultiPage) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.AutoMultiPage, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// The preview files are stored in a compressed format.
        /// </summary>
        [LlCategory("Preview")]
        [DefaultValue(false)]
        [Description("The preview files are stored in a compressed format.")]
        public Boolean CompressStorage
        {
            get
            {
                // Only the low byte is tested, so the -1 written for true reads back as 255 and
                // counts as true.
                return (Core.LlGetOption(LlOption.CompressStorage) & 0xff) != 0;
            }
            set
            {
                // Unlike the other boolean options this one writes -1 for true, setting every bit.
                Core.LlSetOption(LlOption.CompressStorage, value ? -1 : 0);
            }
        }

        /// <summary>
        /// Convert carriage return and line feed characters.
        /// </summary>
        [DefaultValue(false)]
        [LlCategory("Print")]
        [Description("CR-LF combinations in field and variable contents are changed to LF. This setting prevents doubled line feeds.")]
        public Boolean ConvertCRLF
        {
            get
            {
                return Core.LlGetOption(LlOption.ConvertCRLF) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.ConvertCRLF, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Decides whether information about the creation is added to a project.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(true)]
        [Description("If this property is set to TRUE, informations about the creation are being added to the project file. This information contains e.g. the date and main DLL version info.")]
        public Boolean CreateInfo
        {
            get
            {
                return Core.LlGetOption(LlOption.SetCreationInfo) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.SetCreationInfo, Convert.ToInt32(value));
            }
        }
        /// <summary>
        /// If this property is set, a designer preview is displayed in the designer.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(true)]
        [Description("If this property is set to TRUE, a Designer preview is available in databound mode.")]
        public Boolean AutoDesignerPreview
        {
            // Kept locally; the designer paths also require a DataSource that is not an
            // IDataReader before they enable the preview.
            get
            {
                return this.m_AutoDesignerPreview;
            }
            set
            {
                this.m_AutoDesignerPreview = value;
            }
        }

        /// <summary>
        /// If this property is set to TRUE, the table header is only printed after the first record/line has been printed.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(true)]
        [Description("If this property is set to TRUE the header of a table will only be printed if data for the table is supplied.")]
        public Boolean DelayTableHeader
        {
            get
            {
                return Core.LlGetOption(LlOption.DelayTableHeader) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.DelayTableHeader, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Sets the resolution for the temporary metafile.
        /// </summary>
        [DefaultValue(0)]
        [LlCategory("Print")]
        [Description("Sets the resolution for the temporary metafile, which is created during print to preview, printer or file, to 1/n mm.")]
        public Int32 EMFResolution
        {
            get
            {
                // A value n sets the temporary metafile's resolution to 1/n mm according to the
                // description; the default set in Init is 0.
                return Core.LlGetOption(LlOption.EmfResolution);
            }
            set
            {
                Core.LlSetOption(LlOption.EmfResolution, value);
            }
        }

        /// <summary>
        /// Sets the code of the character that is used to divide an expression in multiple lines together in the Expression Wizard.
        /// </summary>
        [DefaultValue(164)]
        [LlCategory("Representation Codes")]
        [Description("Sets the code of the character that is used to divide an expression in multiple lines in the expression wizard. This value might have to be set when using foreign languages or character sets.")]
        public int ExpressionSeparator
        {
            get
            {
                // The representation code options pass a character code straight to the core;
                // changing them affects how project files are read and written.
                return Core.LlGetOption(LlOption.ExpressionSeparatorRepresentationCode);
            }
            set
            {
                Core.LlSetOption(LlOption.ExpressionSeparatorRepresentationCode, value);
            }
        }

        /// <summary>
        /// Show/hide Help buttons.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(true)]
        [Description("Determines whether to show help buttons or not.")]
        public Boolean HelpAvailable
        {
            get
            {
                return Core.LlGetOption(LlOption.HelpAvailable) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.HelpAvailable, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// If the font has a high descent, this descent is included in the vertical size.
        /// </summary>
        [DefaultValue(true)]
        [LlCategory("Print")]
        [Description("When using fonts with extreme descent the descent is added to the line height.")]
        public Boolean IncludeFontDescent
        {
            get
            {
                return Core.LlGetOption(LlOption.IncludeFontDescent) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.IncludeFontDescent, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Inter-character justification spacing.
        /// </summary>
        [LlCategory("Print")]
        [DefaultValue(false)]
        [Description("When using justified text the spacing between the individual characters can be varied. This yields a more harmonic justification.")]
        public Boolean InterCharSpacing
        {
            get
            {
                return Core.LlGetOption(LlOption.InterCharSpacing) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.InterCharSpacing, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Sets the character code that represents a line break lock in the Designer.
        /// </summary>
        [LlCategory("Representation Codes")]
        [Description("Character code of the character that represents a 'line break lock' in the Designer. This value might have to be set when using foreign languages or character sets.")]
        [DefaultValue(3)]
        public int LockNextChar
        {
            get
            {
                return Core.LlGetOption(LlOption.LockNextCharRepresentationCode);
            }
            set
            {
                Core.LlSetOption(LlOption.LockNextCharRepresentationCode, value);
            }
        }

        /// <summary>
        /// Control maximum RTF DLL version to use. First set the control RTF Version after that call Language.
        /// </summary>
        [Description("The Windows RTF control is used. As there are different versions of this control, List & Label has to know which version to use. With this property you provide the maximum version number for List & Label to use.\nHEX0100: Version 1.0\nHEX0200: Version 2.0\n")]
        [LlCategory("Print")]
        public int MaxRTFVersion
        {
            get
            {
                // The getter asks the core, while the setter stores the value and reopens the job.
                return Core.LlGetOption(LlOption.MaxRtfVersion);
            }
            set
            {
                // Assigning Language to itself runs the full Language setter, which closes the
                // job, applies m_MaxRTFVersion before reopening and restores all other options.
                m_MaxRTFVersion = value;
                Language = Language;
            }
        }

        /// <summary>
        /// Get/sets the units used.
        /// </summary>
        [DefaultValue(LlUnits.SysDefault)]
        [LlCategory("Print")]
        [Description("Sets the smallest length unit.")]
        public LlUnits Unit
        {
            // Reads and writes the unit option in the core; the Language setter saves and restores
            // it last.
            get { return (LlUnits)Core.LlGetOption(LlOption.Units); }
            set { Core.LlSetOption(LlOption.Units, (int)value); }
        }

        /// <summary>
        /// Determines whether tables can contain multiple line definitions or not.
        /// </summary>
        [LlCategory("Designer")]
        [Description("Determines whether tables can contain multiple line definitions or not.")]
        [DefaultValue(true)]
        public Boolean MultipleTableLines
        {
            get
            {
                return Core.LlGetOption(LlOption.MultipleTableLines) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.MultipleTableLines, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Determines the used expression mode.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(LlNewExpressions.Formula)]
        [Description("Determines the used expression mode.")]
        public LlNewExpressions NewExpressions
        {
            get
            {
                // The enum is cast to and from the core's integer option, so a value the core
                // reports that has no enum member is returned as is.
                return (LlNewExpressions)Core.LlGetOption(LlOption.NewExpressions);
            }
            set
            {
                Core.LlSetOption(LlOption.NewExpressions, (int)value);
            }
        }

        /// <summary>
        /// Suppresses the check for tables within list and label projects.
        /// </summary>
        [DefaultValue(true)]
        [LlCategory("Print")]
        [Description("If a LlProject.List typed project is loaded, a check for a table is usually performed. If this option is set to TRUE, the check is ommited.")]
        public Boolean NoNoTableCheck
        {
            get
            {
                return Core.LlGetOption(LlOption.NoNoTableCheck) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.NoNoTableCheck, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Determines whether List &amp; Label checks all function parameters for validity or not.
        /// </summary>
        [DefaultValue(false)]
        [LlCategory("Print")]
        [Description("List & Label usually checks all function parameters for validity. You may switch off this check by setting this property to TRUE. This can  provide a higher printing speed.")]
        public Boolean NoParameterCheck
        {
            get
            {
                return Core.LlGetOption(LlOption.NoParameterCheck) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.NoParameterCheck, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Use explorer-style file selection dialogs or Windows 3.11-style dialogs instead.
        /// </summary>
        [DefaultValue(true)]
        [LlCategory("Designer")]
        [Description("Explorer style shell dialogs are used.")]
        public Boolean OfnDialogExplorer
        {
            get
            {
                return Core.LlGetOption(LlOption.OpenFileDialog_Explorer) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.OpenFileDialog_Explorer, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Sets the character code that represents a phantom space.
        /// </summary>
        [LlCategory("Representation Codes")]
        [Description("This option is used to select the representation character for the 'phantom space'. A 'phantom space' is used to mark the position in a word where a line break may occur. This value might have to be set when using foreign languages or character sets.")]
        [DefaultValue(2)]
        public int PhantomSpace
        {
            get
            {
                return Core.LlGetOption(LlOption.PhantomspaceRepresentationCode);
            }
            set
            {
                Core.LlSetOption(LlOption.PhantomspaceRepresentationCode, value);
            }
        }

        /// <summary>
        /// Get/sets the last preview window's position.
        /// </summary>
        [LlCategory("Preview")]
        [Description("The dimension and position of the window at the last call of the preview.")]
        [DefaultValue(typeof(System.Drawing.Rectangle), "-1,-1,1,1")]
        public System.Drawing.Rectangle PreviewRectangle
        {
            // Each edge is stored as its own core option; for example a rectangle at (10, 20) with
            // size 800x600 writes left 10, top 20, width 800, height 600.
            get
            {
                int l = Core.LlGetOption(LlOption.Preview_RectLeft);
                int t = Core.LlGetOption(LlOption.Preview_RectTop);
                int w = Core.LlGetOption(LlOption.Preview_RectWidth);
                int h = Core.LlGetOption(LlOption.Preview_RectHeight);
                System.Drawing.Rectangle r = new Rectangle(l, t, w, h);
                return r;
            }
            set
            {
                Core.LlSetOption(LlOption.Preview_RectLeft, value.Left);
                Core.LlSetOption(LlOption.Preview_RectTop, value.Top);
                Core.LlSetOption(LlOption.Preview_RectWidth, value.Width);
                Core.LlSetOption(LlOption.Preview_RectHeight, value.Height);
            }
        }

        /// <summary>
        /// Sets the zoom factor for real data preview.
        /// </summary>
        [DefaultValue(100)]
        [LlCategory("Preview")]
        [Description("Initial real data preview zoom factor in percents.")]
        public Int32 PreviewZoom
        {
            get
            {
                return Core.LlGetOption(LlOption.Preview_Zoom_Percent);
            }
            set
            {
                // Percent value; Init sets 100.
                Core.LlSetOption(LlOption.Preview_Zoom_Percent, value);
            }
        }

        /// <summary>
        /// Determines whether field and variable lists are sorted in dialogs or not.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(true)]
        [Description("Fields and variables are ordered alphabetically in the selection dialogs.")]
        public Boolean SortVariables
        {
            get
            {
                return Core.LlGetOption(LlOption.SortVariables) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.SortVariables, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Determines whether text optimization is performed or not.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(true)]
        [Description("If set to TRUE, multiple blanks in text are optimized. The property affects only texts created afterwards.")]
        public Boolean SpaceOptimization
        {
            get
            {
                return Core.LlGetOption(LlOption.SpaceOptimization) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.SpaceOptimization, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Determines how the preview data is stored.
        /// </summary>
        [LlCategory("Preview")]
        [Description("Determines whether the uses the old (multiple files) or new (single file) method to store data for preview.")]
        [DefaultValue(LlStorageSystem.SingleFile)]
        public LlStorageSystem StorageSystem
        {
            get
            {
                // Stored in the core as the enum's integer value.
                return (LlStorageSystem)Core.LlGetOption(LlOption.StorageSystem);
            }
            set
            {
                Core.LlSetOption(LlOption.StorageSystem, (int)value);
            }
        }

        /// <summary>
        /// Determines whether page break check box is enabled in dialogs or not.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(true)]
        [Description("Determines whether the 'page break' check box is shown and can be checked by the user.")]
        public Boolean SupportPageBreak
        {
            get
            {
                return Core.LlGetOption(LlOption.SupportPagebreak) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.SupportPagebreak, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Sets the table coloring mode.
        /// </summary>
        [DefaultValue(LlTableColoring.ListLabel)]
        [LlCategory("Print")]
        [Description("This property sets the table coloring mode.")]
        public LlTableColoring TableColoring
        {
            get
            {
                return (LlTableColoring)Core.LlGetOption(LlOption.TableColoring);
            }
            set
            {
                Core.LlSetOption(LlOption.TableColoring, (int)value);
            }
        }

        /// <summary>
        /// Sets the tab representation code.
        /// </summary>
        [LlCategory("Representation Codes")]
        [DefaultValue(247)]
        [Description("This property sets the char representing the tab.")]
        public int Tab
        {
            get
            {
                // Character code shown for a tab; TabStops decides what happens to tabs.
                return Core.LlGetOption(LlOption.TabRepresentationCode);
            }
            set
            {
                Core.LlSetOption(LlOption.TabRepresentationCode, value);
            }
        }

        /// <summary>
        /// Determines what to do with tabulators.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(LlTabStop.Delete)]
        [Description("Determines what to do with tabulators.")]
        public LlTabStop TabStops
        {
            get
            {
                return (LlTabStop)Core.LlGetOption(LlOption.TabStops);
            }
            set
            {
                Core.LlSetOption(LlOption.TabStops, (int)value);
            }
        }

        /// <summary>
        /// Sets the text quote character.
        /// </summary>
        [LlCategory("Representation Codes")]
        [Description("Sets the code of the character that is used to embrace text saved in the project file. Thus this character may not occur in the normal text.This value might have to be set when using foreign languages or character sets.")]
        [DefaultValue(1)]
        public int TextQuote
        {
            get
            {
                return Core.LlGetOption(LlOption.TextquoteRepresentationCode);
            }
            set
            {
                Core.LlSetOption(LlOption.TextquoteRepresentationCode, value);
            }
        }

        /// <summary>
        /// Determines whether to maintain explicit barcode sizes or not.
        /// </summary>
        [Description("If this Proberty is set to TRUE, the sizes of the barcode bars are printed according to the respective standard.")]
        [LlCategory("Designer")]
        [DefaultValue(false)]
        public Boolean UseBarcodeSizes
        {
            get
            {
                return Core.LlGetOption(LlOption.UseBarcodeSizes) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.UseBarcodeSizes, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Determines whether chart is using it's own cursor or not.
        /// </summary>
        [Description("If this Property is set to TRUE, the data is supplied to charting objects via the Chart-API. If set to NO, chart objects and table objects are sharing the same data.")]
        [DefaultValue(false)]
        [LlCategory("Designer")]
        public Boolean UseChartFields
        {
            get
            {
                return Core.LlGetOption(LlOption.UseChartFields) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.UseChartFields, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Determines whether List &amp; Label uses the hosts device context or not.
        /// </summary>
        [DefaultValue(false)]
        [LlCategory("Print")]
        [Description("Enables the host application to offer its own printer DC and override the printing managment in this way. If this option is set to TRUE, the Hostprinter event is triggered.")]
        public Boolean UseHostprinter
        {
            get
            {
                return Core.LlGetOption(LlOption.UseHostprinter) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.UseHostprinter, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Determines whether variable and field names are treated case sensitive or not.
        /// </summary>
        [Description("If set to TRUE, variable and field names are treated case sensitive.")]
        [DefaultValue(false)]
        [LlCategory("Designer")]
        public Boolean VarsCaseSensitive
        {
            get
            {
                return Core.LlGetOption(LlOption.VarsCaseSensitive) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.VarsCaseSensitive, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Determines whether all characters except [A-Z,0-9,_] in field and variable
        /// names are replaced with underscores or not.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(true)]
        [Description("Symbol-characters in variable- and fieldnames are transformed automatically to underscores \"_\".")]
        public Boolean XlatVarNames
        {
            get
            {
                return Core.LlGetOption(LlOption.XlatVarnames) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.XlatVarnames, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Determines to suppress the spool job supervision during print out. 
        /// </summary>
        [LlCategory("Print")]
        [DefaultValue(false)]
        [Description("Suppress spooler supervision for print out.")]
        public bool NoPrintJobSupervision
        {
            get
            {
                return Core.LlGetOption(LlOption.NoPrintJobSupervision) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.NoPrintJobSupervision, Convert.ToInt32(value));
            }
        }

        /// <summary>
        /// Enables or disables the advanced data binding mode.
        /// </summary>
        [Browsable(false)]
        [LlCategory("Data")]
        [Description("Can be used to enable the legacy databinding mode. Compatibility option only.")]
        [DefaultValue(true)]
        public bool AdvancedDataBinding
        {
            // Kept locally and never sent to the core; it only steers the routing in AutoDesign,
            // AutoPrint, SimplePrint and DefineMasterRow.
            get { return m_bAdvancedDataBinding; }
            set { m_bAdvancedDataBinding = value; }
        }

        /// <summary>
        /// Gets/sets predefined key-value-pairs as export settings.
        /// </summary>
        /// <remarks>You don't have to set "Export.File" to the project's filename because it is retrieved by this component.</remarks>
        [Browsable(false)]
        [LlCategory("Data")]
        [Description("Export options hashtable.")]
        public ListLabelExportOptions ExportOptions
        {
            // Only a getter exists; callers add their key/value pairs to the returned collection.
            get { return m_ExportOptions; }
        }


        /// <summary>
        /// Determines whether the designer shows a powerful preview showing real data or not.
        /// </summary>
        [LlCategory("Designer")]
        [DefaultValue(true)]
        [Description("If set to True, a preview will be displayed as soon as the first page is printed.")]
        public bool IncrementalPreview
        {
            get
            {
                // Stored in the core; the setter also keeps an assigned ListLabelPreviewControl
                // attached or detached to match.
                return Core.LlGetOption(LlOption.IncrementalPreview) == 1;
            }
            set
            {
                Core.LlSetOption(LlOption.IncrementalPreview, Convert.ToInt32(value));
                if (PreviewControl != null && PreviewControl is ListLabelPreviewControl)
                {
                    ListLabelPreviewControl preview = (ListLabelPreviewControl)PreviewControl;
                    if (value)
                        preview.Attach(this);
                    else
                        preview.Detach();
                }
            }
        }

        /// <summary>
        /// Gets the designer workspace.
        /// </summary>
        [Browsable(false)]
        public ListLabelDesignerWorkspace DesignerWorkspace
        {
            get
            {
                // Created on first access and reused afterwards.
                if (internalDesignerWorkspace == null)
                    internalDesignerWorkspace = new ListLabelDesignerWorkspace(this);
                return internalDesignerWorkspace;
            }
        }
        #endregion

        #region Print data from dataset
        /// <summary>
        /// Prints data from a dataview.
        /// </summary>
        /// <param name="view">The dataview.</param>
        /// <param name="Level">The depth.</param>
        /// <param name="CurrentTableNo">Number of current table.</param>
        /// <param name="sPrintBoxInfo">Print box string.</param>
        /// <returns></returns>
        private int PrintDataView(DataView view, int Level, int CurrentTableNo, string sPrintBoxInfo)
        {
            // Prints every row of one view as table lines and recurses into sub-tables the core
            // asks for; returns the last result of LlPrintFieldsEnd.
            int iPrintFieldsReturn, progress;
            iPrintFieldsReturn = 0;

            // An empty view skips the row loop but still runs LlPrintFieldsEnd below.
            if (view.Count != 0)
            {
                // The 100 percent is split evenly over the root tables with integer division; for
                // example 3 root tables give 33 each.
                int startProgress = Convert.ToInt32(100 / Core.LlPrintDbGetRootTableCount());
                int CurrentRow = 0;
                int rowCount = view.Count;

                System.Collections.IEnumerator SourceTableEnumerator = view.GetEnumerator();
                SourceTableEnumerator.Reset();
                while (SourceTableEnumerator.MoveNext())
                {
                    DataRowView Record = (DataRowView)SourceTableEnumerator.Current;
                    // Declares the row and, through relations, its parent rows that the project
                    // uses.
                    DefineData(Record.Row, Level);

                    // Progress comes only from level 0; AdvancedAutoPrint passes 1 as the level in
                    // master mode, so there the master loop reports progress instead.
                    if (Level == 0)
                    {
                        // For example table 2 of 3 (33 each) at row 10 of 40: 33*1 + 0.25*33 =
                        // 41.25, which Convert.ToInt32 rounds to 41.
                        progress = startProgress * (CurrentTableNo - 1) + Convert.ToInt32(((double)CurrentRow / (double)rowCount) * startProgress);
                        if (notifyProgress != null)
                        {
                            NotifyProgressEventArgs npe = new NotifyProgressEventArgs(ref sPrintBoxInfo, progress);
                            OnNotifyProgress(npe);
                        }
                        Core.LlPrintSetBoxText(sPrintBoxInfo, progress);
                    }

                    // Each line attempt is preceded by the new-line event; when the page is full
                    // (-998) a new page is started and the line is retried after new-page and
                    // new-line events.
                    OnAutoDefineNewLine(new AutoDefineNewLineEventArgs(false));
                    iPrintFieldsReturn = Core.LlPrintFields();
                    while (iPrintFieldsReturn == -998)
                    {
                        OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                        Core.LlPrint();
                        OnAutoDefineNewLine(new AutoDefineNewLineEventArgs(false));
                        iPrintFieldsReturn = Core.LlPrintFields();
                    }
                    // Past the last allowed page the row loop ends; the job is aborted only for
                    // the designer preview in PreviewControl mode.
                    if (Core.LlPrintGetOption(LlPrintOption.PageIndex) > Core.LlPrintGetOption(LlPrintOption.LastPage))
                    {
                        if (InternalCore(true) != null && AutoDestination == LlPrintMode.PreviewControl)
                            Core.LlPrintAbort();
                        break;
                    }

                    // While LlPrintFields returns -996 the core wants a sub-table: the static
                    // table is printed and closed in place, any other table is printed as a child
                    // view of this row.
                    while (iPrintFieldsReturn == -996)
                    {
                        if (Core.LlPrintDbGetCurrentTable() == "LLStaticTable")
                        {
                            iPrintFieldsReturn = Core.LlPrintFields();
                            while (iPrintFieldsReturn == -998)
                            {
                                Core.LlPrint();
                                iPrintFieldsReturn = Core.LlPrintFields();
                            }
                            do
                            {
                                iPrintFieldsReturn = Core.LlPrintFieldsEnd();
                            }
                            while (iPrintFieldsReturn == -998);
                        }
                        else
                        {
                            // The relation name comes from the core, and the child view holds only
                            // this row's children; a missing view is reported through
                            // LLException.CheckReturn.
                            DataView nestedView = Record.CreateChildView(m_oDataSet.Relations[Core.LlPrintDbGetCurrentTableRelation()]);

                            if (nestedView == null)
                            {
                                LLException.CheckReturn(-55);
                            }
                            // The manager's row filter for the child table is copied onto the
                            // child view, matching how root views are filtered.
                            if (m_oDataViewManager != null)
                                nestedView.RowFilter = m_oDataViewManager.DataViewSettings[nestedView.Table.TableName].RowFilter;
                            String sSortOrder = Core.LlPrintDbGetCurrentTableSortOrder();
                            if (sSortOrder != null && sSortOrder.Length > 0)
                                nestedView.Sort = sSortOrder;
                            // The recursive call returns its own last result, which decides
                            // whether this loop asks for another sub-table.
                            iPrintFieldsReturn = PrintDataView(nestedView, Level + 1, 0, sPrintBoxInfo);
                        }
                    }
                    // The counter only feeds the progress computation above.
                    CurrentRow++;
                    if (CurrentRow > rowCount)
                        break;
                }
            }

            // clear fields
            iPrintFieldsReturn = Core.LlPrintFieldsEnd();
            // While ending the table overflows the page, only the new-page event is raised before
            // each retry.
            while (iPrintFieldsReturn == -998)
            {
                OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                iPrintFieldsReturn = Core.LlPrintFieldsEnd();
            }

            return iPrintFieldsReturn;
        }

        /// <summary>
        /// Defines the data.
        /// </summary>
        /// <param name="Row">The row.</param>
        /// <param name="Level">The depth.</param>
        private void DefineData(DataRow Row, int Level)
        {
            // Top-level entry: no prefix and recursion level 0, which also clears the visited
            // relations.
            DefineData(Row, String.Empty, Level, 0);
        }

        /// <summary>
        /// Defines the data.
        /// </summary>
        /// <param name="Row">The row.</param>
        /// <param name="Prefix">The prefix.</param>
        /// <param name="Level">The depth.</param>
        /// <param name="RecursionLevel">The recursion level.</param>
        private void DefineData(DataRow Row, String Prefix, int Level, int RecursionLevel)
        {
            // Only the outermost call clears the visited set, so one relation is followed at most
            // once per row walk.
            if (RecursionLevel == 0)
                m_VisitedRelations.Clear();

            // A row is declared only when it is reached through a relation (non-empty prefix) or
            // the project uses some field or variable starting with the table name; for example
            // table "Orders" asks the core about "Orders*".
            if ((Prefix != null && Prefix.Length > 0)
                                    || Core.LlPrintIsFieldUsed(Row.Table.TableName + @"*")
                                    || Core.LlPrintIsVariableUsed(Row.Table.TableName + @"*"))
            {
                // Every level except the master level in AsVariables mode is declared as fields;
                // that master level becomes variables.
                if (Level != 0 || (Level == 0 && AutoMasterMode != LlAutoMasterMode.AsVariables))
                {
                    if (Prefix == null || Prefix.Length == 0)
                        Fields.AddFromDataRow(Row, autoDefineField);
                    else
                        Fields.AddFromDataRow(Row, Prefix, autoDefineField);
                }
                else if (Level == 0 && AutoMasterMode == LlAutoMasterMode.AsVariables)
                {
                    if (Prefix == null || Prefix.Length == 0)
                        Variables.AddFromDataRow(Row, autoDefineVariable);
                    else
                        Variables.AddFromDataRow(Row, Prefix, autoDefineVariable);
                }
                // For each relation where this row's table is the child, the parent row is
                // declared under a prefix that describes the path.
                foreach (DataRelation relation in m_oDataSet.Relations)
                {
                    if (Row.Table.TableName == relation.ChildTable.TableName)
                    {
                        string recKey = Prefix + relation.ChildTable.TableName + "." + relation.ChildColumns[0].ColumnName + "@"
                            + relation.ParentTable.TableName + "." + relation.ParentColumns[0].ColumnName;
                        // Already visited relations are skipped, and a table related to itself is
                        // followed only from the top level, so self relations recurse at most one
                        // step.
                        if (!m_VisitedRelations.Contains(recKey))
                            if (relation.ParentTable.TableName != relation.ChildTable.TableName || RecursionLevel <= 0)
                            {
                                m_VisitedRelations.Add(recKey);
                                string relPrefix;
                                if (Prefix == null || Prefix.Length == 0)
                                    relPrefix = recKey + ":";
                                else if (!Prefix.EndsWith(":"))
                                    relPrefix = Prefix + "." + relation.ChildColumns[0].ColumnName + "@"
                                        + relation.ParentTable.TableName + "." + relation.ParentColumns[0].ColumnName + ":";
                                else
                                    relPrefix = Prefix + relation.ChildTable.TableName + "." + relation.ChildColumns[0].ColumnName + "@"
                                        + relation.ParentTable.TableName + "." + relation.ParentColumns[0].ColumnName + ":";

                                // Parent data is declared only when the project uses something
                                // under the new prefix.
                                if (Core.LlPrintIsFieldUsed(relPrefix + @"*")
                                    || Core.LlPrintIsVariableUsed(relPrefix + @"*"))
                                {
                                    // The first parent row is used; a row without a parent gets an
                                    // empty schema row so the names are still declared.
                                    DataRow[] farow = Row.GetParentRows(relation);
                                    DataRow parent = farow.Length > 0 ? farow[0] : null;
                                    if (parent == null)
                                        parent = GetSchemaRow(relation.ParentTable);
                                    DefineData(parent, relPrefix, Level, RecursionLevel + 1);
                                }
                            }
                    }
                }
            }
        }

        /// <summary>
        /// NewRow returns a detached row with the column defaults; it is not added to the table, so
        /// the data stays unchanged.
        /// </summary>
        protected DataRow GetSchemaRow(DataTable dt)
        {
            return dt.NewRow();
        }
        #endregion

        #region Data binding
        /// <summary>
        /// Declares the DataSet's tables, fields, sort orders and relations to the core, either all
        /// tables or DataMember and the tables below it; the core uses this structure in the
        /// designer and when printing.
        /// </summary>
        internal void PassDataStructure()
        {
            try
            {
                // The wait cursor is reset in finally even if declaration fails.
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
                // The null call clears previous declarations; the static table is always declared
                // first so projects can use it without data.
                Core.LlDbAddTable(null);
                passedTables.Clear();
                Core.LlDbAddTable("LLStaticTable");
                // A DataViewManager provides both the DataSet and the views; a plain DataSet sets
                // only m_oDataSet.
                if (DataSource is DataViewManager)
                {
                    DataViewManager manager = (DataViewManager)DataSource;
                    m_oDataSet = manager.DataSet;
                    m_oDataViewManager = manager;
                }
                else if (DataSource is DataSet)
                {
                    m_oDataSet = DataSource as DataSet;
                }

                // Without DataMember every table and every relation is declared; table order
                // follows the DataSet's Tables collection.
                if (DataMember == null || DataMember.Length == 0)
                {
                    System.Collections.IEnumerator myTableEnumerator = m_oDataSet.Tables.GetEnumerator();
                    DataTable myTable;

                    while (myTableEnumerator.MoveNext())
                    {
                        myTable = (DataTable)myTableEnumerator.Current;
                        // Names already declared are skipped, which keeps duplicate names from
                        // being declared twice.
                        if (!passedTables.Contains(myTable.TableName))
                        {

                            AutoDefineDataItemEventArgs eTable = new AutoDefineDataItemEventArgs(myTable.TableName, myTable.TableName);
                            OnAutoDefineTable(eTable);
                            if (!eTable.Suppress)
                            {
                                Core.LlDbAddTable(myTable.TableName);
                                passedTables.Add(myTable.TableName);

                                // now navigate to the first row and pass fields
                                if (m_oDataViewManager == null)
                                {
                                    // Fields are declared from the first visible row or, for an
                                    // empty view, from an empty schema row, always at level 1 so
                                    // they become fields.
                                    if (myTable.DefaultView.Count != 0)
                                        DefineData(myTable.DefaultView[0].Row, 1);
                                    else
                                        DefineData(GetSchemaRow(myTable), 1);
                                }
                                else
                                {
                                    DataView myTableView = m_oDataViewManager.CreateDataView(myTable);
                                    if (myTableView.Count != 0)
                                        DefineData(myTableView[0].Row, 1);
                                    else
                                        DefineData(GetSchemaRow(myTableView.Table), 1);
                                }
                                // now pass the sort orders
                                foreach (DataColumn myColumn in myTable.Columns)
                                {
                                    // Each column adds an ascending and a descending sort order;
                                    // for example column "Name" yields keys "Name ASC" and "Name
                                    // DESC" with display names ending in " [+]" and " [-]".
                                    AutoDefineDataItemEventArgs eOrder;
                                    eOrder = new AutoDefineDataItemEventArgs(myTable.TableName, myColumn.ColumnName + " ASC");
                                    OnAutoDefineTableSortOrder(eOrder);
                                    if (!eOrder.Suppress)
                                        Core.LlDbAddTableSortOrder(myTable.TableName, eOrder.Name, Dictionary.Fields.GetItemDisplayName(myColumn.ColumnName, true) + " [+]");
                                    eOrder = new AutoDefineDataItemEventArgs(myTable.TableName, myColumn.ColumnName + " DESC");
                                    OnAutoDefineTableSortOrder(eOrder);
                                    if (!eOrder.Suppress)
                                        Core.LlDbAddTableSortOrder(myTable.TableName, eOrder.Name, Dictionary.Fields.GetItemDisplayName(myColumn.ColumnName, true) + " [-]");
                                }
                            }
                        }
                    }

                    // All relations are offered, each through AutoDefineTableRelation where it may
                    // be suppressed.
                    foreach (DataRelation myRelation in m_oDataSet.Relations)
                    {
                        AutoDefineDataItemEventArgs eRelation = new AutoDefineDataItemEventArgs(String.Empty, myRelation.RelationName);
                        OnAutoDefineTableRelation(eRelation);
                        if (!eRelation.Suppress)
                            Core.LlDbAddTableRelation(myRelation.ChildTable.TableName, myRelation.ParentTable.TableName, myRelation.RelationName);
                    }
                }
                else
                {
                    // pass single table
                    if (m_oDataSet.Tables[DataMember] == null)
                    {
                        // A DataMember naming no table is reported through LLException.CheckReturn
                        // before anything is declared for it.
                        LLException.CheckReturn(-55);
                    }


                    // DataMember becomes the root table; in AsVariables mode it is also the master
                    // table, and its fields are declared at level 0.
                    AutoDefineDataItemEventArgs eTable = new AutoDefineDataItemEventArgs(DataMember, DataMember);
                    OnAutoDefineTable(eTable);
                    if (!eTable.Suppress)
                    {
                        Core.LlDbAddTable(DataMember);
                        passedTables.Add(DataMember);

                        // now navigate to the first row and pass fields
                        if (AutoMasterMode == LlAutoMasterMode.AsVariables)
                            Core.LlDbSetMasterTable(DataMember);

                        // Level 0 here means DefineData declares variables in AsVariables mode and
                        // fields otherwise.
                        DataTable myTable = m_oDataSet.Tables[DataMember];

                        if (m_oDataViewManager == null)
                        {
                            if (myTable.DefaultView.Count != 0)
                                DefineData(myTable.DefaultView[0].Row, 0);
                            else
                                DefineData(GetSchemaRow(myTable), 0);
                        }
                        else
                        {
                            DataView myTableView = m_oDataViewManager.CreateDataView(myTable);
                            if (myTableView.Count != 0)
                                DefineData(myTableView[0].Row, 0);
                            else
                                DefineData(GetSchemaRow(myTableView.Table), 0);
                        }
                        // now pass the sort orders
                        foreach (DataColumn myColumn in myTable.Columns)
                        {
                            // Sort orders are declared the same way as in the all-tables branch.
                            AutoDefineDataItemEventArgs eOrder;
                            eOrder = new AutoDefineDataItemEventArgs(myTable.TableName, myColumn.ColumnName + " ASC");
                            OnAutoDefineTableSortOrder(eOrder);
                            if (!eOrder.Suppress)
                                Core.LlDbAddTableSortOrder(myTable.TableName, eOrder.Name, Dictionary.Fields.GetItemDisplayName(myColumn.ColumnName, true) + " [+]");
                            eOrder = new AutoDefineDataItemEventArgs(myTable.TableName, myColumn.ColumnName + " DESC");
                            OnAutoDefineTableSortOrder(eOrder);
                            if (!eOrder.Suppress)
                                Core.LlDbAddTableSortOrder(myTable.TableName, eOrder.Name, Dictionary.Fields.GetItemDisplayName(myColumn.ColumnName, true) + " [-]");
                        }
                    }
                    // Child tables are declared recursively even when the master table itself was
                    // suppressed.
                    DefineChildTables(m_oDataSet.Tables[DataMember]);
                }
            }
            finally
            {
                // Raised with the design flag set so handlers can add virtual variables and fields
                // that the designer should list.
                OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(true));
                OnAutoDefineNewLine(new AutoDefineNewLineEventArgs(true));
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
        }

        /// <summary>
        /// Walks child relations depth first, declaring each child table once with its fields, sort
        /// orders and the relation to its parent, then continues below it.
        /// </summary>
        protected virtual void DefineChildTables(DataTable dt)
        {
            System.Collections.IEnumerator dr = dt.ChildRelations.GetEnumerator();
            while (dr.MoveNext())
            {
                DataRelation relation = (DataRelation)dr.Current;
                // The table is marked as passed before the event, so a suppressed table is not
                // offered again through another relation.
                if (!passedTables.Contains(relation.ChildTable.TableName))
                {
                    passedTables.Add(relation.ChildTable.TableName);
                    AutoDefineDataItemEventArgs eTable = new AutoDefineDataItemEventArgs(relation.ChildTable.TableName, relation.ChildTable.TableName);
                    OnAutoDefineTable(eTable);
                    if (!eTable.Suppress)
                    {
                        Core.LlDbAddTable(relation.ChildTable.TableName);

                        // now navigate to the first row and pass fields
                        if (m_oDataViewManager == null)
                        {
                            // Child tables are declared at level 1, always as fields.
                            if (relation.ChildTable.DefaultView.Count != 0)
                                DefineData(relation.ChildTable.DefaultView[0].Row, 1);
                            else
                                DefineData(GetSchemaRow(relation.ChildTable), 1);
                        }
                        else
                        {
                            DataTable myTable = relation.ChildTable;
                            DataView myTableView = m_oDataViewManager.CreateDataView(myTable);
                            if (myTableView.Count != 0)
                                DefineData(myTableView[0].Row, 1);
                            else
                                DefineData(GetSchemaRow(myTableView.Table), 1);
                        }
                        // now pass the sort orders
                        foreach (DataColumn myColumn in relation.ChildTable.Columns)
                        {
                            AutoDefineDataItemEventArgs eOrder;
                            eOrder = new AutoDefineDataItemEventArgs(relation.ChildTable.TableName, myColumn.ColumnName + " ASC");
                            OnAutoDefineTableSortOrder(eOrder);
                            if (!eOrder.Suppress)
                                Core.LlDbAddTableSortOrder(relation.ChildTable.TableName, eOrder.Name, Dictionary.Fields.GetItemDisplayName(myColumn.ColumnName, true) + " [+]");
                            eOrder = new AutoDefineDataItemEventArgs(relation.ChildTable.TableName, myColumn.ColumnName + " DESC");
                            OnAutoDefineTableSortOrder(eOrder);
                            if (!eOrder.Suppress)
                                Core.LlDbAddTableSortOrder(relation.ChildTable.TableName, eOrder.Name, Dictionary.Fields.GetItemDisplayName(myColumn.ColumnName, true) + " [-]");
                        }
                        // The relation is declared after the child table's fields so the core
                        // already knows both tables.
                        AutoDefineDataItemEventArgs eRelation = new AutoDefineDataItemEventArgs(String.Empty, relation.RelationName);
                        OnAutoDefineTableRelation(eRelation);
                        if (!eRelation.Suppress)
                            Core.LlDbAddTableRelation(relation.ChildTable.TableName, relation.ParentTable.TableName, relation.RelationName);

                        // Recursion continues only below tables that were not suppressed.
                        DefineChildTables(m_oDataSet.Tables[relation.ChildTable.TableName]);
                    }
                }
            }
        }

        /// <summary>
        /// Prints or designs a databound report.
        /// </summary>
        /// <param name="designerTitle">Print or Designer dialog title.</param>
        /// <param name="projectType">List & Label project type.</param>
        /// <param name="projectFile">Project file name.</param>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        virtual protected void AdvancedAutoDesign(string designerTitle, LlProject projectType, string projectFile, bool showFileSelect)
        {
            // Same flow as SimpleDesign, but the table structure is declared with
            // PassDataStructure instead of DefineVariables and DefineFields events.
            if (IsRunningInWebApp())
            {
                throw new LL_NoWebDesigner_Exception("The Designer is not available in web applications. Make sure to deploy predefined projects or a Winforms application for design.");
            }

            PassDataStructure();
            string file = projectFile;
            if (showFileSelect)
            {
                Core.LlSelectFileDlgTitleEx(Core.GetActiveWindow(), designerTitle, projectType, ref file);
                if (saveFilename != null)
                    OnSaveFilename(new SaveFilenameEventArgs(file));
            }
            // FileAlsoNew is removed after the file dialog, so it only influences that dialog and
            // not the designer call.
            projectType &= ~(LlProject.FileAlsoNew);
            object oldPreviewControl = null;
            bool usePreview = AutoDesignerPreview && this.DataSource != null && !(this.DataSource is IDataReader);
            if (usePreview)
            {
                // The host's preview control is saved only when the preview is used, and is
                // restored in finally.
                oldPreviewControl = PreviewControl;
                PreviewControl = "LLDesignerPreview";
                Core.LlSetOption(LlOption.DesignerPreviewParameter, 1);
                Core.LlSetOption(LlOption.DesignerExportParameter, 1);
                Core.LlSetOption(LlOption.DesignerPrintSingleThreaded, 1);
                // to provide stable printing make two separate instances
                coreForDesignerPrint = new LlCore(Core);
                // As in SimpleDesign, the handler forwards the designer's preview and export
                // requests to the worker thread.
                this.designerPrintJob += new DesignerPrintJobHandler(AutoDesignerPrintJobHandler);
            }
            try
            {
                m_Core.LlDefineLayout(Core.GetActiveWindow(), designerTitle, projectType, file);
            }
            finally
            {
                if (usePreview)
                {
                    PreviewControl = oldPreviewControl;
                    coreForDesignerPrint.Dispose();
                    coreForDesignerPrint = null;
                    this.designerPrintJob -= new DesignerPrintJobHandler(AutoDesignerPrintJobHandler);
                }
            }
        }

        protected void SetExportOptions(LlPrintMode printMode)
        {
            // the target must be the first option set
            string temp = string.Empty;
            // The target is set first and only for Export mode; in the preview modes temp stays
            // empty and the parameters below are passed with an empty target.
            if (ExportOptions.Contains("Export.Target") && printMode == LlPrintMode.Export)
            {
                temp = ExportOptions["Export.Target"].ToString();
                Core.LlPrintSetOptionString(LlPrintOptionString.Export, temp);
            }
            // Entries whose value is not a string, or whose key is empty, are skipped;
            // "Export.Target" is never passed as a parameter.
            foreach (string key in ExportOptions.Keys)
            {
                string value = ExportOptions[key] as string;
                if (value != null && key != null && key.Length > 0 && key != "Export.Target")
                {
                    Core.LlXSetParameter(LlExtensionType.Export, temp, key, value);
                }
            }

            bool isWeb = IsRunningInWebApp();
            // In a web request every target except "PRV" is made quiet and unsigned so no dialog
            // appears.
            if (isWeb && temp != "PRV")
            {
                Core.LlXSetParameter(LlExtensionType.Export, temp, "Export.Quiet", "1");
            }

            if (isWeb && temp != "PRV")
            {
                Core.LlXSetParameter(LlExtensionType.Export, temp, "Export.SignResult", "0");
            }
        }

        /// <summary>
        /// Prints or previews a reeport.
        /// </summary>
        /// <param name="showFileSelect">Determines whether to show File selection dialog or not.</param>
        /// <param name="projectFile">Project file name.</param>
        /// <param name="boxType">Progress box type.</param>
        /// <param name="dialogTitle">Title of all dialogs.</param>
        /// <param name="printMode">Determines the task.</param>
        /// <param name="showPrintOptions">Determines whether to show printer options dialog or not.</param>
        /// <param name="tempPath">The directory for using as temporary file directory.</param>
        /// <remarks>You need to set at least one element within the ExportOptions hastable, like "Export.Target"/"PRN" for printing.</remarks>
        virtual protected void AdvancedAutoPrint(String projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, IntPtr windowHandle, string dialogTitle, bool showPrintOptions, string tempPath)
        {
            // Prints a DataSet-bound list: declare the structure, start the job, then print the
            // root tables once, or once per master record in AsVariables mode, and hand over the
            // preview as SimplePrint does.
            bool bPreviewRequired = printMode == LlPrintMode.Preview;
            bool incrementalPreview = IncrementalPreview;
            int iMasterRecCount = 0;

            // The temp path is set before anything else and again later for preview output.
            if (tempPath != null)
                Core.LlPreviewSetTempPath(tempPath);

            if (DataSource is DataViewManager)
            {
                DataViewManager manager = DataSource as DataViewManager;
                m_oDataSet = manager.DataSet;
                m_oDataViewManager = manager;
            }
            else if (DataSource is DataSet)
            {
                m_oDataSet = DataSource as DataSet;
            }

            // Prepares the preview control the same way SimplePrint does.
            if (printMode == LlPrintMode.PreviewControl)
            {
                if (PreviewControl == null)
                    IncrementalPreview = false;

                if (PreviewControl is PrintPreviewControl)
                {
                    if (((PrintPreviewControl)PreviewControl).Document != null)
                        ((PrintPreviewControl)PreviewControl).Document.Dispose();
                }
                else if (PreviewControl is ListLabelPreviewControl)
                    ((ListLabelPreviewControl)PreviewControl).FileName = String.Empty;
            }

            string outProjectFile = projectFile;
            bool bMasterMode = AutoMasterMode == LlAutoMasterMode.AsVariables;
            int iArchive = 0;

            DataTable MasterTable = null;
            System.Collections.IEnumerator MasterSourceTableEnumerator = null;
            DataRowView MasterRow = null;

            // With DataMember the master table's rows are enumerated through the manager's view or
            // the default view; the count drives the progress percentage.
            if (DataMember != null && DataMember.Length > 0)
            {
                MasterTable = m_oDataSet.Tables[DataMember];
                if (m_oDataViewManager == null)
                {
                    MasterSourceTableEnumerator = MasterTable.DefaultView.GetEnumerator();
                    iMasterRecCount = MasterTable.Rows.Count;
                }
                else
                {
                    DataView view = m_oDataViewManager.CreateDataView(MasterTable);
                    MasterSourceTableEnumerator = view.GetEnumerator();
                    iMasterRecCount = view.Count;
                }
            }

            if (showFileSelect && !IsRunningInWebApp())
            {
                // The dialog always offers list projects, whatever project type the caller used.
                Core.LlSelectFileDlgTitleEx(Core.GetActiveWindow(), dialogTitle, LlProject.List, ref outProjectFile);
                if (saveFilename != null)
                    OnSaveFilename(new SaveFilenameEventArgs(outProjectFile));
            }

            Core.FileNamePendingPrint = outProjectFile;
            // The structure is declared after the file is chosen and before the job starts.
            PassDataStructure();


            if (IsRunningInWebApp() && projectFile == string.Empty)
            {
                throw new LL_CfgNotFound_Exception("Make sure to set the AutoDesignerFile property to the project of your choice!");
            }

            LlBoxType updatedBoxType = boxType;
            if (IsRunningInWebApp())
            {
                updatedBoxType = LlBoxType.None;
            }

            // The job is always started as a list project.
            Core.LlPrintWithBoxStart(LlProject.List, outProjectFile, printMode, updatedBoxType, Core.GetActiveWindow(), dialogTitle);

            if (IsRunningInWebApp() && ExportOptions.Count == 0 && definePrintOptions == null)
            {
                throw new LL_NoDestination_Exception("No destination error - make sure to add \"Export.File\", \"Export.Target\" and \"Export.Path\" to the ExportOptions enumeration!");
            }

            OnDefinePrintOptions(EventArgs.Empty);

            if (printMode == LlPrintMode.Export || printMode == LlPrintMode.Preview || printMode == LlPrintMode.PreviewControl)
            {
                SetExportOptions(printMode);
            }

            // Only printer copies are offered; there is no card copy handling on this path.
            if (showPrintOptions && !IsRunningInWebApp())
            {
                Core.LlPrintSetOption(LlPrintOption.Dialog_OnlyPrinterCopies, 1);
                Core.LlPrintOptionsDialog(Core.GetActiveWindow(), dialogTitle);
                Core.LlPrintSetOption(LlPrintOption.StartPage, 1);

                if (printMode != LlPrintMode.PreviewControl)
                    bPreviewRequired = Core.LlPrintGetOption(LlPrintOption.Dialog_Destination) == (int)LlDestination.Preview;
            }

            string boxInfoText = string.Empty;
            string printerName = string.Empty;
            Core.LlPrintGetPrinterInfo(ref boxInfoText, ref printerName);
            string sPrintBoxInfo;
            // A non-empty dialog title is shown in the progress box instead of the printer info.
            if (dialogTitle == null || dialogTitle.Length == 0)
                sPrintBoxInfo = boxInfoText;
            else
                sPrintBoxInfo = dialogTitle;

            if (bPreviewRequired || printMode == LlPrintMode.PreviewControl)
            {
                Core.LlPreviewSetTempPath(tempPath);
            }

            // AsVariables mode needs DataMember and at least one row; the first master row is
            // declared before the first page.
            if (bMasterMode)
            {
                if (MasterSourceTableEnumerator == null)
                {
                    throw new LL_NoData_Exception("Please choose a data member when setting AutoMasterMode to AsVariables.");
                }

                MasterSourceTableEnumerator.Reset();
                if (!MasterSourceTableEnumerator.MoveNext())
                {
                    throw new LL_NoData_Exception("Database contains no data or is not accessible.");
                }

                MasterRow = (DataRowView)MasterSourceTableEnumerator.Current;
                DefineData(MasterRow.Row, 0);
            }

            // In master mode the root tables are printed with level 1, which PrintDataView treats
            // as a nested level.
            int CurrentTableNo = bMasterMode ? 1 : 0;

            // Each LlPrint attempt is preceded by the new-page event; the loop repeats until
            // LlPrint reports success.
            OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
            try
            {
                while (!Core.LlPrint())
                    OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
            }
            catch (LL_CannotCreateTempFile_Exception)
            {
                throw new LL_CannotCreateTempFile_Exception("No sufficient rights to create a file. When printing to export, make sure you have assigned sufficient rights to Export.Path and Export.File");
            }
            // Each pass prints the root tables for the current master record, or for the whole
            // DataSet when not in master mode.
            while (Core.LlPrintGetOption(LlPrintOption.PageIndex) <= Core.LlPrintGetOption(LlPrintOption.LastPage))
            {
                int iRootTableCount;
                int TableNo;
                int iPrintDataViewFieldsReturn;

                TableNo = 0;
                iPrintDataViewFieldsReturn = 0;
                iRootTableCount = Core.LlPrintDbGetRootTableCount();

                if (iRootTableCount != 0)
                {
                    // The core says which table comes next; the loop continues while the last
                    // result is -996, meaning another table is wanted.
                    do
                    {
                        if (Core.LlPrintDbGetCurrentTable() == "LLStaticTable")
                        {
                            iPrintDataViewFieldsReturn = Core.LlPrintFields();
                            while (iPrintDataViewFieldsReturn == -998)
                            {
                                Core.LlPrint();
                                iPrintDataViewFieldsReturn = Core.LlPrintFields();
                            }
                            do
                            {
                                iPrintDataViewFieldsReturn = Core.LlPrintFieldsEnd();
                            }
                            while (iPrintDataViewFieldsReturn == -998);
                        }
                        else
                        {
                            DataTable SourceTable = m_oDataSet.Tables[Core.LlPrintDbGetCurrentTable()];
                            if (SourceTable == null)
                            {
                                LLException.CheckReturn(-55);
                            }

                            DataView nestedView;
                            // In master mode a table reached by a relation shows only the current
                            // master row's children; otherwise the whole table is printed.
                            if (bMasterMode && Core.LlPrintDbGetCurrentTableRelation() != string.Empty)
                            {
                                nestedView = MasterRow.CreateChildView(m_oDataSet.Relations[Core.LlPrintDbGetCurrentTableRelation()]);
                                if (nestedView == null)
                                {
                                    LLException.CheckReturn(-55);
                                }
                                if (m_oDataViewManager != null)
                                    nestedView.RowFilter = m_oDataViewManager.DataViewSettings[nestedView.Table.TableName].RowFilter;
                            }
                            else
                            {
                                if (m_oDataViewManager == null)
                                    nestedView = SourceTable.DefaultView;
                                else
                                    nestedView = m_oDataViewManager.CreateDataView(SourceTable);
                            }
                            String sSortOrder = Core.LlPrintDbGetCurrentTableSortOrder();
                            if (sSortOrder != null && sSortOrder.Length > 0)
                                nestedView.Sort = sSortOrder;
                            // TableNo counts the tables printed for PrintDataView's progress
                            // split.
                            TableNo++;

                            iPrintDataViewFieldsReturn = PrintDataView(nestedView, CurrentTableNo, TableNo, sPrintBoxInfo);
                        }

                    } while (iPrintDataViewFieldsReturn == -996);
                }

                // Without master mode the tables are printed once and the loop ends.
                if (!bMasterMode)
                    break;

                iArchive++;
                bool bGotData = MasterSourceTableEnumerator.MoveNext();
                // The loop stops when the enumerator is exhausted or more records were read than
                // counted.
                if (!bGotData || iArchive > iMasterRecCount)
                    break;
                MasterRow = (DataRowView)MasterSourceTableEnumerator.Current;

                // For example master record 3 of 12 gives 3/12*100 = 25.
                int progress = Convert.ToInt32((double)iArchive / (double)iMasterRecCount * 100);

                if (notifyProgress != null)
                {
                    NotifyProgressEventArgs npe = new NotifyProgressEventArgs(ref sPrintBoxInfo, progress);
                    OnNotifyProgress(npe);
                }

                Core.LlPrintSetBoxText(sPrintBoxInfo, progress);
                // Before each new master the project state is reset, the next row declared and a
                // new page started.
                Core.LlPrintResetProjectState();
                DefineData(MasterRow.Row, 0);
                OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                while (!Core.LlPrint())
                    OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
            }
            if (Core.LlPrintGetOption(LlPrintOption.PageIndex) > Core.LlPrintGetOption(LlPrintOption.LastPage))
            {
                if (InternalCore(true) != null && AutoDestination == LlPrintMode.PreviewControl)
                    Core.LlPrintAbort();
            }
            // Ends the job in every case after the loop, including after the page limit was
            // reached.
            Core.LlPrintEnd(0);

            // The preview file name and display follow the same rules as in SimplePrint.
            string previewFileName = Core.LlGetOptionString(LlOptionString.PreviewFileName);
            if (previewFileName == null || previewFileName.Length == 0)
                previewFileName = Path.ChangeExtension(projectFile, ".ll");
            if (tempPath != null && tempPath != "")
            {
                string temp = Path.GetFileName(previewFileName);
                previewFileName = Path.Combine(tempPath, temp);
            }
            if (bPreviewRequired)
            {
                Core.LlPreviewDisplay(previewFileName, string.Empty, Core.GetActiveWindow());
                Core.LlPreviewDeleteFiles(previewFileName, string.Empty);
            }

            if (printMode == LlPrintMode.PreviewControl)
            {
                // Reset incremental preview flag (PreviewControl may be declared shortly before this call)
                if (PreviewControl == null)
                    IncrementalPreview = incrementalPreview;
                if (PreviewControl != null)
                {
                    if (PreviewControl is PrintPreviewControl)
                        ((PrintPreviewControl)PreviewControl).Document = new ListLabelDocument(new PreviewFile(previewFileName, true));
                    if (PreviewControl is PrintPreviewDialog)
                        ((PrintPreviewDialog)PreviewControl).Document = new ListLabelDocument(new PreviewFile(previewFileName, true));
                    if (PreviewControl is ListLabelDocument)
                        ((ListLabelDocument)PreviewControl).PreviewFile = new PreviewFile(previewFileName, true);
                    if (PreviewControl is ListLabelPreviewControl)
                        ((ListLabelPreviewControl)PreviewControl).FileName = previewFileName;
                }
            }
        }

        /// <summary>
        /// Gets or sets the data source for ListLabel databinding. A database reader or a collection object
        /// that supports IListSource.
        /// Note: A DataView, DataTable without a DataSet or a DataViewManager is not supported.
        /// </summary>
        [LlCategory("Data")]
        [Description("The DataSet used for DataBinding.")]
        [AttributeProvider(typeof(IListSource))]
        [DefaultValue(null)]
        public Object DataSource
        {
            get
            {
                return m_DataSource;
            }
            set
            {
                // Stored without checks; the type is only examined when Design or Print runs.
                m_DataSource = value;
            }
        }

        /// <summary>
        /// Gets or sets the data member (table) for ListLabel databinding.
        /// Will be used also in the Designer to store projects based on the currently active table.
        /// </summary>
        [DefaultValue("")]
        [Editor(typeof(evrilix.ListLabel14.Design.DataMemberEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [LlCategory("Data")]
        [Description("The DataMember (TableName) used for DataBinding.")]
        public string DataMember
        {
            get { return m_DataMember; }
            set
            {
                m_DataMember = value;
            }
        }

        /// <summary>
        /// Gets/sets the project filename.
        /// </summary>
        [Editor(typeof(evrilix.ListLabel14.Design.DesignerFileEditor), typeof(System.Drawing.Design.UITypeEditor))]
        [LlCategory("Data")]
        [DefaultValue("")]
        [Description("Filename of the project file.")]
        public string AutoDesignerFile
        {
            get { return m_AutoDesignerFile; }
            set { m_AutoDesignerFile = value; }
        }

        /// <summary>
        /// Gets/sets the currently set print destination.
        /// </summary>
        [DefaultValue(LlPrintMode.Preview)]
        [LlCategory("Data")]
        [Description("Sets the print destination for the databound mode.")]
        public LlPrintMode AutoDestination
        {
            get { return m_AutoDestination; }
            set { m_AutoDestination = value; }
        }

        /// <summary>
        /// Gets/sets the printjob title.
        /// </summary>
        [LlCategory("Data")]
        [DefaultValue("")]
        [Description("Sets the title for the printoptions dialog in databound mode.")]
        public string AutoDialogTitle
        {
            get { return m_AutoDialogTitle; }
            set { m_AutoDialogTitle = value; }
        }

        /// <summary>
        /// Gets/sets the type of the progress display box.
        /// </summary>
        [DefaultValue(LlBoxType.StandardAbort)]
        [LlCategory("Data")]
        [Description("Sets the progress box type for the databound mode.")]
        public LlBoxType AutoBoxType
        {
            get { return m_AutoBoxType; }
            set { m_AutoBoxType = value; }
        }

        /// <summary>
        /// Gets/sets the subreport handling mode.
        /// </summary>
        [DefaultValue(LlAutoMasterMode.AsFields)]
        [LlCategory("Data")]
        [Description("Sets the \"mode\" for the Master/Detail - print.")]
        public LlAutoMasterMode AutoMasterMode
        {
            get
            {
                return m_AutoMasterMode;
            }
            set
            {
                m_AutoMasterMode = value;
            }
        }

        /// <summary>
        /// Gets/sets the project type used for auto printing.
        /// </summary>
        [LlCategory("Data")]
        [DefaultValue(LlProject.List)]
        [Description("List & Label project type, for the databound mode.")]
        public LlProject AutoProjectType
        {
            get { return m_AutoProjectType; }
            set
            {
                // Stores only the project kind plus NoNameInTitle; FileAlsoNew switches
                // AutoFileAlsoNew on. For example Label with FileAlsoNew and NoNameInTitle stores
                // Label with NoNameInTitle and sets AutoFileAlsoNew to true.
                m_AutoProjectType = value;
                if ((m_AutoProjectType & LlProject.FileAlsoNew) == LlProject.FileAlsoNew)
                    AutoFileAlsoNew = true;
                if ((m_AutoProjectType & (LlProject)0x0f) == LlProject.Label)
                    m_AutoProjectType = LlProject.Label;
                else if ((m_AutoProjectType & (LlProject)0x0f) == LlProject.Card)
                    m_AutoProjectType = LlProject.Card;
                else if ((m_AutoProjectType & (LlProject)0x0f) == LlProject.List)
                    m_AutoProjectType = LlProject.List;
                if ((value & LlProject.NoNameInTitle) == LlProject.NoNameInTitle)
                    m_AutoProjectType = m_AutoProjectType | LlProject.NoNameInTitle;
            }
        }

        /// <summary>
        /// Determines whether it is allowed to create a new project file or not.
        /// </summary>
        [DefaultValue(true)]
        [LlCategory("Data")]
        [Description("Determines if it is allowed to create a new project file in databound mode.")]
        public bool AutoFileAlsoNew
        {
            get { return m_AutoFileAlsoNew; }
            set { m_AutoFileAlsoNew = value; }
        }

        /// <summary>
        /// Determines whether the print-options dialog is to display or not.
        /// </summary>
        [LlCategory("Data")]
        [Description("Determines if the the print-options dialog should be displayed in databound mode.")]
        [DefaultValue(true)]
        public bool AutoShowPrintOptions
        {
            get { return m_AutoShowPrintOptions; }
            set { m_AutoShowPrintOptions = value; }
        }

        /// <summary>
        /// Determines whether to display a file selection dialog or not.
        /// </summary>
        [Description("Determines if a file selection dialog should be displayed in databound mode.")]
        [LlCategory("Data")]
        [DefaultValue(true)]
        public bool AutoShowSelectFile
        {
            get { return m_AutoShowSelectFile; }
            set { m_AutoShowSelectFile = value; }
        }

        /// <summary>
        /// Gets the last designer file stored in the registry for CurrentUser.
        /// </summary>
        [Browsable(false)]
        public string LastDesignerFile
        {
            get
            {
                // Reads the "LastFile" value from a CurrentUser registry key whose last segment is
                // the current process name.
                string keyPath = String.Format(@"Software\evrilix\CMBTLL\{0}", Process.GetCurrentProcess().ProcessName);
                Microsoft.Win32.RegistryKey key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyPath);
                return key.GetValue("LastFile").ToString();
            }
        }
        #endregion

        #region Designer integration
        private ListLabelPrintWorker worker;
        private Thread workerThread;

        /// <summary>
        /// Serves the designer's preview and export requests while the designer is open, running
        /// each job on a worker thread through ListLabelPrintWorker.
        /// </summary>
        private void AutoDesignerPrintJobHandler(object sender, DesignerPrintJobEventArgs e)
        {
            switch (e.Function)
            {
                case LlDesignerPrintJob.StartPreview:
                case LlDesignerPrintJob.StartExport:
                    // Preview jobs run at below-normal priority; the call waits until the worker
                    // has started before returning to the core.
                    worker.SetEventArgs(e);
                    workerThread = new Thread(new ThreadStart(worker.Print));
                    if (e.Function == LlDesignerPrintJob.StartPreview)
                        workerThread.Priority = ThreadPriority.BelowNormal;
                    workerThread.Start();
                    worker.WaitForThreadStart();
                    break;
                case LlDesignerPrintJob.AbortPreview:
                case LlDesignerPrintJob.AbortExport:
                    // Abort and finalize are forwarded only once a worker thread has been created
                    // at least once; the field is not reset after a job.
                    if (workerThread != null)
                        worker.Abort();
                    break;
                case LlDesignerPrintJob.FinalizePreview:
                case LlDesignerPrintJob.FinalizeExport:
                    if (workerThread != null)
                        worker.FinalizePrinting();
                    break;
                case LlDesignerPrintJob.GetPreviewJobState:
                case LlDesignerPrintJob.GetExportJobState:
                    // Without a worker thread the job state reported to the core is 0.
                    if (workerThread == null)
                        e.ReturnValue = 0;
                    else
                        e.ReturnValue = worker.GetThreadState();
                    break;
            }
        }
        #endregion

        #region Legacy methods
        /// <summary>
        /// Associates a list of data fields with a given data source member.
        /// </summary>
        public virtual void SetDataBinding(Object dataSource, string dataMember)
        {
            // Only stores both values; they take effect on the next Design or Print call.
            this.DataSource = dataSource;
            this.DataMember = dataMember;
        }

        /// <summary>
        /// Associates a list of data fields with a given data source.
        /// </summary>
        public virtual void SetDataBinding(Object dataSource)
        {
            // An empty data member means all tables on the DataSet path.
            SetDataBinding(dataSource, "");
        }

        /// <summary>
        /// Outside the forms designer, and only with a source and a member, defines variables and
        /// fields once through the databound path in design mode.
        /// </summary>
        protected virtual void DefineBoundData()
        {
            if (!DesignMode)
            {
                if (m_DataMember != null && m_DataMember.Length > 0 && m_DataSource != null)
                {
                    int progress = 0;
                    int lastRecord = 0;
                    bool resetState = false;
                    InitDataBinding(DesignMode);
                    ChartFields.Clear();
                    Variables.Clear();
                    DefineElementsEventArgs e;
                    e = new DefineElementsEventArgs(lastRecord, true, progress, resetState, false);
                    OnAutoDefineVariables(e);
                    Fields.Clear();
                    e = new DefineElementsEventArgs(lastRecord, true, progress, resetState, false);
                    OnAutoDefineFields(e);
                }
            }
        }

        /// <summary>
        /// Declares a field or variable with a default value matching the given type.
        /// </summary>
        /// <param name="name">Name of the element.</param>
        /// <param name="dataType">Data type of the element.</param>
        /// <param name="asFields">Declare as field (true) or as variable (false).</param>
        public void DefineSchemaElement(string name, Type dataType, bool asFields)
        {
            // Declares an element with a typed placeholder: DateTime gets the current time, bool
            // gets false, the listed numeric types get an int 0, and any other type, such as byte
            // or Guid, gets an empty string.
            object value;
            if (dataType == typeof(DateTime))
                value = DateTime.Now;
            else if (dataType == typeof(bool))
                value = false;
            else if (dataType == typeof(short) || dataType == typeof(int) || dataType == typeof(long)
                || dataType == typeof(float) || dataType == typeof(double) || dataType == typeof(decimal))
                value = 0;
            else
                value = string.Empty;

            if (asFields)
                Fields.Add(name, value);
            else
                Variables.Add(name, value);
        }

        internal void InitDataBinding(bool isDesignMode)
        {
            // Wraps DataSource and DataMember and moves to the first record so Current is valid
            // for DefineMasterRow; an empty source is only accepted in design mode.
            m_MasterSource = new LlDataSource(DataSource, DataMember);
            m_MasterSourceEnumerator = (LlDataSourceEnumerator)m_MasterSource.GetEnumerator();
            if (!m_MasterSourceEnumerator.MoveNext() && !isDesignMode)
                throw new LL_NoData_Exception("Database contains no data or is not accessible.");
        }

        /// <summary>
        /// Raises the new-page event first; card and label projects declare the current master
        /// record as variables and then advance, so each call consumes one record.
        /// </summary>
        internal void OnAutoDefineVariables(DefineElementsEventArgs e)
        {
            OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(e.IsDesignMode));
            if (VerifyProjectType(AutoProjectType, LlProject.Card) || VerifyProjectType(AutoProjectType, LlProject.Label))
            {
                DefineMasterRow(e.IsDesignMode, false, e.ProgressPercent);
                // The record just declared is marked last when no further record exists.
                if (!e.IsDesignMode)
                    e.IsLastRecord = !m_MasterSourceEnumerator.MoveNext();
            }
            else if (AutoMasterMode == LlAutoMasterMode.AsVariables)
            {
                // Lists in AsVariables mode declare the master only; OnAutoDefineFields advances
                // the enumerator in that mode.
                DefineMasterRow(e.IsDesignMode, false, e.ProgressPercent);
            }
        }

        /// <summary>
        /// Raises the new-line event first, then declares the current master record and its detail
        /// rows as the master mode requires.
        /// </summary>
        internal void OnAutoDefineFields(DefineElementsEventArgs e)
        {
            OnAutoDefineNewLine(new AutoDefineNewLineEventArgs(e.IsDesignMode));
            // Non-DataSet sources always declare the master row as fields.
            if (!(DataSource is DataSet))
            {
                DefineMasterRow(e.IsDesignMode, true, e.ProgressPercent);
            }
            else
            {
                switch (AutoMasterMode)
                {
                    case LlAutoMasterMode.None:
                        DefineMasterRow(e.IsDesignMode, true, e.ProgressPercent);
                        break;
                    case LlAutoMasterMode.AsFields:
                    case LlAutoMasterMode.MultipleLists:
                        DefineMasterRow(e.IsDesignMode, true, e.ProgressPercent);
                        DefineDetailRows(e.IsDesignMode, true, e.ProgressPercent);
                        break;
                    // AsVariables declares the details; when another master record exists it
                    // finishes the current table, resets the project state, declares the next
                    // master as variables, starts a page and recursively declares that master's
                    // fields, passing its last-record flag back.
                    case LlAutoMasterMode.AsVariables:
                        DefineDetailRows(e.IsDesignMode, true, e.ProgressPercent);
                        if (!e.IsDesignMode)
                        {
                            bool hasNext = m_MasterSourceEnumerator.MoveNext();
                            if (hasNext)
                            {
                                // Pending lines are flushed first, with new pages started while
                                // they report -998.
                                while (Core.LlPrintFields() == -998)
                                {
                                    OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(e.IsDesignMode));
                                    Core.LlPrint();
                                }
                                while (Core.LlPrintFieldsEnd() == -998)
                                {
                                    OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(e.IsDesignMode));
                                }
                                Core.LlPrintResetProjectState();
                                OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(e.IsDesignMode));
                                OnAutoDefineVariables(new DefineElementsEventArgs(e.UserData, e.IsDesignMode, e.ProgressPercent, e.IsDesignMode, false));
                                while (!Core.LlPrint())
                                {
                                    OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(e.IsDesignMode));
                                }
                                DefineElementsEventArgs nextArgs = new DefineElementsEventArgs(e.UserData, e.IsDesignMode, e.ProgressPercent, e.IsDesignMode, false);
                                OnAutoDefineFields(nextArgs);
                                e.IsLastRecord = nextArgs.IsLastRecord;
                            }
                            else
                            {
                                e.IsLastRecord = !hasNext;
                            }
                        }
                        break;
                }
            }

            // In AsFields, None and MultipleLists modes each call consumes one master record. The
            // record is last when no next record exists.
            if (!e.IsDesignMode)
            {
                if (AutoMasterMode == LlAutoMasterMode.AsFields || AutoMasterMode == LlAutoMasterMode.None || AutoMasterMode == LlAutoMasterMode.MultipleLists)
                    e.IsLastRecord = !m_MasterSourceEnumerator.MoveNext();
            }
        }

        /// <summary>
        /// With advanced binding the enumerator may supply a DataRow, which is declared with the
        /// table name as prefix; otherwise the current record and its parent records are declared
        /// item by item.
        /// </summary>
        private void DefineMasterRow(bool isDesignMode, bool asFields, int progressPercent)
        {
            DataRow row = AdvancedDataBinding ? m_MasterSourceEnumerator.GetCurrentRow(isDesignMode) : null;
            if (row != null)
            {
                // Fields are used only when asked for and the project type is List; everything
                // else goes to variables.
                if (asFields && AutoProjectType == LlProject.List)
                    Fields.AddFromDataRow(row, row.Table.TableName, autoDefineField);
                else
                    Variables.AddFromDataRow(row, row.Table.TableName, autoDefineVariable);
                return;
            }

            LlDataRecord record = (LlDataRecord)m_MasterSourceEnumerator.Current;
            DefineRecord(isDesignMode, asFields, record, progressPercent);
            // Parent records are declared with the same target as the record itself.
            LlDataSource parentRows = record.GetParentRows();
            if (parentRows != null)
            {
                foreach (LlDataRecord parentRecord in parentRows)
                    DefineRecord(isDesignMode, asFields, parentRecord, progressPercent);
            }
        }

        /// <summary>
        /// Pass one declares every detail record and notes whether any has children; pass two
        /// recurses into children, declares each record again and, when no record has children,
        /// prints a line for every record but the last, which the caller prints.
        /// </summary>
        private void RecursivelyDefineDetailRows(bool isDesignMode, bool asFields, int progressPercent, LlDataSource DetailSource)
        {
            bool noChildRows = true;
            if (DetailSource != null)
            {
                LlDataSourceEnumerator enumerator = (LlDataSourceEnumerator)DetailSource.GetEnumerator();
                bool hasRow = enumerator.MoveNext();
                while (hasRow)
                {
                    // Detail records are always declared as fields, whatever asFields says.
                    DefineRecord(isDesignMode, true, (LlDataRecord)enumerator.Current, progressPercent);
                    LlDataRecord record = (LlDataRecord)enumerator.Current;
                    LlDataSource childRows = record.GetChildRows();
                    if (childRows != null && childRows.GetEnumerator().MoveNext())
                        noChildRows = false;
                    hasRow = enumerator.MoveNext();
                }

                // A fresh enumerator restarts the walk for the printing pass.
                enumerator = (LlDataSourceEnumerator)DetailSource.GetEnumerator();
                hasRow = enumerator.MoveNext();
                while (hasRow)
                {
                    LlDataRecord record = (LlDataRecord)enumerator.Current;
                    LlDataSource childRows = record.GetChildRows();
                    if (childRows != null)
                        RecursivelyDefineDetailRows(isDesignMode, asFields, progressPercent, childRows);
                    DefineRecord(isDesignMode, true, (LlDataRecord)enumerator.Current, progressPercent);
                    hasRow = enumerator.MoveNext();
                    // For example three flat rows: rows 1 and 2 are printed here, row 3 stays
                    // declared for the caller's LlPrintFields.
                    if (!isDesignMode && hasRow && noChildRows)
                    {
                        while (Core.LlPrintFields() == -998)
                        {
                            OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(isDesignMode));
                            Core.LlPrint();
                        }
                    }
                }
            }
        }

        private void DefineDetailRows(bool isDesignMode, bool asFields, int progressPercent)
        {
            // The details belong to whatever record the master enumerator currently points at.
            LlDataRecord record = (LlDataRecord)m_MasterSourceEnumerator.Current;
            LlDataSource childRows = record.GetChildRows();
            RecursivelyDefineDetailRows(isDesignMode, asFields, progressPercent, childRows);
        }

        /// <summary>
        /// Declares every item of one record with the record's prefix, letting the handlers rename,
        /// retype or suppress it.
        /// </summary>
        private void DefineRecord(bool isDesignMode, bool asFields, LlDataRecord record, int progressPercent)
        {
            foreach (LlDataItem item in record)
            {
                if (asFields)
                {
                    if (autoDefineField != null)
                    {
                        AutoDefineElementEventArgs args = new AutoDefineElementEventArgs(isDesignMode, item.Name, item.Value, 0);
                        OnAutoDefineField(args);
                        if (!args.Suppress)
                        {
                            // A handler-supplied field type sends the value as a string with that
                            // type; otherwise the value goes in as is.
                            if (args.FieldType != LlFieldType.Unknown)
                                Fields.Add(record.Prefix + args.Name, args.Value.ToString(), args.FieldType);
                            else
                                Fields.Add(record.Prefix + args.Name, args.Value);
                        }
                    }
                    else
                    {
                        Fields.Add(record.Prefix + item.Name, item.Value);
                    }
                    // The prefix without dots becomes "LL.TableName", which is re-added for every
                    // item; for example prefix "Orders." gives "Orders".
                    string tableName = record.Prefix.Replace(".", string.Empty);
                    Fields.Add("LL.TableName", tableName);
                }
                else if (autoDefineVariable != null)
                {
                    AutoDefineElementEventArgs args = new AutoDefineElementEventArgs(isDesignMode, item.Name, item.Value, 0);
                    OnAutoDefineVariable(args);
                    if (!args.Suppress)
                    {
                        if (args.FieldType != LlFieldType.Unknown)
                            Variables.Add(record.Prefix + args.Name, args.Value.ToString(), args.FieldType);
                        else
                            Variables.Add(record.Prefix + args.Name, args.Value);
                    }
                }
                else
                {
                    Variables.Add(record.Prefix + item.Name, item.Value);
                }
            }
        }

        #endregion

        #region IDesignerFunctionEnumeration Members

        /// <summary>
        /// Returns one entry per call regardless of size, with count 1, or null and 0 at the end;
        /// the end also clears the enumerator so the next enumeration starts over.
        /// </summary>
        void IDesignerFunctionEnumeration.Next(int size, out object functions, out int count)
        {
            if (m_DesignerFunctionEnumerator == null)
                m_DesignerFunctionEnumerator = DesignerFunctions.GetEnumerator();
            if (m_DesignerFunctionEnumerator.MoveNext())
            {
                functions = m_DesignerFunctionEnumerator.Current;
                count = 1;
            }
            else
            {
                functions = null;
                count = 0;
                m_DesignerFunctionEnumerator = null;
            }
        }

        /// <summary>
        /// Skip, Reset and Clone are not supported; the core must read the collection only through
        /// Next.
        /// </summary>
        void IDesignerFunctionEnumeration.Skip(int value)
        {
            throw new NotSupportedException();
        }

        void IDesignerFunctionEnumeration.Reset()
        {
            throw new NotSupportedException();
        }

        IDesignerFunctionEnumeration IDesignerFunctionEnumeration.Clone()
        {
            throw new NotSupportedException();
        }

        #endregion

        #region IDesignerObjectEnumeration Members

        /// <summary>
        /// Same one-at-a-time enumeration as for designer functions, over DesignerObjects.
        /// </summary>
        void IDesignerObjectEnumeration.Next(int size, out object functions, out int count)
        {
            if (m_DesignerObjectEnumerator == null)
                m_DesignerObjectEnumerator = DesignerObjects.GetEnumerator();
            if (m_DesignerObjectEnumerator.MoveNext())
            {
                functions = m_DesignerObjectEnumerator.Current;
                count = 1;
            }
            else
            {
                functions = null;
                count = 0;
                m_DesignerObjectEnumerator = null;
            }
        }

        /// <summary>
        /// As for designer functions, only Next is supported.
        /// </summary>
        void IDesignerObjectEnumeration.Skip(int value)
        {
            throw new NotSupportedException();
        }

        void IDesignerObjectEnumeration.Reset()
        {
            throw new NotSupportedException();
        }

        IDesignerObjectEnumeration IDesignerObjectEnumeration.Clone()
        {
            throw new NotSupportedException();
        }
        #endregion
    }
}
