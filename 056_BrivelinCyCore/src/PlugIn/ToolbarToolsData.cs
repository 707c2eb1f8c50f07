using System.Windows.Forms;

using Torvolio.CyGUI;


using Torvolio.CyPlugIn;


namespace Torvolio.CyCore.PlugIn {
    /// <summary>
    /// Class for defining toolbar tools data, needed for building 
    /// application toolbars
    /// </summary>
    public class ToolbarToolsData {
        // --- readonly variables ---
        private readonly ApplicationToolbars applicationToolbar;

        // --- instance variables ---
        private IPlugIn parentPlugIn;
        /// <summary>
        /// Every member except the toolbar assignment is set after construction, so any of them may
        /// still be null.
        /// </summary>
        private ImageList toolbarToolsImageList;
        private ToolsDataList toolbarTools;
        private ToolClickEventHandler toolbarToolClickHandler;
        private ToolRightClickEventHandler toolbarToolRightClickHandler;
        /// <summary>
        /// Defaults to true, meaning the toolbar shows only while a document is open unless this is
        /// cleared.
        /// </summary>
        private bool documentRelated = true;

        // --- constructor ---
        /// <summary>
        /// constructor of class
        /// </summary>
        /// <param name="applicationToolbar">to which main application toolbar these tools are assigned</param>
        public ToolbarToolsData(ApplicationToolbars applicationToolbar) {
            // The toolbar assignment is fixed at construction and cannot be changed later.
            this.applicationToolbar = applicationToolbar;
        }

        // --- properties ---

        /// <summary>
        /// reference to main application toolbar
        /// </summary>
        public ApplicationToolbars ApplicationToolbar {
            get { return this.applicationToolbar; }
        }

        /// <summary>
        /// parent PlugIn for the tool
        /// </summary>
        public IPlugIn ParentPlugIn {
            get { return this.parentPlugIn; }
            set { this.parentPlugIn = value; }
        }

        /// <summary>
        /// imagelist for toolbar tool entries
        /// </summary>
        public ImageList ToolbarToolsImageList {
            get { return this.toolbarToolsImageList; }
            set { this.toolbarToolsImageList = value; }
        }

        /// <summary>
        /// list of all toolbar tool items to the current toolbar
        /// </summary>
        public ToolsDataList ToolbarTools {
            get { return this.toolbarTools; }
            set { this.toolbarTools = value; }
        }

        /// <summary>
        /// event that is executed on toolbar tool entry activation
        /// </summary>
        public ToolClickEventHandler ToolbarToolClickHandler {
            get { return this.toolbarToolClickHandler; }
            set { this.toolbarToolClickHandler = value; }
        }

        /// <summary>
        /// event that is executed on toolbar tool activation via right mouse button
        /// </summary>
        public ToolRightClickEventHandler ToolbarToolRightClickHandler {
            get { return this.toolbarToolRightClickHandler; }
            set { this.toolbarToolRightClickHandler = value; }
        }

        /// <summary>
        /// DocumentRelated = false means, that this toolbar is also visible without open document
        /// </summary>
        public bool DocumentRelated {
            get { return this.documentRelated; }
            set { this.documentRelated = value; }
        }
    }
}
