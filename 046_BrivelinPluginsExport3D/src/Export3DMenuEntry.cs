using System;
using System.Runtime.CompilerServices;

using Torvolio.CyPlugIn;
using Torvolio.CyCore;
using Torvolio.CyCore.PlugIn;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.PrilaZo.IO;

namespace Brivelin.Plugins.Export3D
{
    /// <summary>
    /// Object to represent an export 3d filter as a menu handler
    /// </summary>
    public class Export3DMenuEntry
    {
        /// <summary>
        /// The writer and file type are fixed at construction; the click handler reads them back
        /// through the properties to pick the export format.
        /// </summary>
        private IWriter _writer;
        private FileTypeDescription _description;

        /// <summary>
        /// The sender is passed explicitly, so one handler can serve all entries and still tell
        /// which format was clicked.
        /// </summary>
        public delegate void MenuEntryClickEventHandler(Export3DMenuEntry sender, IView activeView);
        private MenuEntryClickEventHandler _OnMenuEntryClick;

        /// <summary>
        /// Constructor; registers a menu entry for the writer with the plugin host.
        /// </summary>
        /// <param name="plugIn">plugin owning the menu entry</param>
        /// <param name="plugInHost">plugin host to register the menu entry</param>
        /// <param name="writer">export 3d writer that can produce meaningful results.</param>
        /// <param name="desc">product name and filter name (if any) of this writer</param>
        public Export3DMenuEntry(IPlugIn plugIn, IPlugInHost plugInHost, IWriter writer, FileTypeDescription desc)
        {
            _writer = writer;
            _description = desc; 

            // The menu text is the file type description, and the entry is placed in the 3D output
            // submenu of the output menu. Registration happens inside the constructor, so creating an
            // entry always adds a menu item.
            PlugInMenuEntry menuEntry = new PlugInMenuEntry(plugIn, desc.Description, MenuCategories.FileExport,
                SubMenuCategories.FileExportStandard, new MenuEntryEventHandler(OnMenuEntryClick));
            plugInHost.MenuAddEntry(menuEntry);
        }

        /// <summary>
        /// internal method to raise the MenuEntryClick event.
        /// </summary>
        /// <param name="view">the IView to pass to the menu entry event</param>
        private void OnMenuEntryClick(IView view, string key)
        {
            // With no subscriber, a click does nothing.
            if (_OnMenuEntryClick != null)
                _OnMenuEntryClick(this, view);
        }
        public IWriter  Writer
        {
            get { return _writer; }
        }

        public FileTypeDescription Description
        {
            get { return _description; }
        }

        public event MenuEntryClickEventHandler MenuEntryClick
        {
            // The add and remove accessors lock on the instance, matching the behaviour of the
            // default event accessors.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                _OnMenuEntryClick += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                _OnMenuEntryClick -= value;
            }
        }
    }
}
