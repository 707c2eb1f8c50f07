/*
 * Settings page that edits the download links of an Object3DWebSettings object through a folder
 * list box. It can be built in two steps: constructing with preInitialize true only loads its size
 * and text from resources, and PostInitialize later builds the controls. UpdateDialogData copies
 * links between the data object and the list box in either direction. When writing back it keeps
 * only absolute, well-formed URIs, and a flag stops nested calls from re-entering.
 */
using System;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
#region Custom Controls

using Infragistics.Win;
using Infragistics.Win.Misc;
using Torvolio.PlugIns.Converter;
using Torvolio.PlugIns.Converter.Base;

#endregion

namespace Torvolio.PlugIns.Converter.Online3DObjects
{
    /// <summary>
    /// Provides the control for entering a Url in <see cref="Object3DWebSettings">settings dialog</see> to download.
    /// </summary>
    public partial class Object3DWebSettingsPage : CyUserDialogPage
    {
        /// <summary>
        /// Builds the controls at once, with no deferred step.
        /// </summary>
        public Object3DWebSettingsPage() : this(false) { }

        public Object3DWebSettingsPage(bool preInitialize)
        {
            if (preInitialize)
            {
                preInitialized = true;
                var resMan = new System.Resources.ResourceManager(typeof(Object3DWebSettingsPage));
                // Stores the page size and title from resources so they can be set without
                // creating any controls.
                preInitSize = (System.Drawing.Size)resMan.GetObject("$this.Size");
                preInitText = resMan.GetString("$this.Text");
                return;
            }

            InitializeControls();
        }

        #region Controls

        #region Initialization

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                components?.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
        {
            // The bitwise complement sets every toolbar flag bit except btnActivate's.
            flbLinks.ToolbarFlags = ~FolderListBoxToolbarFlags.btnActivate;
            flbLinks.ClmNameHeader = ResourceHelper.GetString("strColumnHeaderDescription");
            flbLinks.ClmPathHeader = ResourceHelper.GetString("strColumnHeaderWebPath");

            base.OnInitDialogPage(sender, e);
        }

        protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
        {
            // Re-entrant call while an update is running: reports no change instead of recursing.
            if (updatingDialogData)
                return UpdateDialogDataResult.NothingChanged;

            updatingDialogData = true;

            // The flag is cleared before returning so later updates are not blocked.
            if (Data is not Object3DWebSettings Settings3D)
            {
                updatingDialogData = false;
                return UpdateDialogDataResult.FatalError;
            }
            
            UpdateDialogDataResult result;
            
	        // False fills the list box from the data object; true writes the list box back into
	        // it.
	        if (updateDialogData == false)
	        {
	            // Read data from source structure to dialog
	            flbLinks.ClearListView();
	            // The list is filled from the page's own
	            // data object.
	            foreach (PathListItem element in Settings3D.SavedLinks)
	            {
                    flbLinks.AddPathItem(element);
	            }
	            result = UpdateDialogDataResult.Updated;
	        }
	        else
	        {
                // Read data from dialog to target structure
                Settings3D.SavedLinks.Clear();
                foreach (var hub in flbLinks.PathListItems)
                {
                    // Items that are null or not absolute URIs, such as a path with no scheme, are
                    // dropped without notice.
                    if (hub != null && Uri.IsWellFormedUriString(hub.Path, System.UriKind.Absolute))
                        Settings3D.SavedLinks.Add(hub);
                }

                // Reported as changed even when the kept links match the previous ones.
                result = UpdateDialogDataResult.Changed;
            }

            updatingDialogData = false;
            return result;

        }

        #endregion

        #region internal methods

        /// <summary>
        /// Completes the construction skipped by the preInitialize constructor path.
        /// </summary>
        public override void PostInitialize()
        {
            base.PostInitialize();
            InitializeControls();
        }

        #endregion
    }
}
