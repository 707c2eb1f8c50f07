using System;
using System.Collections.Generic;
using System.IO;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.V2D;
using static Torvolio.CyCore.ViewMan2D;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using Application=System.Windows.Forms.Application;
using MessageBox=System.Windows.Forms.MessageBox;
using MessageBoxButtons=System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon=System.Windows.Forms.MessageBoxIcon;

namespace Torvolio.PlugIns.Converter
{
    /// <summary>
    /// A class that can ceate and delete replacement chunks
    /// </summary>
    public class ReplacementHandler
    {
        /// <summary>
        /// Determines the mode of the replacement handler
        /// </summary>
        public enum WorkingMode
        {
            /// <summary>
            /// The mode that creates replacement symbols
            /// </summary>
            Create,

            /// <summary>
            /// The mode that removes existing replacement symbols
            /// </summary>
            Remove
        }

        /// <summary>
        /// Symbols are always built from the unscaled 2D view of the mesh.
        /// </summary>
        private const Representation2D replacementRepresentation = Representation2D.UnScaled;
        private readonly WorkingMode workingMode;
        private bool includeSubfolders;
        private string folder = string.Empty;
        private string file = string.Empty;
        /// <summary>
        /// Single-file mode is the default until the dialog or caller sets a folder.
        /// </summary>
        private bool singleFile = true;
        private bool overwriteExistingChunks;

        /// <summary>
        /// Directly following constructor
        /// </summary>
        /// <param name="workingMode">Determines the working state of the handler. Use <see cref="WorkingMode.Create"/> to add new replacement symbols
        ///                           and <see cref="WorkingMode.Remove"/> to remove existing replacement symbols.
        /// </param>
        public ReplacementHandler(WorkingMode workingMode)
        {
            this.workingMode = workingMode;
        }

        /// <summary>
        /// Gets the work mode of this instance of <see cref="ReplacementHandler"/>
        /// </summary>
        public WorkingMode Mode
        {
            get { return workingMode; }
        }

        /// <summary>
        /// Determines whether only a single file or a whole folder tree will be changed by this instance
        /// </summary>
        public bool SingleFile
        {
            get { return singleFile; }
            set { singleFile = value; }
        }

        /// <summary>
        /// The CYG file that will be processed. This only takes effect if <see cref="SingleFile"/> is true.
        /// </summary>
        public string File
        {
            get { return file; }
            set { file = value; }
        }

        /// <summary>
        /// The root outer folder to process. This only takes effect if <see cref="SingleFile"/> is false.
        /// </summary>
        public string Folder
        {
            get { return folder; }
            set { folder = value; }
        }

        /// <summary>
        /// Determines whether subfolders will be processed, too. This only takes effect if <see cref="SingleFile"/> is false.
        /// </summary>
        public bool IncludeSubfolders
        {
            get { return includeSubfolders; }
            set { includeSubfolders = value; }
        }

        /// <summary>
        /// If true existing replacement symbols will be updated, otherwise they are skipped.
        /// This only takes effect when <see cref="Mode"/> is set to <see cref="WorkingMode.Create"/>.
        /// </summary>
        public bool OverwriteExistingChunks
        {
            get { return overwriteExistingChunks; }
            set { overwriteExistingChunks = value; }
        }

        /// <summary>
        /// Creates or deletes replacement chunks according to the properties of this instance.
        /// </summary>
        public void HandleReplacementChunks()
        {
            // Without a registry, loader or writer for scene files the method returns quietly,
            // before any progress dialog is shown.
            var reg = IOManager.IORegistry[CyFileType.Mesh];
            // ReSharper disable PossibleNullReferenceException
            if (reg == null)
                return;
            var loader = reg.FindLoaderByExtension(".cyg") as ISceneNodeLoader;
            var writer = reg.FindWriterByExtension(".cyg") as ISceneNodeWriter;
            // ReSharper restore PossibleNullReferenceException
            if (loader == null || writer == null)
                return;
            // The progress window is shown and DoEvents runs so that it paints before the blocking
            // file search begins.
            var progr = new CyProgressDialog {Text = ResourceHelper.GetString("strReplacement")};
            progr.OverallText = ResourceHelper.GetString("strReplacementInitializing");
            progr.ShowBothBars = false;
            progr.Show(Torvolio.CyCore.Application.MDIWindow);
            Application.DoEvents();

            try
            {
                var targetFiles = new List<string>();
                if (singleFile)
                {
                    // ReSharper disable PossibleNullReferenceException
                    if (PathListItem.IsRelativePath(file))
                        file = reg.DefaultPaths.GetAbsolutePath(file);
                    // A single file that does not exist gives an empty list, which leads to the
                    // same "nothing found" message as an empty folder.
                    if (System.IO.File.Exists(file))
                        targetFiles.Add(file);
                    // ReSharper restore PossibleNullReferenceException
                }
                else
                    PopulateFilesInFolder(targetFiles, folder, includeSubfolders);
                if (targetFiles.Count == 0)
                {
                    MessageBox.Show(ResourceHelper.GetString("msgNoObjectsFound"), ResourceHelper.GetString("strReplacement"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }
                // Example: with 3 files the status reads 1 of 3, 2 of 3, 3 of 3 and the bar goes
                // to 3.
                progr.OverallMaximum = targetFiles.Count;
                for (var i = 0; i < targetFiles.Count; i++)
                {
                    progr.OverallText = string.Format(ResourceHelper.GetString("strReplacementStatus"), i + 1, targetFiles.Count);
                    progr.OverallValue = i + 1;
                    ProcessFile(loader, writer, targetFiles[i]);
                }
            }
            catch (ProgressAbortException) // just return without writing files
            {
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
            finally
            {
                progr.Close();
            }
        }

        /// <summary>
        /// Creates or removes the replacement symbol chunk of a single file depending on the working mode.
        /// </summary>
        /// <param name="loader">Loader for the file</param>
        /// <param name="writer">Writer for the file</param>
        /// <param name="originalFile">The name of the file to process</param>
        private void ProcessFile(ISceneNodeLoader loader, ISceneNodeWriter writer, string originalFile)
        {
            // A file that has gone since the list was built is skipped.
            if (loader == null || writer == null || !System.IO.File.Exists(originalFile))
                return;
            try
            {
                var node = loader.Load(originalFile);
                // A node with no non-visual chunk list cannot carry a symbol, so the file is not
                // rewritten.
                if (node == null || node.NonVisualChunks == null)
                    return;
                switch (workingMode)
                {
                    case WorkingMode.Create:
                        // skip nodes that already have a symbol chunk
                        // unless they should be overwritten
                        // ReSharper disable PossibleNullReferenceException
                        if (!overwriteExistingChunks && node.NonVisualChunks.ContainsChunk(TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL))
                            return;
                        // ReSharper restore PossibleNullReferenceException
                        Vector3 minimum = node.GetWorldPosition();
                        var nodeObject = new V2DMeshObject(node, minimum, Matrix4.identityMatrix, LineProperties.Default,
                                                           V2DObjectBehaviorFlags.Selectable | V2DObjectBehaviorFlags.Movable,
                                                           replacementRepresentation);
                        nodeObject.Transform(Matrix4.Translation(-minimum));
                        var lines = new V2DMultiLines(nodeObject.MeshLines, nodeObject.LineProps,
                                                      V2DObjectBehaviorFlags.All);
                        var objList = new V2DObjectList(1);
                        objList.Add(lines);
                        var symbol = new PersistentSymbol(objList, null);
                        var chunk = SymbolWriter.CreateSymbolChunk(symbol);
                        // Any existing symbol is removed before the new one is added, so a file
                        // keeps at most one symbol chunk when it is overwritten.
                        node.NonVisualChunks.RemoveChunk(TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL);
                        node.NonVisualChunks.Add(chunk);
                        break;
                    case WorkingMode.Remove:
                        node.NonVisualChunks.RemoveChunk(TorvolioChunkIDs.CYG_CHUNK_ID_SYMBOL);
                        break;
                }
                // The file is overwritten in place.
                writer.Write(node, originalFile);
                // After an exception the node is not disposed here, because the catch below only
                // logs.
                SceneManager.DisposeSceneNode(node);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Fills the passed list with all cyg files in the folder.
        /// </summary>
        /// <param name="fileTargetList">Target <see cref="List{T}"/> to add files to</param>
        /// <param name="root">The root folder from which to begin to search</param>
        /// <param name="includeSubfolders">Whether subfolders are searched, too</param>
        private static void PopulateFilesInFolder(List<string> fileTargetList, string root, bool includeSubfolders)
        {
            if (!Directory.Exists(root))
                return;
            // Subfolders are searched before the current folder's own files, so deeper files
            // appear first in the list.
            if (includeSubfolders)
            {
                string[] folders = Directory.GetDirectories(root);
                foreach (var folder in folders)
                {
                    PopulateFilesInFolder(fileTargetList, folder, true);
                }
            }
            // The search pattern is limited to one folder level; recursion comes only from the
            // loop above.
            string[] files = Directory.GetFiles(root, "*.cyg");
            fileTargetList.AddRange(files);
        }
    }
}
