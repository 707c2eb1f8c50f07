using Torvolio.CyGUI.Drawing;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Runtime.Serialization;

namespace Torvolio.PlugIns.PlanComposition.Plan
{
    /// <summary>
    /// Stores all values which are used to generate a <see cref="BViewPlanSheet"/> object.
    /// </summary>
    [Serializable]
    public class ViewPlanSheetProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
        #region DefinitionSource

        /// <summary>
        /// Specifies how the size of a Plan Sheet will be defined.
        /// </summary>
        public enum DefinitionSource
		{
			/// <summary>
			/// Defined by an ISO paper format (i.e. DIN A1, A2,..., A6).
			/// </summary>
			ISOFormats,
			/// <summary>
			/// Defined by the size of the printer's page layout.
			/// </summary>
			Printer,
			/// <summary>
			/// Defined by user.
			/// </summary>
			Free
		}
        #endregion DefinitionSource

        #region Member Variables

        private DefinitionSource source;
        /// <summary>
        /// Sheet size is in meters, width first: 0.420 x 0.297 is the same value as one of the
        /// page's format entries, so a new object shows a format selected.
        /// </summary>
        private SizeF size = new SizeF(0.420f, 0.297f);
        private LineProperties line;
        private bool show = true;
        private PrinterSettings printerSettings;
        private PageSettings pageSettings;

        #endregion

        /// <summary>
        /// Creates a ViewPlanSheetProperties object.
        /// </summary>
        public ViewPlanSheetProperties()
            : base(typeof(BViewPlan), 0)
        {
            line = new LineProperties();
            // The page settings come from this PrinterSettings object's defaults, so both start
            // out describing the same printer.
            printerSettings = new PrinterSettings();
            pageSettings = printerSettings.DefaultPageSettings;
        }

        /// <summary>
        /// Creates a ViewPlanSheetProperties object with values from "source".
        /// </summary>
        public ViewPlanSheetProperties(ViewPlanSheetProperties source)
            : base(source)
        {
            // The line properties get their own copy. Printer and page settings are assigned by
            // reference, so this object and source share those two instances.
            line = new LineProperties(source.line);
            this.source = source.source;
            this.size = source.size;
            this.show = source.show;
            this.printerSettings = source.printerSettings;
            this.pageSettings = source.pageSettings;
        }

        #region Serialization

        /// <summary>
        /// Deserialization constructor.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
		protected ViewPlanSheetProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Keys and types must match GetObjectData exactly. Renaming a key makes stored data
            // unreadable by this constructor.
            line = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
            source = (DefinitionSource)info.GetValue("DefSource", typeof(DefinitionSource));
            size = (SizeF)info.GetValue("SheetSize", typeof(SizeF));
            show = (bool)info.GetValue("ShowSheet", typeof(bool));
            // A sheet saved without its printer takes the default printer's settings.
            printerSettings = (PrinterSettings)info.GetValue("PrinterSettings", typeof(PrinterSettings)) ?? new PrinterSettings();
            pageSettings = (PageSettings)info.GetValue("PageSettings", typeof(PageSettings)) ?? printerSettings.DefaultPageSettings;
        }

        /// <summary>
        /// <see cref="ISerializable.GetObjectData"/>
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // These key names are the stored format and are read back by the deserialization
            // constructor.
            info.AddValue("LineProps", line);
            info.AddValue("DefSource", source);
            info.AddValue("SheetSize", size);
            info.AddValue("ShowSheet", show);
            // Mono's printer and page settings hold lists that cannot be serialized: there the sheet is saved
            // without them.
            bool mono = Type.GetType("Mono.Runtime") != null;
            info.AddValue("PrinterSettings", mono ? null : printerSettings);
            info.AddValue("PageSettings", mono ? null : pageSettings);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Source how the size of a Plan Sheet is defined (i.e. <see cref="DefinitionSource"/>).
        /// </summary>
        public DefinitionSource FormatDefinedBy
		{
			get { return source; }
			set { source = value; }
		}

        /// <summary>
        /// The size of a Plan Sheet in meters.
        /// </summary>
		public SizeF SheetSize
		{
			get { return size; }
			set { size = value; }
		}

        /// <summary>
        /// The reference of the LineProperties-object of a Plan Sheet.
        /// </summary>
		public LineProperties LineProps
		{
			// No setter: callers edit the returned instance in place, and the dialog's line
			// preview is handed this same object.
			get { return line; }
		}

        /// <summary>
        /// Specifies whether a Plan Sheet is displayed with its border or not.
        /// </summary>
		public bool ShowSheet
		{
			get { return show; }
			set { show = value; }
		}

        /// <summary>
        /// The printer used to print the Plan Sheet.
        /// </summary>
		public PrinterSettings PrinterSettings
		{
			get { return printerSettings; }
			set
			{
				// A null value is ignored and the previous settings are kept.
				if (value != null)
					printerSettings = value;
			}
		}

        /// <summary>
        /// Specifies the PageSettings of the Plan Sheet.
        /// </summary>
		public PageSettings PageSettings
		{
			get { return pageSettings; }
			set
			{
				// A null value is ignored and the previous settings are kept.
				if (value != null)
					pageSettings = value;
			}
		}
        #endregion
                
		#region Base Overrides

        /// <summary>
        /// <see cref="BaseProperties.CopyValuesTo"/>.
        /// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
            if (destination == null)
                throw new BaseArgumentNullException("destination");
			// Copying onto itself is a no-op, and the line values are not copied onto their own
			// instance.
			if (destination == this)
				return;
			ViewPlanSheetProperties target = destination as ViewPlanSheetProperties;
			if (target == null)
                throw new BaseArgumentException("Parameter has not type 'ViewPlanSheetProperties'.", "destination");
			target.source = this.source;
			target.size = this.size;
			target.show = this.show;
			// Values are copied into the target's existing line object, so references to
			// target.LineProps stay valid. The printer and page settings become shared references,
			// as in the copy constructor.
			this.line.CopyValuesTo(target.line);
            target.printerSettings = this.printerSettings;
            target.pageSettings = this.pageSettings;
        }

        #endregion
        
        #region ICyDialogPageProvider Members

        /// <summary>
        /// <see cref="ICyDialogPageProvider.AddDialogPages"/>
        /// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			// Without arguments no page is added, and false reports that.
			if (args == null)
				return false;
			// prepare the dialog page
			ViewPlanSheetPropertiesPage page = new ViewPlanSheetPropertiesPage();
			// tell the dialog page which data object displays it
			page.SetDataReference(this);
			// add the user defined bitmaps
            page.ListImage = ResourceHelper.LoadBitmap("imgSheetProperties32");
            // The page goes under the given parent node, or at the top level of the container when
            // there is none.
            page.TreeImage = ResourceHelper.LoadBitmap("imgSheetProperties16");
			
			// add dialog page to the parent page
			if (args.ParentPageNode != null)
				args.ParentPageNode.PageNodes.Add(page);
			else
				args.PageContainer.PageNodes.Add(page);
			// indicate that pages were added
			return true;
		}
        
        #endregion

        #region ICyDialogDefaultsProvider Members

        /// <summary>
        /// <see cref="ICyDialogDefaultsProvider.ReadDefaults"/>
        /// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Nothing is read. The result only tells whether a configuration category was
			// supplied.
			if (eventArgs.ConfigCategory == null)
				return false;
			return true;
		}

        /// <summary>
        /// <see cref="ICyDialogDefaultsProvider.WriteDefaults"/>
        /// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory config = eventArgs.ConfigCategory;
			if (config == null)
				return false;
			// Persists the whole configuration, not only values from this object, and returns its
			// result.
			return config.Configuration.PersistChanges();
		}

        #endregion

        /// <summary>
        /// Creates an deep copy of the ViewPlanSheetProperties object.
        /// </summary>
        public override object Clone()
        {
            // Uses the copy constructor, so the clone shares printer and page settings with this
            // object.
            return new ViewPlanSheetProperties(this);
        }
    }
}
