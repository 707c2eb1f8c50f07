/*
 * Hosts an embedded Chromium browser where the user finds and downloads a 3D model, then loads it
 * into a preview, reports its size statistics and saves it as a .cyg file for insertion.
 * InitializeBrowser wires the browser, the download handler and the list of save folders. A
 * finished download flows through OnDownloadHandlerDownloadProgress, which unpacks .zip or .rar
 * archives, picks a model file and a scene loader, and either loads synchronously or starts an
 * asynchronous loader. The loader's status ticks drive the progress bar. Once the loader stops
 * running, OnObjectLoaded switches to the preview tab, builds the scene through CreateNewScene and
 * starts a 100 ms timer that waits for the preview's RenderFinished. The fields file, objTmp,
 * _suppressEvents, _updatingDimensions and performanceCheck tie these handlers together, and the
 * dialog bounds and saved links persist in Converter.Web3DSettings.
 */
using System;
using System.IO;
using System.Drawing;
using System.Linq;
using System.Linq.Expressions;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections;
using System.Collections.Generic;
using SevenZipExtractor;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Geometry;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Threading;
using Torvolio.PrilaZo.IO;
using Torvolio.CyMath;
using Torvolio.Preview;
using Browser;
using CefSharp;
using CefSharp.WinForms;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.Converter.Online3DObjects
{
    /// <summary>
    /// Callers call InitializeBrowser after construction. After the dialog closes, they read Insert
    /// and SavePath to learn whether the object was saved and where.
    /// </summary>
    public class Object3DWebDialog : Form
    {
        /// <summary>
        /// Raised with a null sender once the asynchronous loader has finished, before the scene is
        /// built.
        /// </summary>
        internal EventHandler LoadCompleted;
        /// <summary>
        /// Raised with a null sender by the first preview RenderFinished handled while _loading is
        /// set.
        /// </summary>
        internal EventHandler RenderCompleted;
        /// <summary>
        /// Raised on every 100 ms tick of the render wait timer, between OnObjectLoaded and the
        /// first RenderFinished that ends the wait.
        /// </summary>
        internal EventHandler TickElapsed;

        /// <summary>
        /// The chosen loader seen as AsyncIoBase, kept so the OnLoaderStatusTick subscription can
        /// be removed; non-null only while an asynchronous load is pending.
        /// </summary>
        AsyncIoBase loaderThread;
        /// <summary>
        /// Work handle returned by AsyncLoad; its BaseThread holds the loaded data, and it is what
        /// the Cancel button aborts.
        /// </summary>
        AsyncIoSink loader;

        /// <summary>
        /// Set when a completed download is first handled and cleared by BeforeDownload, so
        /// repeated progress events for one finished item are processed only once.
        /// </summary>
        bool download;

        /// <summary>
        /// Go-button images: the valid one is shown for a well-formed absolute URL and while the
        /// page is idle, the invalid one otherwise or while a page is loading.
        /// </summary>
        Bitmap _imgValid;
        Bitmap _imgInvalid;

        /// <summary>
        /// Re-entrancy guard for the three size editors: setting one editor's value from another
        /// editor's handler raises that editor's event, which must not recalculate again.
        /// </summary>
        bool _updatingDimensions;

        /// <summary>
        /// World extents of the current object, recorded after each load.
        /// </summary>
        Vector3 _extends;
        /// <summary>
        /// Path of the downloaded file; for archives it becomes the extraction folder and then the
        /// chosen model file inside it.
        /// </summary>
        string objTmp;
        /// <summary>
        /// While set, the path combo and file name handlers ignore changes made by code, such as
        /// filling the combo or selecting an index programmatically.
        /// </summary>
        bool _suppressEvents;
        /// <summary>
        /// Full target .cyg path, rebuilt from the selected folder plus the name box and returned
        /// by SavePath.
        /// </summary>
        string file;

        DownloadHandler _downloadHandler;


        /// <summary>
        /// Performance state: 0 for 250000 faces or fewer, 1 after a heavier object is graded, and
        /// 2 once the user clicks Insert on such an object, which makes closing ask for
        /// confirmation.
        /// </summary>
        int performanceCheck = 0;
        /// <summary>
        /// Set by OnObjectLoaded and cleared by the first RenderFinished handled afterwards, so
        /// only that first render completes the load.
        /// </summary>
        bool _loading;

        ISceneNode scene;
        /// <summary>
        /// A WinForms timer, so its ticks run on the UI thread.
        /// </summary>
        private readonly Timer _renderFinishedCheckDelay = new Timer();

        public Object3DWebDialog()
        {
            // CefSharp can be initialized only once per process, so a second dialog reuses the
            // existing setup; it must happen before InitializeComponent creates the
            // ChromiumWebBrowser.
            if (!Cef.IsInitialized)
            {
                Cef.Initialize(new CefSettings());
            }

            InitializeComponent();
        }



        /// <summary>
        /// Write-only. A value of false is ignored, so this property can request an abort of the
        /// preview's rendering but never clear one.
        /// </summary>
        public bool AbortRendering
        {
            set
            {
                if (value)
                {
                    this.TorvolioPreview.AbortRendering = true;
                }
            }
        }

        /// <summary>
        /// Meaningful once a load or a save has set file.
        /// </summary>
        internal string SavePath
        {
            get { return this.file; }
        }

        /// <summary>
        /// Set true only when the object is saved through the Insert button, just before the dialog
        /// closes.
        /// </summary>
        internal bool Insert { get; set; }

        /// <summary>
        /// Call once after construction. Wires the browser, download and save-location events,
        /// starts loading url, and returns false after closing the form if any step throws.
        /// </summary>
        internal bool InitializeBrowser(string url)
        {
            this.txtUrl.KeyDown += this.OnTxtUrlKeyDown;
            // Falls back to the resource bitmap when the designer gave btnGo no bitmap image.
            _imgValid = (btnGo.Image as Bitmap) ?? (ResourceHelper.LoadBitmap("imgValidUrl"));
            _imgInvalid = ResourceHelper.LoadBitmap("imgInvalidUrl");

            try
            {
                this.browser.IsBrowserInitializedChanged += this.OnIsBrowserInitializedChanged;
                this.browser.LoadingStateChanged += this.OnLoadingStateChanged;
                this.browser.ConsoleMessage += OnBrowserConsoleMessage;
                this.browser.StatusMessage += OnBrowserStatusMessage;
                this.browser.TitleChanged += OnBrowserTitleChanged;
                this.browser.AddressChanged += OnBrowserAddressChanged;

                var version = String.Format("Chromium: {0}, CEF: {1}, CefSharp: {2}",
                        Cef.ChromiumVersion,
                        Cef.CefVersion,
                        Cef.CefSharpVersion);

                var environment = Environment.Is64BitProcess ? "x64" : "x86";
                var bitness = String.Format("Environment: {0}", environment); 

                this.lblLoading.Visible = true;
                this.LoadUrl(url);

                // The download handler reports progress to pbDownload and raises BeforeDownload
                // and DownloadProgress, which feed the load pipeline below.
                this._downloadHandler = new DownloadHandler(pbDownload);
                browser.DownloadHandler = _downloadHandler;
                browser.LifeSpanHandler = new PopupLifeSpanHandler();

                this._downloadHandler.DownloadProgress += this.OnDownloadHandlerDownloadProgress;
                this._downloadHandler.BeforeDownload += this.OnDownloadHandlerBeforeDownload;
                // RenderFinished from the preview ends the render wait that OnObjectLoaded starts.
                this.TorvolioPreview.RenderFinished += this.renderFinishedCheckDelay_Tick;
                this.txtFilename.TextChanged += this.TextBoxObjName_TextChanged;
                // Suppression stays on while the combo is filled, so selecting indexes here does
                // not run Path_indexchanged.
                this._suppressEvents = true;

                // Keeps each configured object folder that exists and is not read-only, resolving
                // relative entries against the configuration default paths; duplicates are added
                // once, and the user's own folder is preselected.
                foreach (PathListItem p in Application.Settings.Path.ObjectPaths)
                {
                    string path;
                    if (PathListItem.IsRelativePath(p.Path))
                    {
                        path = IOManager.IORegistry[CyFileType.Configuration].DefaultPaths.GetAbsolutePath(p.Path);
                    }
                    else
                    {
                        path = p.Path;
                    }
                    DirectoryInfo d = new DirectoryInfo(path);

                    if (!Directory.Exists(d.FullName)) continue;
                    if (d.Attributes.HasFlag(FileAttributes.ReadOnly)) continue;

                    if (!cboPaths.Items.Contains(d.FullName))
                    {
                        cboPaths.Items.Add(d.FullName);
                    }
                    if (d.FullName == Application.Settings.Path.ObjectPaths.GetUserPath())
                    {
                        cboPaths.SelectedIndex = cboPaths.Items.Count-1;
                    }
                }

                // If the user folder was not among them, the first listed folder is selected.
                if (cboPaths.Items.Count > 0 && cboPaths.SelectedIndex < 0)
                {
                    cboPaths.SelectedIndex = 0;
                }
                // This entry always stays last. Path_indexchanged opens a folder dialog when it is
                // chosen, and newly chosen folders are inserted before it.
                cboPaths.Items.Add(ResourceHelper.GetString("strSelectDirectory"));
                
                this.txtUrl.Focus();
                // Each saved link becomes a bookmark menu item whose tooltip carries the URL that
                // OnTsBtnBookMarks_Click loads.
                foreach (var l in Converter.Web3DSettings.SavedLinks)
                {
                    ToolStripMenuItem m = new ToolStripMenuItem(l.UserName);
                    m.ToolTipText = l.Path;
                    tsBtnMenu.DropDownItems.Add(m);
                }

                this._suppressEvents = false;
            }
            catch
            {
                // Any failure while wiring closes the form and tells the caller not to show it.
                Close();
                return false;
            }
            return true;
        }

        /// <summary>
        /// Rebuilds the target path from the selected folder and the typed name; e.g. folder
        /// C:\Objects and name chair give C:\Objects\chair.cyg.
        /// </summary>
        void TextBoxObjName_TextChanged(object sender, EventArgs e)
        {
            if (this._suppressEvents) return;
            this.file = Path.Combine(cboPaths.SelectedItem.ToString(), txtFilename.Text) + ".cyg";
        }

        /// <summary>
        /// Attached to the timer only while a render wait runs; forwards each tick as TickElapsed.
        /// </summary>
        private void renderFinishedCheckDelay_TickChild(object sender, EventArgs e)
        {
            if (TickElapsed != null) TickElapsed(this, null);
        }

        /// <summary>
        /// Handles the preview's RenderFinished and is ignored unless a load is waiting. The first
        /// render after a load raises RenderCompleted, shows the whole object and detaches the face
        /// validation handlers. Whenever a load was waiting, the timer is then stopped and its tick
        /// forwarder detached, even if a step throws.
        /// </summary>
        private void renderFinishedCheckDelay_Tick(object sender, EventArgs e)
        {
            if (!this._loading) return;
            try
            {
                if (RenderCompleted != null) RenderCompleted(null, null);
                this._loading = false;
                this.TorvolioPreview.ShowAll();
                this.untextureValidObject(this.scene);
            }
            finally
            {
                this._renderFinishedCheckDelay.Stop();
                this._renderFinishedCheckDelay.Tick -= this.renderFinishedCheckDelay_TickChild;
            }
        }

        /// <summary>
        /// Starts navigation, then sets the popup checkbox from every saved link whose path is a
        /// case-insensitive prefix of the browser address; with several matches the last one wins.
        /// Setting the box also runs XtraPopups_CheckedChanged, which writes the value back to the
        /// matching links.
        /// </summary>
        private void LoadUrl(string url)
        {
            this.browser.Load(url);
            foreach (var l in Converter.Web3DSettings.SavedLinks)
            {
                if (browser.Address.ToLower().StartsWith(l.Path.ToLower()))
                {
                    this.chkPopups.Checked = l.AllowPopups;
                }
            }
        }

        /// <summary>
        /// Walks the node tree depth first. Faces are summed from every display list. A material is
        /// counted the first time IndexOf misses it, and its base texture and normal map are
        /// counted only when that material is new and the texture is unseen. nodeCount grows by one
        /// per child slot, root excluded and null slots included; e.g. a root with two children
        /// that each have one child gives 4.
        /// </summary>
        private void CheckNodeCount(ISceneNode child, ref int faceCount, ref int texCount, ref int matCount, ref int nodeCount, IMaterialList mats, ITextureList texs)
        {
            IDisplayList dl = child.DisplayList;
            if (dl != null) {
                faceCount += dl.FaceCount;
                if (mats.IndexOf(dl.Material) < 0) {
                    matCount++;
                    mats.Add(dl.Material);

                    if (dl.Material.BaseTexture != null && texs.IndexOf(dl.Material.BaseTexture) < 0) {
                        texCount++;
                        texs.Add(dl.Material.BaseTexture);
                    }

                    if (dl.Material.NormalMap != null && texs.IndexOf(dl.Material.NormalMap) < 0) {
                        texCount++;
                        texs.Add(dl.Material.NormalMap);
                    }
                }
            }
            for (int i = 0; i < child.ChildCount; i++) { 
                nodeCount++;
                if (child.GetChild(i) != null) CheckNodeCount(child.GetChild(i), ref faceCount, ref texCount, ref matCount, ref nodeCount, mats, texs);
            }
        }

        /// <summary>
        /// Counts the tree with fresh lists, writes the four counts to the statistics labels and
        /// grades the face count: up to 20000 is green, 20001 to 250000 is yellow, and above 250000
        /// is red, with performanceCheck set to 1.
        /// </summary>
        private void CheckObjectPerformance(SceneNode child)
        {
            int polygons = 0;
            int texes = 0;
            int mats = 0;
            int subs = 0;

            IMaterialList matsList = new MaterialList();
            ITextureList textList = new TextureList();

            CheckNodeCount(child, ref polygons, ref subs, ref mats, ref texes, matsList, textList);

            this.lblAreasValue.Text = polygons.ToString();
            this.lblMaterialsValue.Text = mats.ToString();
            this.lblSubObjectsValue.Text = texes.ToString(); 
            this.lblTexturesValue.Text = subs.ToString();

            // Reset first so that a lighter object loaded later clears an earlier red grade.
            this.performanceCheck = 0;

            // Image indexes 0, 1 and 2 are the green, yellow and red entries keyed in
            // InitializeComponent.
            if (polygons > 20000 && polygons <= 250000)
            {
                this.pbObjSizeWarning.Image = this.imgListWarnings.Images[1];
                this.lblAreasValue.ForeColor = Color.Goldenrod;
                this.lblPerformance.Text = ResourceHelper.GetString("strLowPerformance");
            }
            else if (polygons > 250000)
            {
                this.pbObjSizeWarning.Image = this.imgListWarnings.Images[2];
                this.lblAreasValue.ForeColor = Color.Red;
                this.lblPerformance.Text = ResourceHelper.GetString("strBadPerformance");
                this.performanceCheck = 1;
            }
            else
            {
                this.pbObjSizeWarning.Image = this.imgListWarnings.Images[0];
                this.lblAreasValue.ForeColor = Color.Green;
                this.lblPerformance.Text = ResourceHelper.GetString("strGoodPerformance");
            }
        }

        /// <summary>
        /// Enter navigates to the typed text, first applying the popup checkbox to the popup
        /// handler so the new page gets the current setting.
        /// </summary>
        void OnTxtUrlKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                if ((browser.LifeSpanHandler as PopupLifeSpanHandler) != null) {
                    (browser.LifeSpanHandler as PopupLifeSpanHandler).AllowPopups = chkPopups.Checked;
                }
                this.browser.Load(this.txtUrl.Text);
            }
        }

        /// <summary>
        /// Only switches the button image; navigation itself does not require a well-formed URL.
        /// </summary>
        void OnTxtUrlTextChanged(object sender, EventArgs e)
        {
            if (Uri.IsWellFormedUriString(this.txtUrl.Text, UriKind.Absolute))
            {
                this.btnGo.Image = this._imgValid;
            }
            else
            {
                this.btnGo.Image = this._imgInvalid;
            }
        }

        /// <summary>
        /// Runs as a new download starts, possibly off the UI thread. It re-arms the one-time
        /// completion handling and shows the progress panel; errors are ignored.
        /// </summary>
        void OnDownloadHandlerBeforeDownload(object sender, EventArgs e)
        {
            this.download = false;
            try
            {
                this.InvokeOnUiThreadIfRequired(() => this.pnlProgress.Visible = true);
                _downloadHandler.IsRunning = true;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Processes the first progress event whose DownloadItem is complete. It resolves the file
        /// to load, unpacking archives, and chooses a scene loader. It then either loads
        /// synchronously into the preview or starts an asynchronous load whose ticks go to
        /// OnLoaderStatusTick. Any unexpected exception hides the progress panel and shows the
        /// no-3D-object status.
        /// </summary>
        void OnDownloadHandlerDownloadProgress(object sender, EventArgs e)
        {
            if (this.download) { return; }
            try
            {
                DownloadItem download = sender as DownloadItem;
                if (download != null && download.IsComplete) {
                    // The flag is set before any work, so a later progress event for the same item
                    // returns at the top.
                    this.download = true;
                    _downloadHandler.IsRunning = false;
                    ISceneNodeLoader loader = null;

                    string extension = Path.GetExtension(this._downloadHandler.TargetPath);
                    this.objTmp = _downloadHandler.TargetPath;
                    
                    // A missing or empty file ends handling silently; download stays set, so only
                    // a new BeforeDownload re-arms it.
                    if (!File.Exists((string)this.objTmp))
                    {
                        return;
                    }

                    FileInfo fileInfo = new FileInfo((string)this.objTmp);
                    if (fileInfo.Length == 0L)
                    {
                        return;
                    }

                    // Archives are unpacked to a folder beside them named after the archive, e.g.
                    // D:\dl\chair.zip to D:\dl\chair, and a model file is picked from its
                    // contents.
                    if (Path.GetExtension(this.objTmp).Equals(".zip", StringComparison.OrdinalIgnoreCase)
                        || Path.GetExtension(this.objTmp).Equals(".rar", StringComparison.OrdinalIgnoreCase))
                    {
                        this.objTmp = Path.Combine(Path.GetDirectoryName(_downloadHandler.TargetPath) ?? string.Empty, Path.GetFileNameWithoutExtension(this.objTmp) ?? string.Empty);
                        string extractedDir = Path.Combine(Path.GetDirectoryName(_downloadHandler.TargetPath), Path.GetFileNameWithoutExtension(_downloadHandler.TargetPath));

                        // The 7-Zip native library is expected in the System folder under the
                        // executable's directory.
                        string pathTo7z = Path.Combine(Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), @"System\7z.dll");
                        using (ArchiveFile archiveFile = new ArchiveFile(_downloadHandler.TargetPath, pathTo7z))
                        {

                        // The trailing separator makes the prefix test exact: a sibling folder
                        // such as D:\dl\chair2 would otherwise pass for the root D:\dl\chair.
                        string extractedRoot = Path.GetFullPath(extractedDir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;

                        for (var i = 0; i < archiveFile.Entries.Count; i++) {
                            Entry entry = archiveFile.Entries[i];
                            // Entries whose resolved path lands outside the extraction root,
                            // through '..' segments or an absolute name, are skipped, so nothing
                            // is written outside that folder.
                            string entryPath = Path.GetFullPath(Path.Combine(extractedDir, entry.FileName));
                            if (!entryPath.StartsWith(extractedRoot, StringComparison.OrdinalIgnoreCase))
                            {
                                continue;
                            }
                            entry.Extract(entryPath, true);
                        }
                        }
                        
                        // Maps each extension to the first file found with it that some
                        // asynchronous-capable loader supports.
                        ArrayList filePaths = new ArrayList();
                        FileHandler.SubDirsAllFiles(filePaths, "*.*", this.objTmp);
                        Dictionary<string, string> files = new Dictionary<string, string>();
                        foreach (string filePath in filePaths)
                        {
                            extension = Path.GetExtension(filePath);
                            foreach (ILoader loader1 in IOManager.IORegistry[CyFileType.Configuration].Loaders)
                            {
                                CyVisu.Public.ISceneNodeLoader sceneNodeLoader = loader1 as CyVisu.Public.ISceneNodeLoader;
                                if (sceneNodeLoader.SupportedFileTypes.IncludesExtension(extension) && sceneNodeLoader.AsynchronousSupport)
                                {
                                    if (!files.ContainsKey(extension))
                                    {
                                        files.Add(extension, filePath);
                                    }
                                }
                            }
                        }


                        // The preference order is .dae, .fbx, .3ds, .skp, .obj, then the first map
                        // entry. An empty map makes First throw, which the outer catch reports as
                        // no 3D object.
                        string possible3dFile;
                        if (files.TryGetValue(".dae", out possible3dFile))
                        {
                            this.objTmp = possible3dFile;
                            extension = ".dae";
                        }
                        else if (files.TryGetValue(".fbx", out possible3dFile))
                        {
                            this.objTmp = possible3dFile;
                            extension = ".fbx";
                        }
                        else if (files.TryGetValue(".3ds", out possible3dFile))
                        {
                            this.objTmp = possible3dFile;
                            extension = ".3ds";
                        }
                        else if (files.TryGetValue(".skp", out possible3dFile))
                        {
                            this.objTmp = possible3dFile;
                            extension = ".skp";
                        }
                        else if (files.TryGetValue(".obj", out possible3dFile))
                        {
                            this.objTmp = possible3dFile;
                            extension = ".obj";
                        }
                        else
                        {
                            this.objTmp = files.Values.First();
                            extension = files.Keys.First();
                        }
                    }
                    else
                    {
                        // For a plain file, the first registered loader that supports the
                        // extension and can load asynchronously wins.
                        foreach (ILoader registeredLoader in IOManager.IORegistry[CyFileType.Configuration].Loaders)
                        {
                            ISceneNodeLoader aLoader = (ISceneNodeLoader)registeredLoader;
                            if (aLoader.SupportedFileTypes.IncludesExtension(extension) && aLoader.AsynchronousSupport)
                            {
                                loader = aLoader;
                                break;
                            }
                        }
                    }
                    

                    // Fallback, and the only loader search for archives: the first loader
                    // supporting the extension, even without asynchronous support.
                    if (loader == null)
                    {
                        foreach (ILoader registeredLoader in IOManager.IORegistry[CyFileType.Configuration].Loaders)
                        {
                            ISceneNodeLoader aLoader = (ISceneNodeLoader)registeredLoader;
                            if (aLoader.SupportedFileTypes.IncludesExtension(extension))
                            {
                                loader = aLoader;
                                break;
                            }
                        }
                    }

                    // With no matching loader, progress is hidden and the status reports that no
                    // 3D object was found, marshalled to the UI thread.
                    if (loader == null)
                    {
                        this.InvokeOnUiThreadIfRequired(() =>
                        {
                            pnlProgress.Visible = false;
                            lblStatusText.Text = ResourceHelper.GetString("strNo3DObject");
                        });
                        return;
                    }

                    try
                    {
                        // Synchronous loaders load here directly; the new object is last in the
                        // scene and becomes current.
                        if(!loader.AsynchronousSupport)
                        {
                            this.TorvolioPreview.Scene.AddObject(loader.Load(this.objTmp));
                            this.TorvolioPreview.CurrentObject = this.TorvolioPreview.Scene.Objects[this.TorvolioPreview.Scene.Objects.Count - 1];
                        }
                        else
                        {
                            // Asynchronous path: the status tick handler is attached before Start
                            // so every tick of this load reaches OnLoaderStatusTick.
                            AsyncIoData data = new AsyncIoData();
                            data.FileName = this.objTmp;
                            loaderThread = loader as CyVisu.Files.AsyncIoBase;
                            loaderThread.eventStatusTick += new CyUtil.Threading.StatusTickHandler(OnLoaderStatusTick);
                            this.loader = loader.AsyncLoad(data);
                            this.loader.Start();
                        }

                    }
                    catch
                    {
                        // A loader that throws reports the object as invalid.
                        MessageBox.Show(ResourceHelper.GetString("strObjectInvalid"));
                    }
                }
            }
            catch
            {
                this.InvokeOnUiThreadIfRequired(() =>
                {
                    this.pnlProgress.Visible = false;
                    this.lblStatusText.Text = ResourceHelper.GetString("strNo3DObject");
                });
            }
        }

        /// <summary>
        /// Mirrors overall progress into the progress bar unless the load was aborted, marshalling
        /// with Invoke. Once the state is no longer Running, it hands over to OnObjectLoaded on the
        /// UI thread.
        /// </summary>
        void OnLoaderStatusTick(StatusTickEventArgs statusEvent)
        {
            // BaseThread gives the loader as AsyncIoBase, whose Data carries the progress values
            // and the loaded scene.
            AsyncIoBase observedLoader = (AsyncIoBase)this.loader.BaseThread;
            
            if (!observedLoader.Data.Aborted)
            {
                progressBar.Invoke(new Action(() =>
                    {
                        progressBar.Maximum = observedLoader.Data.OverallMaximum;
                        progressBar.Value = observedLoader.Data.OverallProgress;
                    }));
            }

            // Any non-running state ends the load; OnObjectLoaded checks loaderThread, which
            // Cancel clears, before building the scene.
            if (statusEvent.State != ThreadBaseState.Running)
            {
                if (this.InvokeRequired)
                    this.Invoke(new Converter.VoidDelegate(OnObjectLoaded));
                else
                    OnObjectLoaded();
            }
        }

        /// <summary>
        /// Restores the saved bounds with width and height at least 250 and left and top at least
        /// 0; e.g. a saved width of 100 opens at 250.
        /// </summary>
        void OnFormLoad(object sender, EventArgs e)
        {
            this.Width = Converter.Web3DSettings.DialogWidth > 250 ? Converter.Web3DSettings.DialogWidth : 250;
            this.Height = Converter.Web3DSettings.DialogHeight > 250 ? Converter.Web3DSettings.DialogHeight : 250;
            this.Left = Converter.Web3DSettings.DialogLeft < 0 ? 0 : Converter.Web3DSettings.DialogLeft;
            this.Top = Converter.Web3DSettings.DialogTop < 0 ? 0 : Converter.Web3DSettings.DialogTop;
        }


        /// <summary>
        /// Asks for confirmation only in state 2 and cancels the close on No. The current bounds
        /// are written to settings in every case, even when the close is cancelled.
        /// </summary>
        void OnFormClosing(object sender, FormClosingEventArgs e)
        {
            if (performanceCheck == 2)
            {
                if (MessageBox.Show(this, ResourceHelper.GetString("msgObjectWarning"), ResourceHelper.GetString("strTitleObjectWarning"), MessageBoxButtons.YesNo) == DialogResult.No) {
                    e.Cancel = true;
                }
            }
            Converter.Web3DSettings.DialogWidth = this.Width;
            Converter.Web3DSettings.DialogHeight = this.Height;
            Converter.Web3DSettings.DialogLeft = this.Left;
            Converter.Web3DSettings.DialogTop = this.Top;
            Converter.Web3DSettings.WriteDefaults(new CyDialogDefaultsEventArgs(Converter.Web3DSettings, true));
        }

        /// <summary>
        /// When chkScale is unchecked, keeps the three sizes in the object's proportions, with
        /// depth on y, width on x and height on z. E.g. extents 2, 4, 1 and a new depth of 8 give
        /// factor 2, width 4 and height 2. Nothing is applied to the object until the scale button
        /// is clicked.
        /// </summary>
        void OnNumDepthValueChanging(object sender, EventArgs e)
        {
            // The guard stops the nested events raised by the assignments below from
            // recalculating; finally clears it even if an assignment throws.
            if (this._updatingDimensions) { return; }
            this._updatingDimensions = true;
            try
            {
                if (!this.chkScale.Checked)
                {
                    Vector3 extends = this.TorvolioPreview.CurrentObject.GetWorldExtends();
                    double d0 = this.numDepth.Value / extends.y;
                    this.numWidth.Value = extends.x * d0;
                    this.numHeight.Value = extends.z * d0;
                }
            }
            finally
            {
                this._updatingDimensions = false;
            }
        }

        /// <summary>
        /// The same proportional update driven by width, wired to ValueChanged rather than
        /// ValueChanging; e.g. extents 2, 4, 1 and width 3 give factor 1.5, depth 6 and height 1.5.
        /// </summary>
        void OnNumWidthValueChanged(object sender, EventArgs e)
        {
            if (this._updatingDimensions) { return; }
            this._updatingDimensions = true;
            try
            {
                if (!this.chkScale.Checked)
                {
                    Vector3 extends = this.TorvolioPreview.CurrentObject.GetWorldExtends();

                    double d0 = this.numWidth.Value / extends.x;
                    this.numDepth.Value = extends.y * d0;
                    this.numHeight.Value = extends.z * d0;
                }
            }
            finally
            {
                this._updatingDimensions = false;
            }
        }

        /// <summary>
        /// The same proportional update driven by height on the z axis.
        /// </summary>
        void OnNumHeightValueChanging(object sender, EventArgs e)
        {
            if (this._updatingDimensions) { return; }
            this._updatingDimensions = true;
            try
            {
                if (!this.chkScale.Checked)
                {
                    Vector3 extends = this.TorvolioPreview.CurrentObject.GetWorldExtends();
                    double d0 = this.numHeight.Value / extends.z;
                    this.numWidth.Value = extends.x * d0;
                    this.numDepth.Value = extends.y * d0;
                }
            }
            finally
            {
                this._updatingDimensions = false;
            }
        }

        void OnBtnScaleClick(object sender, EventArgs e)
        {
            this.TorvolioPreview.CurrentObject.GetWorldExtends();
            this.TorvolioPreview.CurrentObject.TransformControl.ScaleBy(this._extends.x / this.TorvolioPreview.CurrentObject.GetWorldExtends().y, this._extends.y / this.TorvolioPreview.CurrentObject.GetWorldExtends().y, this._extends.z / this.TorvolioPreview.CurrentObject.GetWorldExtends().z);
        }

        /// <summary>
        /// Focuses the browser once its state changes, marshalled to the UI thread because CefSharp
        /// may raise this event from another thread.
        /// </summary>
        void OnIsBrowserInitializedChanged(object sender, EventArgs e)
        {
            var b = ((ChromiumWebBrowser)sender);

            this.InvokeOnUiThreadIfRequired(() => b.Focus());
        }

        void OnBrowserConsoleMessage(object sender, ConsoleMessageEventArgs e)
        {
        }

        void OnBrowserStatusMessage(object sender, StatusMessageEventArgs e)
        {
        }

        /// <summary>
        /// Enables back and forward from the event, and shows the invalid image while a page loads
        /// and the valid one when it is idle.
        /// </summary>
        void OnLoadingStateChanged(object sender, LoadingStateChangedEventArgs e)
        {
            setCanGoBack(e.CanGoBack);
            setCanGoForward(e.CanGoForward);
            this.InvokeOnUiThreadIfRequired(() => btnGo.Image = e.IsLoading ? _imgInvalid : _imgValid);
        }

        void OnBrowserTitleChanged(object sender, TitleChangedEventArgs e)
        {
            this.InvokeOnUiThreadIfRequired(() => this.Text = e.Title);
        }

        /// <summary>
        /// A new address clears the status line and copies the address into the URL box, which in
        /// turn updates the Go image through OnTxtUrlTextChanged.
        /// </summary>
        void OnBrowserAddressChanged(object sender, AddressChangedEventArgs e)
        {
            this.InvokeOnUiThreadIfRequired(() => this.lblStatusText.Text = String.Empty);
            this.InvokeOnUiThreadIfRequired(() => this.txtUrl.Text = e.Address);
        }

        /// <summary>
        /// These setters marshal to the UI thread because browser events can arrive on other
        /// threads.
        /// </summary>
        private void setCanGoBack(bool b)
        {
            this.InvokeOnUiThreadIfRequired(() => stripBtnBack.Enabled = b);
        }

        private void setCanGoForward(bool b)
        {
            this.InvokeOnUiThreadIfRequired(() => stripBtnFwd.Enabled = b);
        }

        void OnBrowserLoadingStateChanged(object sender, LoadingStateChangedEventArgs e)
        {
            setCanGoBack(e.CanGoBack);
            setCanGoForward(e.CanGoForward);
        }

        /// <summary>
        /// The URL box takes the form width minus 540 pixels; e.g. a form 1200 wide gives 660.
        /// </summary>
        private void onFormSizeChange(object sender, EventArgs e)
        {
            this.txtUrl.Width = this.Width - 540;
        }

        private void stripBtnForward_Click(object sender, EventArgs e)
        {
            this.browser.Forward();
        }

        private void stripBtnBack_Click(object sender, EventArgs e)
        {
            this.browser.Back();
        }

        /// <summary>
        /// Bookmarks the typed URL unless a saved link has the same path, ignoring case. On OK the
        /// link is appended to the settings, acm is called on them, and a menu item is added.
        /// </summary>
        private void onAddLinkClick(object sender, EventArgs e)
        {
            if (System.Uri.IsWellFormedUriString(this.txtUrl.Text, UriKind.RelativeOrAbsolute))
            {
                foreach (var l in Converter.Web3DSettings.SavedLinks)
                {
                    if (String.Equals(this.txtUrl.Text, l.Path, StringComparison.OrdinalIgnoreCase))
                    {
                        return;
                    }
                }

                CyAddWebLinkDialog linkDialog = new CyAddWebLinkDialog();
                PathListItem item = new PathListItem(this.txtUrl.Text, this.txtUrl.Text, Guid.NewGuid());
                linkDialog.Initialize(item, true, true);

                if (linkDialog.ShowDialog() == DialogResult.OK)
                {
                    Converter.Web3DSettings.SavedLinks.Add(linkDialog.WebLink);
                    Converter.Web3DSettings.acm();
                    ToolStripMenuItem mi = new ToolStripMenuItem(linkDialog.WebLink.UserName);
                    mi.ToolTipText = linkDialog.WebLink.Path;
                    tsBtnMenu.DropDownItems.Add(mi);
                }
            }
        }

        /// <summary>
        /// Moves the target file into the folder chosen in the combo, keeping its file name. It is
        /// ignored while suppressed and before a load has set objTmp and file. Choosing the last
        /// entry opens a folder dialog; if that dialog is cancelled, the current folder is kept.
        /// </summary>
        private void Path_indexchanged(object sender, EventArgs e)
        {
            if (this._suppressEvents) {return;}
            if (this.objTmp == null || this.file == null) { return;}
            
            // Suppression covers the SelectedIndex change below, which would otherwise re-enter
            // this handler, since both SelectedIndexChanged and SelectedValueChanged are wired
            // here.
            this._suppressEvents = true;

            string path = Path.GetDirectoryName(this.file);

            try
            {
                if (cboPaths.SelectedIndex == cboPaths.Items.Count - 1)
                {
                    FolderBrowserDialog folderDialog = new FolderBrowserDialog();
                    folderDialog.SelectedPath = Application.Settings.Path.ObjectPaths.GetUserPath();
                    if (folderDialog.ShowDialog() == DialogResult.OK)
                    {
                        path = folderDialog.SelectedPath;
                    }
                }
                else
                {
                    path = cboPaths.SelectedItem.ToString();
                }

                this.file = Path.Combine(path, Path.GetFileName(this.file));
                // Count serves as a not-found marker. A new folder is inserted before the trailing
                // entry: with 4 items the marker is 4, the insert lands at index 3, and the
                // decrement selects it.
                int currentIndex = this.cboPaths.Items.Count;

                for (int i = 0; i < cboPaths.Items.Count; i++)
                {
                    if (cboPaths.Items[i].ToString().Equals(path, StringComparison.OrdinalIgnoreCase))
                    {
                        currentIndex = i;
                        break;
                    }
                }

                if (currentIndex == cboPaths.Items.Count)
                {
                    cboPaths.Items.Insert(cboPaths.Items.Count - 1, path);
                    currentIndex--;
                }

                cboPaths.SelectedIndex = currentIndex;
            }
            catch
            {
                // On any error the selection is left as is; finally still clears the suppression
                // flag.
                return;
            }
            finally
            {
                this._suppressEvents = false;
            }
        }

        /// <summary>
        /// Save button handler: rebuilds the target path from the combo and name box, saves through
        /// CheckPathAndFile and switches back to the browser tab.
        /// </summary>
        private void CheckPathAndFile(object sender, EventArgs e)
        {
            this.file = Path.Combine(cboPaths.SelectedItem.ToString(), txtFilename.Text) + ".cyg";
            CheckPathAndFile();

            tabCtrl3DObj.SelectedTab = tabBrowser;
        }

        /// <summary>
        /// Saves the current object to file, asking first when the file exists: Yes overwrites,
        /// Cancel aborts, and No opens a save dialog for the .cyg writer, aborting if that dialog
        /// is cancelled.
        /// </summary>
        private void CheckPathAndFile()
        {
            if (File.Exists(this.file))
            {
                DialogResult result = MessageBox.Show(String.Format(CyCore.Resources.Strings.msgOverWriteFile, Path.GetFileNameWithoutExtension(this.file), " "), CyCore.Resources.Strings.strOverWriteFileTitle, MessageBoxButtons.YesNoCancel);
                if (result == DialogResult.No)
                {
                    // The writer is looked up by a file name ending in .cyg.
                    ISceneNodeWriter writer = IOManager.IORegistry[CyFileType.Configuration].FindWriterByExtension("x.cyg") as ISceneNodeWriter;
                    CySaveFileDialog fileDialog = new CySaveFileDialog(CyFileType.Configuration, writer);
                    fileDialog.InitialFile = this.file;
                    if (fileDialog.ShowDialog() == DialogResult.OK)
                    {
                        this.file = fileDialog.ChosenFile;
                        string path = Path.GetDirectoryName(this.file);
                        // Count marks not found. A new folder goes before the trailing select
                        // entry, and Count-2 after the insert is its index; e.g. 4 items become 5
                        // and index 3 is selected.
                        int currentIndex = this.cboPaths.Items.Count; 

                        for(int i = 0; i < cboPaths.Items.Count; i++)
                        {
                            if (cboPaths.Items[i].ToString().Equals(path, StringComparison.OrdinalIgnoreCase))
                            {
                                currentIndex = i;
                                break;
                            }
                        }             

                        if(path != null && currentIndex == cboPaths.Items.Count)
                        {
                            cboPaths.Items.Insert(cboPaths.Items.Count-1, path);
                            currentIndex = cboPaths.Items.Count-2;
                        }
                        // Suppressed so the selection and name changes do not rebuild file through
                        // the change handlers.
                        this._suppressEvents = true;
                        this.cboPaths.SelectedIndex = currentIndex;
                        this.txtFilename.Text = Path.GetFileNameWithoutExtension(this.file);
                        this._suppressEvents = false;
                    }
                    else
                    {
                        return;
                    }
                }
                else if (result == DialogResult.Cancel)
                {
                    return;
                }
            }
            this.TorvolioPreview.SaveObject(this.TorvolioPreview.CurrentObject, this.file);
        }

        /// <summary>
        /// Finishes an asynchronous load on the UI thread. It raises LoadCompleted, switches to the
        /// preview tab and builds the scene. It then sets file to the selected folder plus the
        /// model's base name, fills the size editors and starts the 100 ms render wait. Errors are
        /// logged, and the progress panel is always hidden and reset.
        /// </summary>
        void OnObjectLoaded()
        {
            try
            {
                // loaderThread is null after Cancel, so a cancelled load skips the scene build.
                if (loaderThread != null)
                {
                    if (LoadCompleted != null) LoadCompleted(null, null);
                    loaderThread.eventStatusTick -= new CyUtil.Threading.StatusTickHandler(OnLoaderStatusTick);
                    tabCtrl3DObj.SelectedTab = tabPagePreview;
                    // Set before the scene is built so the RenderFinished that follows completes
                    // the load.
                    this._loading = true;
                    this.OnLoader_DoWork(null, null);
                    this._extends = this.TorvolioPreview.CurrentObject.GetWorldExtends();
                    // Replaces the download folder that CreateNewScene used with the combo's
                    // selected folder.
                    this.file = Path.Combine(cboPaths.SelectedItem.ToString(), Path.GetFileNameWithoutExtension(this.objTmp)) + ".cyg";
                    txtFilename.Text= Path.GetFileNameWithoutExtension(this.file);
                    this.txtInsertName.Text = Application.ActiveFoil.NameExtended;

                    Vector3 obj = this.TorvolioPreview.CurrentObject.GetWorldExtends();
                    this.numWidth.Value = obj.x;
                    this.numDepth.Value = obj.y;
                    this.numHeight.Value = obj.z;
                    // The timer forwards each 100 ms tick as TickElapsed until
                    // renderFinishedCheckDelay_Tick stops it.
                    _renderFinishedCheckDelay.Interval = 100;
                    _renderFinishedCheckDelay.Start();
                    _renderFinishedCheckDelay.Tick += this.renderFinishedCheckDelay_TickChild;
                }
                // Detaches the tick handler, drops the loader reference and forces a garbage
                // collection.
                if (loaderThread != null)
                {
                    loaderThread.eventStatusTick -= new CyUtil.Threading.StatusTickHandler(OnLoaderStatusTick);
                    loaderThread = null;
                    GC.Collect();
                } 
            }
            catch (Exception ex)
            {
                Logging.Log(this, "ObjectLoaded", ex.Message, LoggingType.Error);
            }
            finally
            {
                this.pnlProgress.Visible = false;
                this.progressBar.Value = 0;
            }
        }

        void OnLoader_DoWork(object sender, DoWorkEventArgs e)
        {
            this.CreateNewScene();
        }

        /// <summary>
        /// Takes the scene the loader produced, and shows a wrong-format message when it is null.
        /// Otherwise it replaces the preview content with that scene, makes it current and attaches
        /// face validation handlers across the tree. It then names the file beside the downloaded
        /// model, fills the name and size fields, and grades performance.
        /// </summary>
        void CreateNewScene()
        {
            this.scene = ((AsyncIoBase)this.loader.BaseThread).Data.Scene;
            if (this.scene != null)
            {
                this.scene.WeldMaterials();
                this.TorvolioPreview.ClearScene();
                this.TorvolioPreview.Scene.AddObject(this.scene);
                // Scene.Objects is appended to, so the last entry is the object just added.
                this.TorvolioPreview.CurrentObject = this.TorvolioPreview.Scene.Objects[this.TorvolioPreview.Scene.Objects.Count - 1];
                this._extends = this.TorvolioPreview.CurrentObject.GetWorldExtends();
                GeometryNode weld = this.scene as GeometryNode;
                if (weld != null) { weld.ValidatingFaces += new System.EventHandler(this.OnValidatingFacesHandler); }
                CheckTextureValidity(this.scene);
                // E.g. objTmp D:\dl\chair\chair.dae gives D:\dl\chair\chair.cyg.
                this.file = Path.Combine(Path.GetDirectoryName(this.objTmp), Path.GetFileNameWithoutExtension(this.objTmp)) + ".cyg";
                this.scene.WeldMaterials();

                this._extends = this.TorvolioPreview.CurrentObject.GetWorldExtends();
                this.file = Path.Combine(Path.GetDirectoryName(this.objTmp), Path.GetFileNameWithoutExtension(this.objTmp)) + ".cyg";
                txtFilename.Text = Path.GetFileNameWithoutExtension(this.file);
                this.txtInsertName.Text = Application.ActiveFoil.NameExtended;

                Vector3 obj = this.TorvolioPreview.CurrentObject.GetWorldExtends();
                this.numWidth.Value = obj.x;
                this.numDepth.Value = obj.y;
                this.numHeight.Value = obj.z;
                CheckObjectPerformance(this.scene as SceneNode);

                CheckObjectPerformance(this.scene as SceneNode);
                this.TorvolioPreview.ShowAll();
            }
            else
            {
                MessageBox.Show(ResourceHelper.GetString("msgWrongFormat"), ResourceHelper.GetString("msgImportError"));
            }
        }

        /// <summary>
        /// Pumps the message queue during face validation so the window keeps processing paint and
        /// input messages.
        /// </summary>
        void OnValidatingFacesHandler(object sender, EventArgs e)
        {
            System.Windows.Forms.Application.DoEvents();
        }

        /// <summary>
        /// Attaches OnValidatingFacesHandler to every GeometryNode in the subtree, depth first.
        /// </summary>
        void CheckTextureValidity(ISceneNode sceneNode)
        {
            GeometryNode weld = sceneNode as GeometryNode;
            if (weld != null) { weld.ValidatingFaces += new System.EventHandler(this.OnValidatingFacesHandler); }
            for (int i = 0; i < sceneNode.ChildCount; i++)
            {
                ISceneNode child = sceneNode.GetChild(i);
                CheckTextureValidity(child);
            }
        }

        /// <summary>
        /// Detaches that handler from every GeometryNode in the subtree; called once the first
        /// render after a load has finished.
        /// </summary>
        void untextureValidObject(ISceneNode obj)
        {
            if (obj == null) { return; }
            GeometryNode weld = obj as GeometryNode;
            if (weld != null) { weld.ValidatingFaces -= new System.EventHandler(this.OnValidatingFacesHandler); }
            for (int i = 0; i < obj.ChildCount; i++)
            {
                ISceneNode child = obj.GetChild(i);
                untextureValidObject(child);
            }
        }

        /// <summary>
        /// Raises state 1 to 2 so closing asks for confirmation, then saves the current object to
        /// file, sets Insert and closes. With no current object, nothing happens apart from that
        /// state change.
        /// </summary>
        void OnBtnInsertObjClick(object sender, EventArgs e)
        {
            if (this.performanceCheck == 1) performanceCheck++;

            if (this.TorvolioPreview.CurrentObject != null)
            {
                this.TorvolioPreview.SaveObject(this.TorvolioPreview.CurrentObject, this.file);
                this.Insert = true;
                Close();
            }
        }

        /// <summary>
        /// Go button: applies the popup checkbox to the popup handler, then navigates to the typed
        /// text.
        /// </summary>
        void OnTxtUrlGoButtonClick(object sender, EventArgs e)
        {
            if ((browser.LifeSpanHandler as PopupLifeSpanHandler) != null)
            {
                (browser.LifeSpanHandler as PopupLifeSpanHandler).AllowPopups = chkPopups.Checked;
            }
            this.browser.Load(this.txtUrl.Text);
        }

        /// <summary>
        /// Loads the bookmark URL kept in the item's tooltip and unchecks popups. The change
        /// handler is detached meanwhile, so clearing the box does not write false into the saved
        /// links.
        /// </summary>
        void OnTsBtnBookMarks_Click(object sender, ToolStripItemClickedEventArgs e)
        {
            if ((browser.LifeSpanHandler as PopupLifeSpanHandler) != null)
            {
                (browser.LifeSpanHandler as PopupLifeSpanHandler).AllowPopups = chkPopups.Checked;
            }
            this.browser.Load(e.ClickedItem.ToolTipText);
            this.chkPopups.CheckedChanged -= this.XtraPopups_CheckedChanged;
            this.chkPopups.Checked = false;
            this.chkPopups.CheckedChanged += this.XtraPopups_CheckedChanged;
        }

        /// <summary>
        /// Strips one trailing slash from the current address, then applies the checkbox to every
        /// saved link whose path is a case-insensitive prefix of that address, and to the popup
        /// handler.
        /// </summary>
        void XtraPopups_CheckedChanged(object sender, EventArgs e)
        {
            String path = browser.Address.ToLower();
            if (path.EndsWith("/")) { path = path.Remove(path.Length - 1); }
            foreach (var l in Converter.Web3DSettings.SavedLinks)
            {
                if (path.StartsWith(l.Path.ToLower()))
                {
                    l.AllowPopups = chkPopups.Checked;
                }
            }
            ((PopupLifeSpanHandler)browser.LifeSpanHandler).AllowPopups = chkPopups.Checked;
        }

        /// <summary>
        /// Requests cancellation of a running download and aborts a pending asynchronous load. The
        /// tick handler is detached and loaderThread cleared first, so OnObjectLoaded skips the
        /// scene build. Errors are ignored, and the progress panel is hidden.
        /// </summary>
        void OnBtnCancelClick(object sender, EventArgs e)
        {
            if (this._downloadHandler.IsRunning)
            {
                this._downloadHandler.Canceled = true;
            }
            try
            {
                
                if (this.loaderThread != null)
                {
                    if (this.loaderThread != null) { this.loaderThread.eventStatusTick -= new CyUtil.Threading.StatusTickHandler(this.OnLoaderStatusTick); }
                    loaderThread = null;
                    this.pnlProgress.Visible = false;
                    if (this.loader != null) this.loader.Abort(100);
                }
            }
            catch
            {
            }
            finally
            {
                this.pnlProgress.Visible = false;
            }
        }

        /// <summary>
        /// Scale button handler: scales the current object on each axis by target size over current
        /// extent; e.g. width 3 over an extent of 2 scales x by 1.5.
        /// </summary>
        private void onScaleValueChanged(object sender, EventArgs e)
        {
            ISceneNode obj = this.TorvolioPreview.CurrentObject;
            Vector3 extends = obj.GetWorldExtends();
            obj.TransformControl.ScaleBy(this.numWidth.Value / extends.x, this.numDepth.Value / extends.y, this.numHeight.Value / extends.z);
        }

        /// <summary>
        /// btnClose carries DialogResult Cancel from the designer; this handler adds nothing.
        /// </summary>
        private void OnBtnCloseClick(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Designer container; it owns imgListWarnings and is disposed in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label lblLoading;
        private System.Windows.Forms.ToolStrip toolStripBrowser;
        private System.Windows.Forms.ToolStripButton stripBtnFwd;
        private System.Windows.Forms.ToolStripTextBox txtUrl;
        private System.Windows.Forms.ToolStripButton btnGo;
        private System.Windows.Forms.ToolStripButton stripBtnBack;
        private System.Windows.Forms.TabControl tabCtrl3DObj;
        private System.Windows.Forms.TabPage tabBrowser;
        private System.Windows.Forms.TabPage tabPagePreview;
        private Torvolio.Preview.TorvolioPreview TorvolioPreview;
        private System.Windows.Forms.GroupBox grpScale;
        private System.Windows.Forms.CheckBox chkScale;
        private System.Windows.Forms.Label lblDepth;
        private System.Windows.Forms.Label lblHeight;
        private System.Windows.Forms.Label lblWidth;
        private Torvolio.CyGUI.Controls.NumericEditor numHeight;
        private Torvolio.CyGUI.Controls.NumericEditor numDepth;
        private Torvolio.CyGUI.Controls.NumericEditor numWidth;
        private System.Windows.Forms.GroupBox grpStatistics;
        private System.Windows.Forms.Label lblAreas;
        private System.Windows.Forms.Label lblSubObjects;
        private System.Windows.Forms.Label lblTexturesValue;
        private System.Windows.Forms.Label lblTextures;
        private System.Windows.Forms.Label lblAreasValue;
        private System.Windows.Forms.Label lblMaterialsValue;
        private System.Windows.Forms.Label lblSubObjectsValue;
        private System.Windows.Forms.Label lblMaterials;
        private System.Windows.Forms.GroupBox grpLocation;
        private System.Windows.Forms.GroupBox grpInsert;
        private System.Windows.Forms.TextBox txtInsertName;
        private System.Windows.Forms.Label lblPath;
        private System.Windows.Forms.Button btnCloseAndInsertObj;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label lblFileName;
        private System.Windows.Forms.TextBox txtFilename;
        private System.Windows.Forms.Button btnPath;
        private System.Windows.Forms.GroupBox grpPreview;
        private System.Windows.Forms.ComboBox cboPaths;
        private System.Windows.Forms.PictureBox pbObjSizeWarning;
        private System.Windows.Forms.ImageList imgListWarnings;
        private System.Windows.Forms.ToolStripButton stripBtnFavorites;
        private System.Windows.Forms.ToolStripDropDownButton tsBtnMenu;
        private CefSharp.WinForms.ChromiumWebBrowser browser;
        private System.Windows.Forms.CheckBox chkPopups;
        private System.Windows.Forms.Label lblPerformance;
        private System.Windows.Forms.Panel pnlProgress;
        private System.Windows.Forms.Label lblconvert;
        private System.Windows.Forms.Label lblDownload;
        private System.Windows.Forms.ProgressBar progressBar;
        private System.Windows.Forms.ProgressBar pbDownload;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Panel pnlStatus;
        private System.Windows.Forms.Label lblStatusText;
        private System.Windows.Forms.Button btnScale;

        /// <summary>
        /// Disposes the designer components when disposing explicitly, then the form itself.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout that builds the browser tab and the preview tab and wires their events.
        /// Both SelectedIndexChanged and SelectedValueChanged of cboPaths go to Path_indexchanged,
        /// btnPath saves through CheckPathAndFile, and btnScale applies sizes through
        /// onScaleValueChanged. The size editors allow -100 to 10000 with three decimals; width
        /// reacts on ValueChanged and the other two on ValueChanging.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Object3DWebDialog));
            this.lblLoading = new System.Windows.Forms.Label();
            this.toolStripBrowser = new System.Windows.Forms.ToolStrip();
            this.stripBtnBack = new System.Windows.Forms.ToolStripButton();
            this.stripBtnFwd = new System.Windows.Forms.ToolStripButton();
            this.txtUrl = new System.Windows.Forms.ToolStripTextBox();
            this.btnGo = new System.Windows.Forms.ToolStripButton();
            this.stripBtnFavorites = new System.Windows.Forms.ToolStripButton();
            this.tsBtnMenu = new System.Windows.Forms.ToolStripDropDownButton();
            this.tabCtrl3DObj = new System.Windows.Forms.TabControl();
            this.tabBrowser = new System.Windows.Forms.TabPage();
            this.pnlStatus = new System.Windows.Forms.Panel();
            this.pnlProgress = new System.Windows.Forms.Panel();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblconvert = new System.Windows.Forms.Label();
            this.lblDownload = new System.Windows.Forms.Label();
            this.progressBar = new System.Windows.Forms.ProgressBar();
            this.pbDownload = new System.Windows.Forms.ProgressBar();
            this.lblStatusText = new System.Windows.Forms.Label();
            this.chkPopups = new System.Windows.Forms.CheckBox();
            this.browser = new CefSharp.WinForms.ChromiumWebBrowser();
            this.tabPagePreview = new System.Windows.Forms.TabPage();
            this.btnClose = new System.Windows.Forms.Button();
            this.grpPreview = new System.Windows.Forms.GroupBox();
            this.TorvolioPreview = new Torvolio.Preview.TorvolioPreview();
            this.grpInsert = new System.Windows.Forms.GroupBox();
            this.btnCloseAndInsertObj = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.txtInsertName = new System.Windows.Forms.TextBox();
            this.grpLocation = new System.Windows.Forms.GroupBox();
            this.cboPaths = new System.Windows.Forms.ComboBox();
            this.btnPath = new System.Windows.Forms.Button();
            this.lblFileName = new System.Windows.Forms.Label();
            this.txtFilename = new System.Windows.Forms.TextBox();
            this.lblPath = new System.Windows.Forms.Label();
            this.grpStatistics = new System.Windows.Forms.GroupBox();
            this.lblPerformance = new System.Windows.Forms.Label();
            this.pbObjSizeWarning = new System.Windows.Forms.PictureBox();
            this.lblAreas = new System.Windows.Forms.Label();
            this.lblSubObjects = new System.Windows.Forms.Label();
            this.lblTexturesValue = new System.Windows.Forms.Label();
            this.lblTextures = new System.Windows.Forms.Label();
            this.lblAreasValue = new System.Windows.Forms.Label();
            this.lblMaterialsValue = new System.Windows.Forms.Label();
            this.lblSubObjectsValue = new System.Windows.Forms.Label();
            this.lblMaterials = new System.Windows.Forms.Label();
            this.grpScale = new System.Windows.Forms.GroupBox();
            this.btnScale = new System.Windows.Forms.Button();
            this.chkScale = new System.Windows.Forms.CheckBox();
            this.lblDepth = new System.Windows.Forms.Label();
            this.lblHeight = new System.Windows.Forms.Label();
            this.lblWidth = new System.Windows.Forms.Label();
            this.numHeight = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numDepth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.numWidth = new Torvolio.CyGUI.Controls.NumericEditor();
            this.imgListWarnings = new System.Windows.Forms.ImageList(this.components);
            this.toolStripBrowser.SuspendLayout();
            this.tabCtrl3DObj.SuspendLayout();
            this.tabBrowser.SuspendLayout();
            this.pnlStatus.SuspendLayout();
            this.pnlProgress.SuspendLayout();
            this.tabPagePreview.SuspendLayout();
            this.grpPreview.SuspendLayout();
            this.grpInsert.SuspendLayout();
            this.grpLocation.SuspendLayout();
            this.grpStatistics.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbObjSizeWarning)).BeginInit();
            this.grpScale.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDepth)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).BeginInit();
            this.SuspendLayout();
            // 
            // lblLoading
            // 
            resources.ApplyResources(this.lblLoading, "lblLoading");
            this.lblLoading.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lblLoading.Name = "lblLoading";
            // 
            // toolStripBrowser
            // 
            this.toolStripBrowser.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStripBrowser.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.toolStripBrowser.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.stripBtnBack,
            this.stripBtnFwd,
            this.txtUrl,
            this.btnGo,
            this.stripBtnFavorites,
            this.tsBtnMenu});
            resources.ApplyResources(this.toolStripBrowser, "toolStripBrowser");
            this.toolStripBrowser.Name = "toolStripBrowser";
            this.toolStripBrowser.Stretch = true;
            // 
            // stripBtnBack
            // 
            resources.ApplyResources(this.stripBtnBack, "btnBack");
            this.stripBtnBack.Name = "btnBack";
            this.stripBtnBack.Click += new System.EventHandler(this.stripBtnBack_Click);
            // 
            // stripBtnFwd
            // 
            resources.ApplyResources(this.stripBtnFwd, "btnFwd");
            this.stripBtnFwd.Name = "btnFwd";
            this.stripBtnFwd.Click += new System.EventHandler(this.stripBtnForward_Click);
            // 
            // txtUrl
            // 
            this.txtUrl.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest;
            this.txtUrl.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.RecentlyUsedList;
            resources.ApplyResources(this.txtUrl, "txtUrl");
            this.txtUrl.Name = "txtUrl";
            this.txtUrl.TextChanged += new System.EventHandler(this.OnTxtUrlTextChanged);
            // 
            // btnGo
            // 
            this.btnGo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.btnGo, "btnGo");
            this.btnGo.Name = "btnGo";
            this.btnGo.Click += new System.EventHandler(this.OnTxtUrlGoButtonClick);
            // 
            // stripBtnFavorites
            // 
            this.stripBtnFavorites.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            resources.ApplyResources(this.stripBtnFavorites, "stripBtnFavorites");
            this.stripBtnFavorites.Name = "stripBtnFavorites";
            this.stripBtnFavorites.Click += new System.EventHandler(this.onAddLinkClick);
            // 
            // tsBtnMenu
            // 
            resources.ApplyResources(this.tsBtnMenu, "tsBtnMenu");
            this.tsBtnMenu.Name = "tsBtnMenu";
            this.tsBtnMenu.DropDownItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.OnTsBtnBookMarks_Click);
            // 
            // tabCtrl3DObj
            // 
            resources.ApplyResources(this.tabCtrl3DObj, "tab3DOnline");
            this.tabCtrl3DObj.Controls.Add(this.tabBrowser);
            this.tabCtrl3DObj.Controls.Add(this.tabPagePreview);
            this.tabCtrl3DObj.Name = "tab3DOnline";
            this.tabCtrl3DObj.SelectedIndex = 0;
            // 
            // tabBrowser
            // 
            this.tabBrowser.Controls.Add(this.pnlStatus);
            this.tabBrowser.Controls.Add(this.chkPopups);
            this.tabBrowser.Controls.Add(this.browser);
            this.tabBrowser.Controls.Add(this.toolStripBrowser);
            this.tabBrowser.Controls.Add(this.lblLoading);
            resources.ApplyResources(this.tabBrowser, "tabBrowser");
            this.tabBrowser.Name = "tabBrowser";
            this.tabBrowser.UseVisualStyleBackColor = true;
            // 
            // pnlStatus
            // 
            resources.ApplyResources(this.pnlStatus, "pnlStatus");
            this.pnlStatus.Controls.Add(this.pnlProgress);
            this.pnlStatus.Controls.Add(this.lblStatusText);
            this.pnlStatus.Name = "pnlStatus";
            // 
            // pnlProgress
            // 
            this.pnlProgress.Controls.Add(this.btnCancel);
            this.pnlProgress.Controls.Add(this.lblconvert);
            this.pnlProgress.Controls.Add(this.lblDownload);
            this.pnlProgress.Controls.Add(this.progressBar);
            this.pnlProgress.Controls.Add(this.pbDownload);
            resources.ApplyResources(this.pnlProgress, "panelProgress");
            this.pnlProgress.Name = "panelProgress";
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.OnBtnCancelClick);
            // 
            // lblconvert
            // 
            resources.ApplyResources(this.lblconvert, "lblconvert");
            this.lblconvert.Name = "lblconvert";
            // 
            // lblDownload
            // 
            resources.ApplyResources(this.lblDownload, "lblDownload");
            this.lblDownload.Name = "lblDownload";
            // 
            // progressBar
            // 
            resources.ApplyResources(this.progressBar, "pbConvertProgress");
            this.progressBar.Name = "pbConvertProgress";
            // 
            // pbDownload
            // 
            resources.ApplyResources(this.pbDownload, "pbDownload");
            this.pbDownload.Name = "pbDownload";
            // 
            // lblStatusText
            // 
            resources.ApplyResources(this.lblStatusText, "lblStatusText");
            this.lblStatusText.Name = "lblStatusText";
            // 
            // chkPopups
            // 
            resources.ApplyResources(this.chkPopups, "chkPopups");
            this.chkPopups.Name = "chkPopups";
            this.chkPopups.UseVisualStyleBackColor = true;
            this.chkPopups.CheckedChanged += new System.EventHandler(this.XtraPopups_CheckedChanged);
            // 
            // browser
            // 
            this.browser.ActivateBrowserOnCreation = false;
            resources.ApplyResources(this.browser, "browser");
            this.browser.Name = "browser";
            // 
            // tabPagePreview
            // 
            this.tabPagePreview.Controls.Add(this.btnClose);
            this.tabPagePreview.Controls.Add(this.grpPreview);
            this.tabPagePreview.Controls.Add(this.grpInsert);
            this.tabPagePreview.Controls.Add(this.grpLocation);
            this.tabPagePreview.Controls.Add(this.grpStatistics);
            this.tabPagePreview.Controls.Add(this.grpScale);
            resources.ApplyResources(this.tabPagePreview, "tabPagePreview");
            this.tabPagePreview.Name = "tabPagePreview";
            this.tabPagePreview.UseVisualStyleBackColor = true;
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.OnBtnCloseClick);
            // 
            // grpPreview
            // 
            resources.ApplyResources(this.grpPreview, "grpPreview");
            this.grpPreview.Controls.Add(this.TorvolioPreview);
            this.grpPreview.Name = "grpPreview";
            this.grpPreview.TabStop = false;
            // 
            // TorvolioPreview
            // 
            this.TorvolioPreview.AllowTorvolioTransfer = false;
            this.TorvolioPreview.AllowDrop = true;
            this.TorvolioPreview.BackColor = System.Drawing.Color.FromArgb(140, 140, 140);
            this.TorvolioPreview.BackgroundBottomColor = System.Drawing.Color.FromArgb(0, 127, 255, 127);
            this.TorvolioPreview.BackgroundColor = System.Drawing.Color.FromArgb(140, 140, 140);
            this.TorvolioPreview.BackgroundHighColor = System.Drawing.Color.FromArgb(127, 127, 127, 255);
            this.TorvolioPreview.BackgroundLowColor = System.Drawing.Color.FromArgb(0, 0, 102, 0);
            this.TorvolioPreview.BackgroundMode = Torvolio.CyVisu.Public.BackgroundMode.Solid;
            this.TorvolioPreview.BackgroundTopColor = System.Drawing.Color.FromArgb(0, 0, 0, 102);
            this.TorvolioPreview.BackpicURL = "";
            this.TorvolioPreview.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.TorvolioPreview.CurrentObject = null;
            this.TorvolioPreview.DisplayMode = Torvolio.CyVisu.Public.DisplayMode.Textured;
            resources.ApplyResources(this.TorvolioPreview, "TorvolioPreview");
            this.TorvolioPreview.DrawSnapGhost = true;
            this.TorvolioPreview.FixedLineColor = System.Drawing.Color.Black;
            this.TorvolioPreview.FixedLines = false;
            this.TorvolioPreview.InternalLightsOn = true;
            this.TorvolioPreview.MaterialBasePath = "";
            this.TorvolioPreview.MeasurementFactor = 1D;
            this.TorvolioPreview.MeasurementLabel = "m";
            this.TorvolioPreview.MeasurementsVisible = true;
            this.TorvolioPreview.MenuEnabled = true;
            this.TorvolioPreview.Name = "TorvolioPreview";
            this.TorvolioPreview.ObjectBasePath = "";
            this.TorvolioPreview.ObjectsLightsOn = false;
            this.TorvolioPreview.ObjectURL = "";
            this.TorvolioPreview.Ortho = false;
            this.TorvolioPreview.PhiPsiLocked = false;
            this.TorvolioPreview.PickRadius = 7.5D;
            this.TorvolioPreview.RayAntialias = Torvolio.Preview.AntialiasMode.Low;
            this.TorvolioPreview.ShowFaceNormals = false;
            this.TorvolioPreview.ShowVertexNormals = false;
            this.TorvolioPreview.SnapEditing = false;
            this.TorvolioPreview.SnapEnabled = true;
            this.TorvolioPreview.SnapPointColor = System.Drawing.Color.FromArgb(0, 127, 0, 0);
            this.TorvolioPreview.SnapPointHighlightColor = System.Drawing.Color.FromArgb(0, 255, 255, 0);
            this.TorvolioPreview.SnapPointRadius = 16;
            this.TorvolioPreview.SnapPointsVisible = false;
            this.TorvolioPreview.SnapPointTransparency = 0.25D;
            this.TorvolioPreview.SnapRadius = 0.3D;
            this.TorvolioPreview.SnapsOn = Torvolio.CyVisu.Public.SnapFlags.All;
            this.TorvolioPreview.TextureBasePath = "";
            this.TorvolioPreview.UIEnabled = true;
            this.TorvolioPreview.ViewLocked = false;
            this.TorvolioPreview.Zoom = 100D;
            // 
            // grpInsert
            // 
            resources.ApplyResources(this.grpInsert, "grpInsert");
            this.grpInsert.Controls.Add(this.btnCloseAndInsertObj);
            this.grpInsert.Controls.Add(this.label1);
            this.grpInsert.Controls.Add(this.txtInsertName);
            this.grpInsert.Name = "grpInsert";
            this.grpInsert.TabStop = false;
            // 
            // btnCloseAndInsertObj
            // 
            resources.ApplyResources(this.btnCloseAndInsertObj, "btnCloseAndInsertObj");
            this.btnCloseAndInsertObj.Name = "btnCloseAndInsertObj";
            this.btnCloseAndInsertObj.UseVisualStyleBackColor = true;
            this.btnCloseAndInsertObj.Click += new System.EventHandler(this.OnBtnInsertObjClick);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // txtInsertName
            // 
            resources.ApplyResources(this.txtInsertName, "txtCurrentFoil");
            this.txtInsertName.Name = "txtCurrentFoil";
            // 
            // grpLocation
            // 
            resources.ApplyResources(this.grpLocation, "grpLocation");
            this.grpLocation.Controls.Add(this.cboPaths);
            this.grpLocation.Controls.Add(this.btnPath);
            this.grpLocation.Controls.Add(this.lblFileName);
            this.grpLocation.Controls.Add(this.txtFilename);
            this.grpLocation.Controls.Add(this.lblPath);
            this.grpLocation.Name = "grpLocation";
            this.grpLocation.TabStop = false;
            // 
            // cboPaths
            // 
            resources.ApplyResources(this.cboPaths, "cboPaths");
            this.cboPaths.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboPaths.FormattingEnabled = true;
            this.cboPaths.Name = "cboPaths";
            this.cboPaths.SelectedIndexChanged += new System.EventHandler(this.Path_indexchanged);
            this.cboPaths.SelectedValueChanged += new System.EventHandler(this.Path_indexchanged);
            // 
            // btnPath
            // 
            resources.ApplyResources(this.btnPath, "btnPath");
            this.btnPath.Name = "btnPath";
            this.btnPath.UseVisualStyleBackColor = true;
            this.btnPath.Click += new System.EventHandler(this.CheckPathAndFile);
            // 
            // lblFileName
            // 
            resources.ApplyResources(this.lblFileName, "lblFileName");
            this.lblFileName.Name = "lblFileName";
            // 
            // txtFilename
            // 
            resources.ApplyResources(this.txtFilename, "txtFilename");
            this.txtFilename.Name = "txtFilename";
            // 
            // lblPath
            // 
            resources.ApplyResources(this.lblPath, "lblPath");
            this.lblPath.Name = "lblPath";
            // 
            // grpStatistics
            // 
            resources.ApplyResources(this.grpStatistics, "grpStatistics");
            this.grpStatistics.Controls.Add(this.lblPerformance);
            this.grpStatistics.Controls.Add(this.pbObjSizeWarning);
            this.grpStatistics.Controls.Add(this.lblAreas);
            this.grpStatistics.Controls.Add(this.lblSubObjects);
            this.grpStatistics.Controls.Add(this.lblTexturesValue);
            this.grpStatistics.Controls.Add(this.lblTextures);
            this.grpStatistics.Controls.Add(this.lblAreasValue);
            this.grpStatistics.Controls.Add(this.lblMaterialsValue);
            this.grpStatistics.Controls.Add(this.lblSubObjectsValue);
            this.grpStatistics.Controls.Add(this.lblMaterials);
            this.grpStatistics.Name = "grpStatistics";
            this.grpStatistics.TabStop = false;
            // 
            // lblPerformance
            // 
            resources.ApplyResources(this.lblPerformance, "lblPerformance");
            this.lblPerformance.Name = "lblPerformance";
            // 
            // pbObjSizeWarning
            // 
            resources.ApplyResources(this.pbObjSizeWarning, "pbObjSizeWarning");
            this.pbObjSizeWarning.Name = "pbObjSizeWarning";
            this.pbObjSizeWarning.TabStop = false;
            // 
            // lblAreas
            // 
            resources.ApplyResources(this.lblAreas, "lblAreas");
            this.lblAreas.Name = "lblAreas";
            // 
            // lblSubObjects
            // 
            resources.ApplyResources(this.lblSubObjects, "lblSubObjects");
            this.lblSubObjects.Name = "lblSubObjects";
            // 
            // lblTexturesValue
            // 
            resources.ApplyResources(this.lblTexturesValue, "lblTexturesValue");
            this.lblTexturesValue.Name = "lblTexturesValue";
            // 
            // lblTextures
            // 
            resources.ApplyResources(this.lblTextures, "lblTextures");
            this.lblTextures.Name = "lblTextures";
            // 
            // lblAreasValue
            // 
            resources.ApplyResources(this.lblAreasValue, "lblAreasValue");
            this.lblAreasValue.Name = "lblAreasValue";
            // 
            // lblMaterialsValue
            // 
            resources.ApplyResources(this.lblMaterialsValue, "lblMaterialsValue");
            this.lblMaterialsValue.Name = "lblMaterialsValue";
            // 
            // lblSubObjectsValue
            // 
            resources.ApplyResources(this.lblSubObjectsValue, "lblSubObjectsValue");
            this.lblSubObjectsValue.Name = "lblSubObjectsValue";
            // 
            // lblMaterials
            // 
            resources.ApplyResources(this.lblMaterials, "lblMaterials");
            this.lblMaterials.Name = "lblMaterials";
            // 
            // grpScale
            // 
            resources.ApplyResources(this.grpScale, "grpScale");
            this.grpScale.Controls.Add(this.btnScale);
            this.grpScale.Controls.Add(this.chkScale);
            this.grpScale.Controls.Add(this.lblDepth);
            this.grpScale.Controls.Add(this.lblHeight);
            this.grpScale.Controls.Add(this.lblWidth);
            this.grpScale.Controls.Add(this.numHeight);
            this.grpScale.Controls.Add(this.numDepth);
            this.grpScale.Controls.Add(this.numWidth);
            this.grpScale.Name = "grpScale";
            this.grpScale.TabStop = false;
            // 
            // btnScale
            // 
            resources.ApplyResources(this.btnScale, "btnScale");
            this.btnScale.Name = "btnScale";
            this.btnScale.UseVisualStyleBackColor = true;
            this.btnScale.Click += new System.EventHandler(this.onScaleValueChanged);
            // 
            // chkScale
            // 
            resources.ApplyResources(this.chkScale, "chkScale");
            this.chkScale.Name = "chkScale";
            this.chkScale.UseVisualStyleBackColor = true;
            // 
            // lblDepth
            // 
            resources.ApplyResources(this.lblDepth, "lblDepth");
            this.lblDepth.Name = "lblDepth";
            // 
            // lblHeight
            // 
            resources.ApplyResources(this.lblHeight, "lblHeight");
            this.lblHeight.Name = "lblHeight";
            // 
            // lblWidth
            // 
            resources.ApplyResources(this.lblWidth, "lblWidth");
            this.lblWidth.Name = "lblWidth";
            // 
            // numHeight
            // 
            this.numHeight.BackColor = System.Drawing.Color.Transparent;
            this.numHeight.DecimalPlaces = 3;
            resources.ApplyResources(this.numHeight, "numHeight");
            this.numHeight.MaxValue = 10000D;
            this.numHeight.MinValue = -100D;
            this.numHeight.Name = "numHeight";
            this.numHeight.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numHeight.ValueChanging += new System.EventHandler(this.OnNumHeightValueChanging);
            // 
            // numDepth
            // 
            this.numDepth.BackColor = System.Drawing.Color.Transparent;
            this.numDepth.DecimalPlaces = 3;
            resources.ApplyResources(this.numDepth, "numDepth");
            this.numDepth.MaxValue = 10000D;
            this.numDepth.MinValue = -100D;
            this.numDepth.Name = "numDepth";
            this.numDepth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numDepth.ValueChanging += new System.EventHandler(this.OnNumDepthValueChanging);
            // 
            // numWidth
            // 
            this.numWidth.BackColor = System.Drawing.Color.Transparent;
            this.numWidth.DecimalPlaces = 3;
            resources.ApplyResources(this.numWidth, "numWidth");
            this.numWidth.MaxValue = 10000D;
            this.numWidth.MinValue = -100D;
            this.numWidth.Name = "numWidth";
            this.numWidth.ValueType = Torvolio.CyGUI.Controls.NumericValueType.Length;
            this.numWidth.ValueChanged += new System.EventHandler(this.OnNumWidthValueChanged);
            // 
            // imgListWarnings
            // 
            this.imgListWarnings.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgListWarnings.ImageStream")));
            this.imgListWarnings.TransparentColor = System.Drawing.Color.Transparent;
            this.imgListWarnings.Images.SetKeyName(0, "TrafficGreen.png");
            this.imgListWarnings.Images.SetKeyName(1, "TrafficYellow.png");
            this.imgListWarnings.Images.SetKeyName(2, "TrafficRed.png");
            // 
            // Object3DWebDialog
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabCtrl3DObj);
            this.Name = "Object3DWebDialog";
            this.ShowIcon = false;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.OnFormClosing);
            this.Load += new System.EventHandler(this.OnFormLoad);
            this.SizeChanged += new System.EventHandler(this.onFormSizeChange);
            this.toolStripBrowser.ResumeLayout(false);
            this.toolStripBrowser.PerformLayout();
            this.tabCtrl3DObj.ResumeLayout(false);
            this.tabBrowser.ResumeLayout(false);
            this.tabBrowser.PerformLayout();
            this.pnlStatus.ResumeLayout(false);
            this.pnlStatus.PerformLayout();
            this.pnlProgress.ResumeLayout(false);
            this.pnlProgress.PerformLayout();
            this.tabPagePreview.ResumeLayout(false);
            this.grpPreview.ResumeLayout(false);
            this.grpInsert.ResumeLayout(false);
            this.grpInsert.PerformLayout();
            this.grpLocation.ResumeLayout(false);
            this.grpLocation.PerformLayout();
            this.grpStatistics.ResumeLayout(false);
            this.grpStatistics.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbObjSizeWarning)).EndInit();
            this.grpScale.ResumeLayout(false);
            this.grpScale.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numHeight)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numDepth)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWidth)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
