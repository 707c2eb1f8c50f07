using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;

using Torvolio.CyPlugIn;
using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo.IO;

namespace Brivelin.Plugins.Export3D
{
    /// <summary>
    /// Export 3D Plugin for BRIVELIN® Design Suite 4
    /// </summary>
    public class Export3D : IPlugIn
    {
        /// <summary>
        /// Plug-in metadata is read once in the constructor and returned unchanged by the
        /// properties below.
        /// </summary>
        private string  _strDescription;
        private string  _strAuthor;
        private string  _strVersion;
        /// <summary>
        /// This is null until Initialize runs; OnMenuEntryClick does not read it, because each menu
        /// entry keeps its own host reference.
        /// </summary>
        private IPlugInHost _iPlugInHost;
        private string  _strName;
        /// <summary>
        /// This holds the entries so their click handlers stay wired for the plug-in's lifetime;
        /// one entry is added per writer and file type pair.
        /// </summary>
        private Collections.Export3DMenuEntryList   _menuEntries;

        /// <summary>
        /// Default constructor
        /// </summary>
        public Export3D()
        {
            // The name, description and author come from resource strings, so they follow the
            // resource lookup and not the assembly metadata.
            _strName                = ResourceHelper.GetString("strPlugInName");
            _strDescription         = ResourceHelper.GetString("strPlugInDescription");
            _strAuthor              = ResourceHelper.GetString("strPluginAuthor");
            // The version string is taken from the executing assembly, so it changes whenever the
            // assembly version changes.
            _strVersion             = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
            _iPlugInHost            = null;
            _menuEntries            = new Collections.Export3DMenuEntryList();
        }

        /// <summary>
        /// Initialization of the plugin. Stores plugin host for later and registers a menu entry
        /// for each suitable 3D writer.
        /// </summary>
        /// <param name="plugInHost">plugin host to access functionality</param>
        public void Initialize(IPlugInHost plugInHost)
        {
            // The host is stored before the loop, because every Export3DMenuEntry registers itself
            // with it in its constructor.
            _iPlugInHost = plugInHost;
            //decide the writers that are candidates to be export 3D formats
            foreach (IORegister reg in IOManager.IORegistry)
            {
                // Registry slots and writer slots may be null; they are skipped instead of failing
                // the whole initialization.
                if (reg == null)
                    continue;
                foreach (IWriter writer in reg.Writers)
                {
                    if (writer == null)
                        continue;
                    //IExportMenuEntryProvider are already ok
                    if (!(writer is ISceneNodeWriter))
                        continue;
                    // Only scene node writers that do not implement IExportMenuEntryProvider get
                    // an entry here, so no format is offered twice in the export menu.
                    if (!(writer is IExportMenuEntryProvider))
                    {
                        //these applications only offer the native object format
                        if (Torvolio.CyCore.Application.AppGuid.Equals(new Guid("{5EBC77FE-B742-4761-8360-CC62FFA8B3A4}")) ||
                            Torvolio.CyCore.Application.AppGuid.Equals(new Guid("{F7904D86-3DE8-490d-B177-C4D2900C210B}")) ||
                            Torvolio.CyCore.Application.AppGuid.Equals(new Guid("{04BE5A2B-16D2-489d-A514-F3A2D7924A82}")))
                        {
                            // In the three listed applications, every writer except
                            // CYGObjectWriter is dropped, so those applications show only that
                            // writer's formats.
                            if (!(writer is Torvolio.CyVisu.Files.CYGObjectWriter))
                                continue;
                        }
                        // A writer with several supported file types gets one menu entry per type,
                        // and each entry remembers which description it belongs to.
                        foreach (IFileTypeDescription filetypeD in writer.SupportedFileTypes)
                        {
                            // This cast assumes every IFileTypeDescription is a
                            // FileTypeDescription; any other implementation throws here and aborts
                            // Initialize.
                            FileTypeDescription desc = (FileTypeDescription)filetypeD;
                            Export3DMenuEntry current = new Export3DMenuEntry(this, plugInHost, writer, desc);
                            // Every entry routes to the same handler, which tells the formats
                            // apart through the sender's Writer and Description.
                            current.MenuEntryClick += new Export3DMenuEntry.MenuEntryClickEventHandler(OnMenuEntryClick);
                            _menuEntries.Add(current);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Nothing to do, no dialogs opened.
        /// </summary>
        public void Dispose()
        {
        }

        /// <summary>
        /// Gets a description of the plugin's tasks.
        /// </summary>
        public string Description
        {
            get { return _strDescription; }
        }

        /// <summary>
        /// Gets the author of the plugin.
        /// </summary>
        public string Author
        {
            get { return _strAuthor; }
        }

        /// <summary>
        /// Gets the official name of the plugin.
        /// </summary>
        public string Name
        {
            get { return _strName; }
        }

        /// <summary>
        /// Gets the version of the plugin.
        /// </summary>
        public string Version
        {
            get { return _strVersion; }
        }

        /// <summary>
        /// recursive collection of materials from a scene node
        /// </summary>
        /// <param name="sctNode">Node to collect from</param>
        /// <param name="materials">resulting list of materials</param>
        /// <param name="nodes">resulting list of nodes (with material)</param>
        private void GetSceneNodeMaterials(ISceneNode sctNode, List<IMaterial> materials, List<ISceneNode> nodes, bool onlyNodesWithMaterials)
        {
            // A null child ends that branch, so the recursion never has to check children before
            // descending.
            if(sctNode == null)
                return;

            // When onlyNodesWithMaterials is false, every node is collected; materials are still
            // collected only from nodes that have one.
            if (sctNode.Material != null || !onlyNodesWithMaterials)
            {                
                // The same material instance can be added more than once if several nodes share
                // it; the list is not deduplicated.
                if (sctNode.Material != null)
                    materials.Add(sctNode.Material);
                nodes.Add(sctNode);
            }

            // The traversal is depth first and pre-order: a parent lands in the lists before any
            // of its children.
            for (int i = 0; i < sctNode.ChildCount; i++)
                GetSceneNodeMaterials(sctNode.GetChild(i), materials, nodes, onlyNodesWithMaterials);
        }

        /// <summary>
        /// recursive internal removing from a scene node
        /// </summary>
        /// <param name="sctNode">Node to collect from</param>
        private void ClearSceneNodeInternal(ISceneNode sctNode)
        {
            // This runs only on cloned nodes, so clearing the flags never touches the live scene.
            if (sctNode == null)
                return;
            // The flags are reset on the whole subtree, so the exported copy carries neither the
            // internal marker nor the selection state.
            sctNode.IsInternal = false;
            sctNode.Selected = false;
            for (int i = 0; i < sctNode.ChildCount; i++)
                ClearSceneNodeInternal(sctNode.GetChild(i));
        }

        /// <summary>
        /// Handler for a menu entry selection of a 3D export filter. Handles a direct export.
        /// </summary>
        /// <param name="sender">the Export3DMenuEntry selected</param>
        /// <param name="activeView">the current view</param>
        private void OnMenuEntryClick(Export3DMenuEntry sender, IView activeView)
        {
            // Only 3D views are handled; clicks in any other view return without showing a dialog.
            if (!(activeView.ViewMap is ViewMap3D))
                return;

            ViewMap3D viewMap = activeView.ViewMap as ViewMap3D;
            // The selection flag only tells the options dialog whether "selected only" is
            // meaningful; it does not filter anything by itself.
            bool    hasSelection = false;

            if (viewMap != null)
            {
                foreach (ISceneNode node in viewMap.SceneGraph.Objects)
                {
                    // Internal nodes do not count as a user selection, so a scene whose only
                    // selected nodes are internal reports no selection.
                    if(!node.IsInternal && node.Selected)
                    {
                        hasSelection = true;
                        break;
                    }
                }
            }
            //3D Support is ensured by construction of the menu entries
            IWriter writer = sender.Writer;
            FileTypeDescription desc = sender.Description;
            // The file dialog is set up with this entry's writer and file type, so the chosen path
            // matches the format of the clicked entry.
            string chosenFile;
            using (CySaveFileDialog dlg = new CySaveFileDialog(CyFileType.Model3D, writer, desc))
            {
                if (dlg.ShowDialog() != DialogResult.OK)
                    return;
                chosenFile = dlg.ChosenFile;
            }
            Export3DOptions exportDlg = new Export3DOptions();
            // Stored defaults are loaded before the dialog-specific values below are set, so those
            // values are not replaced by the defaults.
            exportDlg.ReadDefaults(new CyDialogDefaultsEventArgs(exportDlg, false));
            exportDlg.FileName = chosenFile;
            exportDlg.For3DView = true;
            exportDlg.Description = sender.Description;
            exportDlg.Writer = sender.Writer;
            exportDlg.HasSelection = hasSelection;
            // The logical name is the chosen file name without its extension; for
            // "C:\out\part.obj" it is "part". It later becomes the root node's name.
            exportDlg.LogicalName = Path.GetFileNameWithoutExtension(chosenFile);
            if (exportDlg.ShowDialog() != DialogResult.OK)
            {
                exportDlg.Dispose();
                return;
            }

            //opening was ok, now do the work
            try
            {
                // Nodes are cloned into this list, so later welding and disposal act only on
                // copies and never on the open scene.
                SceneNodeList exportNodes = new SceneNodeList();
                // This is assigned only after at least one clone exists, so the finally block
                // disposes it only when there is something to dispose.
                ISceneNode rootNode = null;
                try
                {
                    if (viewMap != null)
                    {
                        foreach (ISceneNode node in viewMap.SceneGraph.Objects)
                        {
                            //cameras may not end up in export
                            if (node is ICameraNode)
                                continue;

                            //item should be exported
                            if(node.IsInternal && (((node is ILightNode) && !exportDlg.ExportLights) || 
                                                    !exportDlg.ExportInternals))
                            {
                                continue;
                            }

                            // With "selected only" chosen, unselected nodes are skipped. This
                            // check comes after the internal check, so a selected internal node
                            // still needs ExportInternals.
                            if (exportDlg.ExportSelected && !node.Selected)
                                continue;

                            // Transforms are baked into the clone's geometry before export, so the
                            // file holds world-space geometry without relying on node transforms.
                            ISceneNode clonedNode = node.Clone(false, false);
                            clonedNode.ApplyTransformToGeometry();
                            ClearSceneNodeInternal(clonedNode);
                            exportNodes.Add(clonedNode);
                        }
                        // When every node is filtered out, the method returns without writing a
                        // file and without showing the failure message.
                        if (exportNodes.Count <= 0)
                            return; //nothing to export

                        // Several top-level nodes are grouped under a new group node, so the
                        // writer always receives a single root.
                        if (exportNodes.Count > 1)
                        {
                            rootNode = SceneManager.CreateGroupNode();
                            foreach (ISceneNode childNode in exportNodes)
                                rootNode.AddChild(childNode);
                        }
                        else
                        {
                            // A lone node is descended through chains of single children without
                            // geometry of their own, so for A → B → C (A and B each with one child
                            // and nothing to draw) the root becomes C. A and B then leave the
                            // exported tree but are still released below through the list.
                            rootNode = exportNodes[0];
                            while (rootNode.ChildCount == 1 && !rootNode.Drawable)
                                rootNode = rootNode.GetChild(0);
                        }
                        // The root is renamed after the file, which may be the group node or the
                        // deepest single child.
                        rootNode.Name = exportDlg.LogicalName;
                         
                        // Materials are welded before geometry; this follows the order of the two
                        // dialog options.
                        if(exportDlg.CombineMaterials)
                            rootNode.WeldMaterials();
                        if(exportDlg.CombineObjects)
                            rootNode.WeldGeometry();
                        //now fire things up
                        bool esStatus = false;
                        // The writer was checked to be an ISceneNodeWriter when the entry was
                        // built. If the cast still fails, esStatus stays false and the failure
                        // message is shown.
                        ISceneNodeWriter sceneNodeWriter = exportDlg.Writer as ISceneNodeWriter;
                        if (sceneNodeWriter != null)
                            esStatus = sceneNodeWriter.Write(rootNode, exportDlg.FileName);
                        // A false return is turned into an exception, so write failures reach the
                        // same message box as thrown errors.
                        if (!esStatus)
                            throw new Exception();
                    }
                }
                finally
                {
                    // The finally block runs before the catch below, so the cloned tree is
                    // released even when writing fails, and before the message box appears.
                    if (rootNode != null && exportNodes.Count > 1)
                        SceneManager.DisposeSceneNode(rootNode);
                    else
                        foreach (ISceneNode exportedNode in exportNodes)
                            SceneManager.DisposeSceneNode(exportedNode);
                    exportDlg.Dispose();
                }
            }
            catch
            {
                // Every failure, including errors while cloning or welding, shows the same generic
                // message and nothing more specific.
                MessageBox.Show(ResourceHelper.GetString("strExportErrorFailure"),
                                ResourceHelper.GetString("strExportErrorTitle"),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation);
            }
        }
    }
}
