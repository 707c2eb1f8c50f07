namespace Torvolio.CyCore
{
   #region Using directives

   using System;
   using System.Collections.Generic;
   using System.Text;
   using System.IO;
   using System.Windows.Forms;
   using System.Drawing;

   using Torvolio.PrilaZo;
   using Torvolio.PrilaZo.IO;

   using Torvolio.CyMath;
   using Torvolio.CyGUI;
   using Torvolio.CyCore.Sections;
   using Torvolio.CyCore.Serialization;
   using Torvolio.CyCore.PlugIn;
   using Torvolio.CyCore.Views;

   #endregion

   /// <summary>
   /// DocumentManager implements the <see cref="IDocumentManager"/> interface and handles all Brivelin
   /// specific actions that affect the whole application such as creation of a new document
   /// or creation of new view. Use the interface <see cref="Application.DocManager"/> to access
   /// the one and only static <see cref="DocumentManager"/> instance.
   /// </summary>
   public class DocumentManager
      : IDocumentManager
   {
      #region internal members ================================================

      /// <summary>
      /// If this member is not null then Windows OpenFileDialoige will be used.
      /// </summary>
      static OpenFileDialog mOpenFileDialog = null;
      /// <summary>
      /// If this member is not null then Windows SaveFileDialoige will be used.
      /// </summary>
      static SaveFileDialog mSaveFileDialog = null;
      /// <summary>
      /// Used preview info.
      /// </summary>
      internal PreviewInfo mPreviewInfo;

      // Supported event types ==================================================

      /// <summary>
      /// Is raised when a new document has been created.
      /// </summary>
      public event DocumentEventHandler DocumentCreated;
      /// <summary>
      /// Is raised while a user wants to open a new document. The method can
      /// be canceled.
      /// </summary>
      public event DocumentCancelEventHandler DocumentLoading;
      /// <summary>
      /// Is raised when the serialized document (content) has been read.
      /// The serialized document might not contain a document part. In this case
      /// no bug stacks will be restored.
      /// </summary>
      public event DocumentEventHandler DocumentDeserialized;
      /// <summary>
      /// Is raised when a new document has been loaded.
      /// </summary>
      public event DocumentEventHandler DocumentLoaded;
      /// <summary>
      /// Is raised before a document will be written (saved).
      /// </summary>
      public event DocumentEventHandler DocumentBeforeWriting;
      /// <summary>
      /// Is raised while a user wants to save a document to a file.
      /// </summary>
      public event DocumentCancelEventHandler DocumentWriting;
      /// <summary>
      /// Is raised when a document has been written (saved to a file).
      /// </summary>
      public event DocumentEventHandler DocumentWritten;
      /// <summary>
      /// Is raised while the document has to be closed. This method can be canceled.
      /// </summary>
      public event DocumentCancelEventHandler DocumentClosing;
      /// <summary>
      /// Is raised when a document has been closed.
      /// </summary>
      public event DocumentEventHandler DocumentClosed;
      /// <summary>
      /// Is raised the active document changes.
      /// </summary>
      public event DocumentEventHandler ActiveDocumentChanged;

      /// <summary>
      /// Is raised when a new view has been created.
      /// </summary>
      public event ViewEventHandler ViewCreated;
      /// <summary>
      /// Is raised while the view is closing. It can be canceled.
      /// </summary>
      public event ViewCancelEventHandler ViewClosing;
      /// <summary>
      /// Is raised after the view has been closed.
      /// </summary>
      public event ViewEventHandler ViewClosed;
      /// <summary>
      /// Is raised when the view becomes active.
      /// </summary>
      public event ViewEventHandler ActiveViewChanged;
      /// <summary>
      /// Is raised when the view visibility changes.
      /// </summary>
      public event ViewEventHandler ViewVisibilityChanged;

      /// <summary>
      /// Is raised when the active foil changes.
      /// </summary>
      public event FoilEventHandler ActiveFoilChanged;

      /// <summary>
      /// Is raised after the active foil of a view changed.
      /// </summary>
      public event ViewEventHandler ActiveViewFoilChanged;

      // HANDLE EVENTS ==========================================================

      /// <summary>
      /// Raise <see cref="DocumentCreated"/> event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnDocumentCreated(DocumentEventArgs args)
      {
         if (DocumentCreated != null)
            DocumentCreated(args);

         Application.MDIParent.UpdateUI();
      }

      /// <summary>
      /// Raise <see cref="DocumentLoading"/> event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnDocumentLoading(DocumentCancelEventArgs args)
      {
         // It is not possible to open the same document files twice!
         foreach (Document doc in Application.DocList)
         {

            // A document whose GUID matches one already open is cancelled before the external
            // handlers run. Those handlers still see the cancel flag and the pushed exception.
            if (args.Document.DocumentGuid == doc.DocumentGuid)
            {
               args.Cancel = true;
               args.BugStack.Exceptions.Push(new Torvolio.PrilaZo.BaseUserException(ResourceHelper.GetString("DalbeNia_AlreadyOpen"), ResourceHelper.GetString("CyDoc_PossibleDesasterMsg")));
            }
         }

         if (DocumentLoading != null)
            DocumentLoading(args);
      }

      /// <summary>
      /// Raise <see cref="DocumentDeserialized"/> event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnDocumentDeserialized(DocumentEventArgs args)
      {
         if (DocumentDeserialized != null)
            DocumentDeserialized(args);
      }

      /// <summary>
      /// Raise <see cref="DocumentLoaded"/> event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnDocumentLoaded(DocumentEventArgs args)
      {
         if (DocumentLoaded != null)
            DocumentLoaded(args);

         Application.MDIParent.UpdateUI();
      }

      /// <summary>
      /// Raise <see cref="DocumentBeforeWriting"/> event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnDocumentBeforeWriting(DocumentEventArgs args)
      {
         if (DocumentBeforeWriting != null)
            DocumentBeforeWriting(args);
      }

      /// <summary>
      /// Raise <see cref="DocumentWriting"/> event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnDocumentWriting(DocumentCancelEventArgs args)
      {
         if (DocumentWriting != null)
            DocumentWriting(args);
      }

      /// <summary>
      /// Raise <see cref="DocumentWritten"/> event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnDocumentWritten(DocumentEventArgs args)
      {
         if (DocumentWritten != null)
            DocumentWritten(args);
      }

      /// <summary>
      /// Raise <see cref="DocumentClosing"/> event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnDocumentClosing(DocumentCancelEventArgs args)
      {
         if (DocumentClosing != null)
            DocumentClosing(args);
      }

      /// <summary>
      /// Raise <see cref="DocumentClosed"/> event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnDocumentClosed(DocumentEventArgs args)
      {
         if (DocumentClosed != null)
            DocumentClosed(args);

         // The main window's document UI and title are refreshed only once no documents remain.
         if (Application.DocList.Count == 0) // last document?
         {
            Application.MDIParent.UpdateDocumentUI();
            Application.MDIParent.UpdateUI();
            Application.MDIParent.UpdateTitleBar();
         }
      }

      /// <summary>
      /// Raise <see cref="ActiveDocumentChanged"/> event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnActiveDocumentChanged(DocumentEventArgs args)
      {
         if (ActiveDocumentChanged != null)
            ActiveDocumentChanged(args);

         Application.MDIParent.UpdateDocumentUI();
         Application.MDIParent.UpdateTitleBar();
      }

      /// <summary>
      /// Raise ViewCreated event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnViewCreated(ViewEventArgs args)
      {
         if (ViewCreated != null)
            ViewCreated(args);
      }

      /// <summary>
      /// Raise ViewClosing event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnViewClosing(ViewCancelEventArgs args)
      {
         if (ViewClosing != null)
            ViewClosing(args);
      }

      /// <summary>
      /// Raise ViewClosed event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnViewClosed(ViewEventArgs args)
      {
         if (ViewClosed != null)
            ViewClosed(args);
      }

      /// <summary>
      /// Raise ActiveViewChanged event.
      /// </summary>
      /// <param name="args"></param>
      /// <summary>
      /// Raises ActiveViewChanged for a view a plug-in activated itself.
      /// </summary>
      public void FireActiveViewChanged(ViewEventArgs args)
      {
         OnActiveViewChanged(args);
      }

      internal void OnActiveViewChanged(ViewEventArgs args)
      {
         if (ActiveViewChanged != null)
            ActiveViewChanged(args);
      }

      /// <summary>
      /// Raise <see cref="ViewVisibilityChanged"/> event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnViewVisibilityChanged(ViewEventArgs args)
      {
         if (ViewVisibilityChanged != null)
            ViewVisibilityChanged(args);
      }

      /// <summary>
      /// Raise ActiveFoilChanged event.
      /// </summary>
      /// <param name="args"></param>
      internal void OnActiveFoilChanged(FoilEventArgs args)
      {
         if (ActiveFoilChanged != null)
            ActiveFoilChanged(args);
      }

      /// <summary>
      /// Raise <see cref="ActiveViewFoilChanged"/> event.
      /// </summary>
      internal void OnActiveViewFoilChanged(ViewEventArgs args)
      {
         // A listener that sets a view's foil while it hears of a change (the document viewer
         // makes a story current and puts the foil back) is not told of its own setting again.
         if (ActiveViewFoilChanged != null && !activeViewFoilChanging)
         {
            activeViewFoilChanging = true;
            try { ActiveViewFoilChanged(args); }
            finally { activeViewFoilChanging = false; }
         }
      }

      private bool activeViewFoilChanging;

      /// <summary>
      /// Raise <see cref="ViewVisibilityChanged"/> event for a view shown or hidden outside the
      /// document manager (the document viewer hides views).
      /// </summary>
      public void FireViewVisibilityChanged(ViewEventArgs args)
      {
         OnViewVisibilityChanged(args);
      }

      #endregion 


      #region Public members ==================================================

      internal static readonly List<ProjectStartCategorie> ProjectStartCategorieList = new List<ProjectStartCategorie>();

      #region Document actions ================================================

      /// <summary>
      /// Create a new drawing document.
      /// </summary>
      public void NewDocument()
      {
         NewDocument(true, null);
      }

      /// <summary>
      /// Create a new drawing document.
      /// </summary>
      public void NewDocument(bool callProjectStartCategorie, ProjectStartCategorie startCatPara)
      {
         // create the document
         Document doc = Create();

         // --- default call ---
         // the first foil is used as the default work foil
         BFoil workFoil = CreateFoil(doc, typeof(BFoilInternal), "Work");
         doc.AddFoil(workFoil, true);

         // a rectangular grid with grid size = UserUnitSize
         // this has no view scale effect
         double gridSize = Util.Round(Application.Settings.Grid.GridSize);
         // Grid spacing is the rounded grid setting, the same in X and Y.
         BGridRectangular grid = new BGridRectangular(doc, gridSize, gridSize);
         // The grid and origin are inserted without undo, because undo tracking is not active yet.
         doc.InsertInternally(grid, Document.UndoMode.None);

         // shape origin
         BOrigin origin = new BOrigin(doc);
         doc.InsertInternally(origin, Document.UndoMode.None);

         // the default shell foil
         BFoil shellFoil = CreateFoil(doc, typeof(BFoilShell));
         doc.AddFoil(shellFoil, true);

         // at last create the north arrow object
         BNorthArrow arrow = new BNorthArrow(doc);
         doc.Insert(arrow, shellFoil, Document.UndoMode.None);


         // activate undo manager
         // from this point on the document can be tracking changes and can be undone
         doc.DocUndoManager.Activate();

         DocumentEventArgs args = new DocumentEventArgs(doc);
         OnDocumentCreated(args);

         // select the ActiveFoil
         BFoil activeFoil = null;
         // walk through foils and activate the last selectable (focused)
         foreach (BFoil foil in doc.DocumentGroup.BaseObjectList)
         {

            if ((foil != null) && foil.IsSelectable)
            {
               activeFoil = foil;
            }
         }

         if (activeFoil == null)
         {
            // there is no selectable foil!
            // The work foil is not selectable! Add a new foil and select it!
            activeFoil = CreateFoil(doc, null);
            doc.AddFoil(activeFoil, true);
         }

         // Run project start categorie user dialog
         ProjectStartCategorie category = null;
         bool isCreated = false;
         // Default scale when no category is chosen or passed in; a passed category or the dialog
         // choice replaces it.
         double scale = 20.0;
         if (callProjectStartCategorie && (startCatPara != null))
         {
            category = startCatPara;
            scale = startCatPara.StartScale;
         }
         else if (callProjectStartCategorie)
         {
            if (ProjectStartCategorieList.Count > 0)
            {
               ProjectStartCategorieDlg dlg = new ProjectStartCategorieDlg(ProjectStartCategorieList, doc);
               // Cancelling the category dialog closes the document again, before it has a view.
               if (dlg.ShowDialog(Application.MDIWindow) != DialogResult.OK)
               {
                  OnDocumentClosed(doc);
                  return;
               }
               else
               {
                  category = ProjectStartCategorieList[dlg.SelectedStartProjectCategorie];
                  scale = dlg.dScale;
               }
            }
         }

         if (category != null)
         {
            // Create new Data Views
            IView view = category.CreateProject(doc, activeFoil, scale);
            if (view != null)
            {
               view.ViewMap.ViewFoil.FireAppliedData(null);
               // Fire that view is created and all other actions of the existing view creation procedure
               ViewEventArgs argsView = new ViewEventArgs(view);
               this.OnViewCreated(argsView);

               isCreated = true;
            }
         }
         // A default top view is created when there are no categories, no category was requested,
         // or the category returned no view.
         if (!isCreated)
         {
            // create default view
            ViewMan viewMan = new ViewManTopView(doc, Matrix4.identityMatrix);
            IView view = Application.MDIParent.CreateView(doc, viewMan, activeFoil, false);
            view.ViewMap.ViewFoil.FireAppliedData(null);
            // Fire event
            ViewEventArgs argsView = new ViewEventArgs(view);
            this.OnViewCreated(argsView);
         }
      }

      /// <summary>
      /// Open a TORVOLIO document from a file.
      /// </summary>
      /// <param name="fileName"></param>
      public void OpenDocument(string fileName)
      {
         if (fileName == null || fileName == String.Empty)
            return;


         string absFileName;
         if (PathListItem.IsRelativePath(fileName))
         {
            // if the path is relative then use the
            // default path as the base
            absFileName = IOManager.IORegistry[CyFileType.TORVOLIODocument].DefaultPaths.GetAbsolutePath(fileName);
         }
         else // absolute path
         {
            // absolute path is here
            absFileName = System.IO.Path.GetFullPath(fileName);
         }

         // An empty result from path resolution or a file without an extension ends the call
         // quietly with no message.
         if (absFileName == null || absFileName == String.Empty)
            return;

         string ext = System.IO.Path.GetExtension(absFileName);
         if (ext == null || ext == String.Empty)
            return;

         // go through loaders
         // try to find one that supports the given extension
         foreach (ILoader itr in IOManager.IORegistry[CyFileType.TORVOLIODocument].Loaders)
         {
            IDocumentLoader loader = itr as IDocumentLoader;
            if (loader == null)
               continue;

            // document loaders only support one file type
            if (loader.SupportedFileTypes.IncludesExtension(ext))
            {
               // The first loader that supports the extension is tried and the search stops there,
               // even if opening fails.
               bool handled = TryOpen(absFileName, loader);
               return;
            }
         }
      }

      /// <summary>
      /// Open a document from a file. Display an open file dialog to let the user 
      /// choose a file. If Yes is returned then the operation is done.
      /// </summary>
      /// <param name="owner"></param>
      /// <returns></returns>
      public bool OpenDocument(IWin32Window owner)
      {
         if (Application.Settings.General.UseWindowsFileDialog)
         {
            // use Windows dialog
            IORegister reg = IOManager.IORegistry[CyFileType.TORVOLIODocument];
            if (mOpenFileDialog == null)
            {
               FileTypeDescription fileType = reg.LoadableFileTypes[0] as FileTypeDescription;
               mOpenFileDialog = new OpenFileDialog();
               mOpenFileDialog.Title = reg.LocalizedFileTypeName;
               mOpenFileDialog.Filter = String.Format("{0} (*{1})|*{1}", fileType.Description, fileType.DefaultExtension);
               mOpenFileDialog.InitialDirectory = reg.DefaultPaths.LastUsedPath;
               mOpenFileDialog.RestoreDirectory = true;
            }
            else
            {
               // After the first use the initial folder is cleared, so RestoreDirectory and the
               // dialog's own history decide where it opens.
               mOpenFileDialog.InitialDirectory = "";
            }

            if (mOpenFileDialog.ShowDialog() == DialogResult.OK)
            {
               // Windows subjects to allow users to select more than one file.
               // Brivelin does not support that.
               // use the first loader!
               IDocumentLoader loader = reg.Loaders[0] as IDocumentLoader;
               if (loader == null) // error happend
               {
                  DialogResult res = MessageBox.Show(owner,
                     ResourceHelper.GetString("CyDoc_LoaderMissingMsg"),
                     ResourceHelper.GetString("CyGeneral_ErrorCaption"),
                     MessageBoxButtons.OK,
                     MessageBoxIcon.Error);
                  // A missing loader returns true after the error box, so the caller does not
                  // treat this as a plain cancel.
                  return true;
               }
               // The Windows dialog does not update the shared last used path, so it is copied
               // here from the chosen file.
               if (reg != null) // update last used path! Windows API does not do this..
                  reg.DefaultPaths.LastUsedPath = System.IO.Path.GetDirectoryName(mOpenFileDialog.FileName);
               return TryOpen(mOpenFileDialog.FileName, loader);
            }
            return false;
         }
         
         // use own dialog

         // get the io register for the TORVOLIO Document type
         IORegister reg1 = IOManager.IORegistry[CyFileType.TORVOLIODocument];

         // display the CyOpenFileDialog
         CyOpenFileDialog dlg = new CyOpenFileDialog(CyFileType.TORVOLIODocument, reg1.Loaders);
         if (dlg.ShowDialog(owner) == DialogResult.OK)
         {
            // chose the loader associated with the chosen file type
            // the loader is associated with the TORVOLIO Document type, so ...
            IDocumentLoader loader = dlg.ChosenLoader as IDocumentLoader;
            if (loader == null) // error happend
            {
               DialogResult res = MessageBox.Show(owner,
                  ResourceHelper.GetString("CyDoc_LoaderMissingMsg"),
                  ResourceHelper.GetString("CyGeneral_ErrorCaption"),
                  MessageBoxButtons.OK,
                  MessageBoxIcon.Error);
               return true;
            }
            return TryOpen(dlg.ChosenFile, loader);
         }
         return false;
      }

      /// <summary>
      /// Save an active document to a file.
      /// </summary>
      /// <param name="owner"></param>
      /// <param name="doc"></param>
      /// <param name="forceSaveAs"></param>
      /// <returns></returns>
      public bool SaveDocument(IWin32Window owner, Document doc, bool forceSaveAs)
      {
         // The result is inverted because TrySave reports "handled", meaning cancelled or skipped,
         // while callers expect true for "saved or attempted".
         return !TrySave(owner, doc, forceSaveAs); // false, if TrySave returns true, otherwise true
      }

      /// <summary>
      /// Save the active document
      /// </summary>
      /// <param name="owner"></param>
      /// <returns></returns>
      public bool SaveDocument(IWin32Window owner, bool forceSaveAs)
      {
         return SaveDocument(owner, Application.ActiveDocument, forceSaveAs);
      }

      /// <summary>
		/// Save all documents
		/// </summary>
		/// <param name="owner"></param>
		/// <returns></returns>
		public bool SaveAllDocuments(IWin32Window owner)
      {
         bool DoAbort = false;
         foreach (Document doc in Application.DocList)
         {
				// Preview info for an existing file is held only while this document is saved and
				// is disposed straight after, so it never carries over to the next document.
				if (File.Exists(doc.DocumentFileName))
					this.mPreviewInfo = TorvolioFile.CreatePreviewInfo(doc.DocumentFileName, CyFileType.TORVOLIODocument);

            // TrySave returns true when the user cancels, so the remaining documents are skipped
            // and true is returned as "aborted"; this is the opposite sense to SaveDocument.
            DoAbort = TrySave(owner, doc, false); // true, if TrySave returns true, otherwise false

            if (this.mPreviewInfo != null)
            {
               this.mPreviewInfo.Dispose();
               this.mPreviewInfo = null;
            }

            if (DoAbort)
               break;
         }

         return DoAbort;
      }

      public List<string> EmergencySaveAllDocuments()
      {
         List<string> savedDocs = new List<string>();

         try
         {
            // get the io register for the TORVOLIO Document type
            IORegister reg = IOManager.IORegistry[CyFileType.TORVOLIODocument];

            IDocumentWriter writer = reg.Writers[0] as IDocumentWriter;

            if (writer == null)
               return savedDocs;


            // An untitled document is saved under this folder; the name becomes the document name,
            // an underscore, the GUID, then the writer's extension, for example "Plan_<guid>.ext".
            string rootPath = reg.DefaultPaths.LastUsedPath;
            string ext = writer.SupportedFileTypes[0].DefaultExtension;

            // Write options: do not make document backup copies
            writer.WriterOptions[WriterOption.WriteBackupDataKey] = false;

            foreach (Document doc in Application.DocList)
            {
               // Each document has its own try block, so one failure is logged and the loop goes
               // on with the next document.
               try
               {
                  if (doc == null)
                     continue;

                  // Unmodified documents are skipped; the returned list holds only the paths that
                  // were actually written.
                  if (doc.IsModified == false)
                     continue;

                  doc.PrepareForWriting();



                  string path = doc.DocumentFileName;
                  if (string.IsNullOrEmpty(path))
                  {
                     // create path by document name
                     // append root path
                     path = rootPath + System.IO.Path.DirectorySeparatorChar + doc.DocumentName;
                     // append document guid
                     path += "_" + doc.DocumentGuid.ToString();
                     // append extension
                     path += ext;
                  }
                  else
                  {
                     // split the existing path
                     string dir = System.IO.Path.GetDirectoryName(path);
                     string extension = System.IO.Path.GetExtension(path);
                     string name = System.IO.Path.GetFileNameWithoutExtension(path);
                     // An existing file is never overwritten; the GUID is inserted before the
                     // extension, so "C:\a\plan.ext" becomes "C:\a\plan_<guid>.ext".
                     path = dir + System.IO.Path.DirectorySeparatorChar + name;
                     // append document guid
                     path += "_" + doc.DocumentGuid.ToString();
                     // append extension
                     path += extension;
                  }

                  // write file in silent mode - do not give any messageboxes!
                  if (!string.IsNullOrEmpty(path))
                     if (writer.Write(doc, path, false))
                        savedDocs.Add(path);
               }
               catch (Exception ex2)
               {
                  Logging.Log(this, "Emergency save", ex2.Message, LoggingType.Error);
               }
            }

         }
         catch (Exception ex)
         {
            Logging.Log(this, "Emergency save", ex.Message, LoggingType.Error);
         }

         return savedDocs;
      }


      /// <summary>
      /// Close a document.
      /// </summary>
      /// <param name="owner"></param>
      /// <returns></returns>
      public bool CloseDocument(IWin32Window owner)
      {
         return CloseDocument(owner, Application.ActiveDocument);
      }

      /// <summary>
      /// Close a document.
      /// </summary>
      /// <param name="owner"></param>
      /// <param name="doc"></param>
      /// <returns></returns>
      public bool CloseDocument(IWin32Window owner, Document doc)
      {
         try
         {
            // The field is set before the save prompt, so code that runs during the prompt or the
            // closing event can tell through IsClosingDocument that this document is closing.
            _closingDoc = doc;
            // The save prompt receives the argument as given; if it is null, the prompt returns No
            // and the active document is then closed without being asked about.
            if (ShowSaveChanges(owner, doc) == DialogResult.Cancel)
               return false;

            if (doc == null) // no active document
               doc = Application.ActiveDocument;

            if (doc == null)
               return false;

            DocumentCancelEventArgs args = new DocumentCancelEventArgs(doc, null);
            OnDocumentClosing(args);

            if (args.Cancel)
               return false;

            // The document is marked unmodified before its views close, so closing the last view
            // does not prompt to save a second time.
            doc.SetDirtyFlag(false);

            // close all views related to this document
            IView[] views = new IView[doc.Views.Count];
            for (int i = 0; i < doc.Views.Count; ++i)
            {
               views[i] = doc.Views[i];
            }

            for (int i = 0; i < views.Length; i++)
            {
               Application.MDIParent.CloseView(views[i]);
            }
            
            return true;
         }
         finally
         {
            // The finally block clears the marker on every exit path, including a cancel or an
            // exception.
            _closingDoc = null;
         }
      }

      /// <summary>
      /// Return whether the given document is currently closing by a call to <see cref="CloseDocument(IWin32Window)"/>
      /// or <see cref="CloseDocument(IWin32Window, Document)"/>.
      /// </summary>
      /// <param name="doc"></param>
      /// <returns></returns>
      public bool IsClosingDocument(Document doc)
      {
         return _closingDoc == doc;
      }
      #endregion

      #region Window actions ==================================================

      /// <summary>
      /// Create a new 2D view.
      /// </summary>
      public void New2DView()
      {
         if (Application.ActiveDocument != null)
         {
            ViewMan viewMan = new ViewManTopView(Application.ActiveDocument, Matrix4.identityMatrix);
            IView view = Application.MDIParent.CreateView(Application.ActiveDocument,
                                                          viewMan, Application.ActiveFoil, false);
            if (view == null)
            {
               // error
               // CyDocument is not initialized!
               throw new BaseException("Document is not initialized!");
            }
            view.ViewMap.ViewFoil.FireAppliedData(null);

            // fire events
            ViewEventArgs args = new ViewEventArgs(view);
            OnViewCreated(args);
         }
      }

      /// <summary>
      /// Create a new 3D view.
      /// </summary>
      public void New3DView()
      {
         if (Application.ActiveDocument != null)
         {
            ViewMan viewMan = new ViewMan3D(Application.ActiveDocument);
            IView view = Application.MDIParent.CreateView(Application.ActiveDocument,
                                                          viewMan,
                                                          Application.ActiveFoil,
                                                          false);
            if (view == null)
            {
               // error
               // CyDocument is not initialized!
               throw new BaseException("Document is not initialized!");
            }
            view.ViewMap.ViewFoil.FireAppliedData(null);
            // fire events
            ViewEventArgs args = new ViewEventArgs(view);
            OnViewCreated(args);
         }
      }

      /// <summary>
      /// Create a new fullscreen 3D view.
      /// </summary>
      public void New3DFullscreenView()
      {
         if (Application.ActiveDocument != null)
         {
            ViewMan viewMan = new ViewMan3D(Application.ActiveDocument);
            IView view = Application.MDIParent.CreateView(Application.ActiveDocument,
                                                          viewMan,
                                                          Application.ActiveFoil,
                                                          true);
            if (view == null)
            {
               // error
               // CyDocument is not initialized!
               throw new BaseException("Document is not initialized!");
            }
         }
      }

      /// <summary>
      /// Create a new graphics view.
      /// </summary>
      /// <param name="activeView"></param>
      /// <param name="parentToolID"></param>
      public void NewGraphicsView(IView activeView, Guid parentToolID)
      {
         if (activeView == null || activeView.Document == null)
            return;

         // Graphics views are not created from a 3D view.
         if (activeView.ViewMap is ViewMap3D)
            return;

         try
         {
            IView newView = null;
            IView view = activeView;
            ViewMapGeo geoMap = null;

            ViewManGraphics viewMan = new ViewManGraphics(activeView.Document, null);
            // The view manager stays disabled while it is being set up and is enabled again in
            // finally, even after an error.
            bool undisposable = viewMan.Disable(true);

            try
            {
               BFoil foil = activeView.ActiveFoil;
               newView = Application.CreateView(activeView.Document, viewMan, foil, false);

               geoMap = newView.ViewMap as ViewMapGeo;
               // Returning here still runs the finally that enables the view manager, but
               // ViewCreated is not raised.
               if (geoMap == null)
                  return;

               // active foil has to be updated
               geoMap.ActiveFoil = geoMap.ViewFoil;

               // initialize graphics view
               viewMan.InitializeFromView(view);

               // setup initial view foil properties
               BView2D vf = geoMap.ViewFoil as BView2D;
               if (vf != null)
               {
                  string s = ResourceHelper.GetString("CyDoc_GraphicsView");
                  vf.ViewProps.ObjectName = s;
                  vf.ViewProps.Scale = viewMan.Scale;
                  vf.FireAppliedData(null);
               }
            }
            catch (Exception exc)
            {
               Logging.Log(null, "Error while creating a graphics view!", exc, LoggingType.Error);
            }
            finally
            {
               viewMan.Enable(false);
            }

            // view is not bounded to ModelSpace

            if (newView != null)
            {
               // fire ViewCreated event
               ViewEventArgs eventArgs = new ViewEventArgs(newView);
               OnViewCreated(eventArgs);
            }

            if (geoMap != null)
            {
               geoMap.ShowAll();
            }
         }
         catch (Exception exc)
         {
            Logging.Log(null, "Error while creating a graphics view!", exc, LoggingType.Error);
         }
      }

      /// <summary>
      /// Create a new perspective view.
      /// </summary>
      /// <param name="activeView"></param>
      /// <param name="parentToolID"></param>
      public void NewPerspectiveView(IView activeView, Guid parentToolID)
      {
         if (activeView == null || activeView.Document == null)
            return;

         ViewMapGeo geoMap = activeView.ViewMap as ViewMapGeo;
         if (geoMap == null)
            return;

         try
         {
            // Default angle and slope are both -30 degrees; No keeps them, Yes takes them from the
            // 3D view centre, and Cancel stops.
            double viewAngle = Util.DegreesToRadians(-30);
            double slope = Util.DegreesToRadians(-30);

            if (Application.ActiveViewMan is ViewMan3D)
            {
               //
               // Perspective view activated from 3D view
               //

               string message = ResourceHelper.GetString("CyDoc_MsgMatchPerspectiveView");
               string caption = ResourceHelper.GetString("CyDoc_MsgCaptionMatchPerspectiveView");
               DialogResult res = MessageBox.Show(message, caption,
                                                  MessageBoxButtons.YesNoCancel,
                                                  MessageBoxIcon.Question,
                                                  MessageBoxDefaultButton.Button1);
               if (res == DialogResult.Yes)
               {
                  // user agrees, so calculate current viewAngle and slope
                  Point middleCenter = new Point(geoMap.ViewForm.ClientSize.Width / 2, activeView.ViewMap.ViewForm.ClientSize.Height / 2);
                  Ray viewRay = geoMap.GetViewRay(middleCenter);
                  Vector2 planarPart = new Vector2(viewRay.direction.x, viewRay.direction.y);
                  // A nearly vertical view ray has no horizontal direction, so the view angle is
                  // set to 0 and the slope comes only from the Z sign, giving plus or minus 90
                  // degrees.
                  if (planarPart.Length < 1e-05)
                  {
                     viewAngle = 0;
                     slope = Util.Atan2(viewRay.direction.z, 0);
                  }
                  else
                  {
                     // calculate angle
                     viewAngle = Util.Atan2(viewRay.direction.x, viewRay.direction.y);
                     // calculate slope
                     slope = Util.Atan2(viewRay.direction.z, planarPart.Length);
                  }
               }
               else if (res == DialogResult.Cancel)
               {
                  return;
               }
            }

            // open dialog
            PerspectiveDialog dlg = new PerspectiveDialog();
            dlg.ViewAngle = viewAngle;
            dlg.Slope = slope;
            dlg.RefreshValues();

            if (dlg.ShowDialog() == DialogResult.OK)
            {
               // now create perspective view
               Matrix4 perspStdDefMatrix = new Matrix4();
               // The axes are mapped first, then the slope tilt is applied, then the rotation by
               // view angle about Z; changing the order changes the resulting camera.
               perspStdDefMatrix.SetCoordinateSystem(new Vector3(0, 0, 0), new Vector3(1, 0, 0), new Vector3(0, 1, 0), new Vector3(0, 0, -1));
               perspStdDefMatrix *= Matrix4.RotationX(0, -1);
               perspStdDefMatrix *= Matrix4.RotationX(-dlg.Slope);
               perspStdDefMatrix *= Matrix4.RotationZ(dlg.ViewAngle);

               // Fixed section box with a corner at (-500,-500,500) and edges 1000 along X and
               // 1000 down Z.
               SectionData sectionData = new SectionData(new SectionBox(new Vector3(-500, -500, 500), new Vector3(1000, 0, 0), new Vector3(0, 0, -1000)));
               ViewManSection viewMan = new ViewManSection(activeView.Document, perspStdDefMatrix, sectionData);
               bool undisposable = viewMan.Disable(true);

               IView newView = null;
               ViewMapGeo newViewGeoMap = null;

               try
               {
                  Visibility viewVis = viewMan.ViewVisibilities;
                  Visibility activeViewVis = activeView.ViewMap.ViewMan.ViewVisibilities;

                  viewVis.SetAllFoilsVisible();
                  viewVis.SetAllTypesVisible();

                  // The new view starts with everything visible and then copies the active view's
                  // foil and type exclusions.
                  viewVis.ExcludedFoils.AddRange(activeViewVis.ExcludedFoils);
                  viewVis.ExcludedBaseObjectTypes.AddRange(activeViewVis.ExcludedBaseObjectTypes);

                  BFoil foil = activeView.ActiveFoil;
                  viewMan.HiddenLineRemoval = false;

                  newView = Application.CreateView(activeView.Document, viewMan, foil, false);
                  newViewGeoMap = newView.ViewMap as ViewMapGeo;

                  BView2D newViewFoil = null;
                  if (newViewGeoMap != null)
                     newViewFoil = newViewGeoMap.ViewFoil as BView2D;

                  if (newViewFoil != null)
                  {
                     // setup initial view foil properties
                     string s = ResourceHelper.GetString("CyDoc_MsgCaptionMatchPerspectiveView");
                     newViewFoil.ViewProps.ObjectName = s;
                     newViewFoil.FireAppliedData(null);
                  }
               }
               catch (Exception exc)
               {
                  Logging.Log(null, "Error while creating perspective view!", exc, LoggingType.Error);
               }
               finally
               {
                  viewMan.Enable(false);
               }

               // view is not bounded to ModelSpace

               if (newView != null)
               {
                  // fire ViewCreated event
                  ViewEventArgs args = new ViewEventArgs(newView);
                  OnViewCreated(args);
               }

               if (newViewGeoMap != null)
               {
                  newViewGeoMap.ShowAll();
               }
            }
         }
         catch (Exception exc)
         {
            Logging.Log(null, "Error while creating perspective view!", exc, LoggingType.Error);
         }
      }

      /// <summary>
      /// Create a customized view.
      /// </summary>
      /// <param name="doc"></param>
      /// <param name="viewMan"></param>
      /// <param name="viewFoil"></param>
      /// <param name="icon"></param>
      public void NewCustomView(Document doc, ViewMan viewMan, BView viewFoil, Icon icon)
      {
         if (doc == null)
            throw new BaseArgumentNullException("Document context");
         if (viewMan == null)
            throw new BaseArgumentNullException("ViewManager");
         if (viewFoil == null)
            throw new BaseArgumentNullException("ViewFoil");

         // The view manager and foil are registered with the document before the view is built,
         // because the view is recreated from the foil's GUID.
         doc.AddViewMan(viewMan);
         doc.AddFoil(viewFoil, true);

         try
         {
            IView view = Application.MDIParent.RecreateView(doc, viewMan, Guid.Empty, null, viewFoil.ObjectGuid, viewFoil);

            viewFoil.OnCustomViewCreation(view);

            // Setting the customized icon
            if (icon != null)
            {
               Form curView = view.ViewMap.ViewForm;
               if (curView != null)
                  curView.Icon = icon;
            }

            view.ViewMap.ViewFoil.FireAppliedData(null);

            // fire ViewCreated event
            ViewEventArgs args = new ViewEventArgs(view);
            OnViewCreated(args);

         }
         catch (Exception exc)
         {
            Logging.Log(null, "Error while creating custom view!", exc, LoggingType.Error);
         }
      }

      #endregion

      #endregion

      #region Private members =================================================

      /// <summary>
      /// Check whether the document was modified.
      /// </summary>
      /// <param name="owner"></param>
      /// <param name="doc"></param>
      /// <returns></returns>
      internal static DialogResult ShowSaveChanges(IWin32Window owner, Document doc)
      {
         DialogResult result = DialogResult.No;
         if (doc == null)
            return result;
         
         if (doc.IsModified)
         {
            string caption = doc.DocumentName;
            string message = string.Format(ResourceHelper.GetString("CyDoc_MsgSaveChanges"), doc.DocumentName);

            result = MessageBox.Show(owner,
                                     message, 
                                     caption, 
                                     MessageBoxButtons.YesNoCancel,
                                     MessageBoxIcon.Question);

            if (result == DialogResult.Yes)
            {
               // If the save fails or is cancelled, the result becomes Cancel, so the caller keeps
               // the document open.
               if (!Application.DocManager.SaveDocument(owner, doc, false))
                  result = DialogResult.Cancel;
            }
            else if (result == DialogResult.No)
            {
               // Choosing No clears the modified flag so later checks do not ask again for the
               // same document.
               doc.SetDirtyFlag(false);
            }
         }
         return result;
      }

      /// <summary>
      /// Document is closing.
      /// </summary>
      /// <param name="doc"></param>
      internal void OnDocumentClosed(Document doc)
      {
         try
         {
            // The marker stays set only while Dispose runs, so code called during disposal sees
            // the document as closing.
            _closingDoc = doc;
            doc.Dispose();
            _closingDoc = null;

            // The document is removed from the list before DocumentClosed is raised, so the
            // handler sees a count of zero when this was the last document.
            Application.DocList.Remove(doc);

            DocumentEventArgs e = new DocumentEventArgs(doc);
            OnDocumentClosed(e);
         }
         finally
         {
            _closingDoc = null;
         }
      }

      /// <summary>
      /// Create a document.
      /// </summary>
      /// <returns></returns>
      private static Document Create()
      {
         Document doc = new Document();
         // The document is added to the list right away, so the duplicate-GUID check and other
         // list users see it before setup is finished.
         int count = Application.DocList.Add(doc);
         return doc;
      }

      /// <summary>
      /// Try to open a document from the given file.
      /// </summary>
      /// <param name="fileName"></param>
      /// <param name="loader"></param>
      /// <returns></returns>
      private bool TryOpen(string fileName, IDocumentLoader loader)
      {
         System.ComponentModel.EventHandlerList events = new System.ComponentModel.EventHandlerList();
         // Only these two events are passed to the loader; the remaining document events are
         // raised here after loading.
         events.AddHandler("DocumentLoading", new DocumentCancelEventHandler(OnDocumentLoading));
         events.AddHandler("DocumentDeserialized", new DocumentEventHandler(OnDocumentDeserialized));

         // This method uses the TORVOLIO document loader to load the document.
         Document doc = loader.Load(fileName, events);

         // A null document with an empty bug stack means the loader has already shown its own
         // message, so nothing more is shown and false is returned.
         if (doc == null)
         {
            if (loader.BugStack.Exceptions.Count == 0)
            {
               // return false, Load already invoked a message box,
               // if a file could not be opened!
               return false;
            }

            // if a fatal error happens, then there are some Exceptions in the
            // bugStack - and we have to show a messagebox

            MessageBox.Show(loader.BugStack.ComposeMessage(ResourceHelper.GetString("CyDoc_DocumentOpenErrorMsg")),
               ResourceHelper.GetString("CyGeneral_ErrorCaption"),
               MessageBoxButtons.OK,
               MessageBoxIcon.Error);
            // A load that failed with recorded exceptions still returns true after showing the
            // composed error, so callers treat it as handled.
            return true;
         }

         // Non-fatal problems are shown as a warning, but the document is still added and opened.
         if (loader.BugStack.HasErrors)
         {
            MessageBox.Show(loader.BugStack.ComposeMessage(ResourceHelper.GetString("CyDoc_DocumentOpenWarningMsg")),
               ResourceHelper.GetString("CyGeneral_ErrorCaption"),
               MessageBoxButtons.OK,
               MessageBoxIcon.Warning);
         }

         // add document
         int count = Application.DocList.Add(doc);

         DocumentEventArgs args = new DocumentEventArgs(doc);
         OnDocumentLoaded(args);

         // set file name in the main window title
         Application.MDIParent.UpdateTitleBar();

         return true;
      }

      /// <summary>
      /// Create a new foil.
      /// </summary>
      /// <param name="doc"></param>
      /// <param name="foilType"></param>
      /// <returns></returns>
      private static BFoil CreateFoil(Document doc, Type foilType)
      {
         return CreateFoil(doc, foilType, ResourceHelper.GetString("CyBaseFoil_Name"));
      }

      /// <summary>
      /// Create a new BFoil object. If foilType == null, then BFoil type, otherwise
      /// the given type will be used to instanciate a new object of the given type
      /// associated with the document. The foil will own a <see cref="WorkingPlane"/>  object,
      /// which is allocated using the given name. However the working plane
      /// object can be renamed later without any side effects.
      /// </summary>
      /// <param name="doc"></param>
      /// <param name="foilType"></param>
      /// <param name="name"></param>
      /// <returns></returns>
      private static BFoil CreateFoil(Document doc, Type foilType, string name)
      {
         // setup foil item
         WorkingPlane workingPlane = new WorkingPlane(name);

         BFoil newFoil;
         // Any type that is not one of the two known foil types, including null, produces a plain
         // BFoil; the name is not passed to a shell foil.
         if (foilType == typeof(BFoilInternal))
            newFoil = new BFoilInternal(doc, name, workingPlane);
         else if (foilType == typeof(BFoilShell))
            newFoil = new BFoilShell(doc, workingPlane);
         else
         {
            newFoil = new BFoil(doc, name, workingPlane);
         }
         return newFoil;
      }

      /// <summary>
      /// If forceSaveAs is set then the document file name always will be asked using SaveAs dialog
      /// and the document will be stored in the specified file.
      /// If the path is specified in doc then a document writer will be invoked
      /// to write the document (overwrite the existing file) to disk.
      /// If the path has not been specified yet then forceSave has to be set by the caller.
      /// </summary>
      /// <param name="owner"></param>
      /// <param name="doc"></param>
      /// <param name="forceSaveAs"></param>
      /// <returns></returns>
      private bool TrySave(IWin32Window owner, Document doc, bool forceSaveAs)
      {
         // In a demo build nothing is written, and returning true counts as handled, so
         // SaveDocument reports false without showing an error message.
         if (Application.Version.IsDemo)
            return true;

         if (doc == null)
            throw new BaseArgumentNullException("Document context");
         bool handled = false;
         bool docWritten = false;

         // get the io register for the TORVOLIO Document type
         IORegister reg = IOManager.IORegistry[CyFileType.TORVOLIODocument];

         IDocumentWriter writer = null;

         // do not show save as dialog if the doc file has been saved before!
         if (!forceSaveAs)
         {
            // check wheter file exist
            if (File.Exists(doc.DocumentFileName))
               writer = reg.Writers[0] as IDocumentWriter;
         }

         // if writer is still null then there is not file name associated
         // with doc therefore use the projectManager to show a save as dialog

         if (writer == null)
         {
            // DocumentBeforeWriting runs before the Save As dialog, so its handlers can change the
            // file name that is offered to the user.
            DocumentEventArgs args = new DocumentEventArgs(doc);
            OnDocumentBeforeWriting(args);

            string path = args.Document.DocumentFileName; 
            
            if (Application.Settings.General.UseWindowsFileDialog)
            {
               // The Windows save dialog is created once and reused; its initial folder and file
               // name are set again on every call.
               if (mSaveFileDialog == null)
               {
                  FileTypeDescription fileType = reg.LoadableFileTypes[0] as FileTypeDescription;
                  mSaveFileDialog = new SaveFileDialog();
                  mSaveFileDialog.Title = reg.LocalizedFileTypeName;
                  mSaveFileDialog.Filter = String.Format("{0} (*{1})|*{1}", fileType.Description, fileType.DefaultExtension);
                  mSaveFileDialog.RestoreDirectory = false;
               }

               mSaveFileDialog.InitialDirectory = reg.DefaultPaths.LastUsedPath;
               if (string.IsNullOrEmpty(mSaveFileDialog.InitialDirectory))
                  mSaveFileDialog.InitialDirectory = reg.DefaultPaths.GetUserPath();

               if (!string.IsNullOrEmpty(path))
                  mSaveFileDialog.FileName = System.IO.Path.GetFileName(path);


               if (mSaveFileDialog.ShowDialog() == DialogResult.OK)
               {
                  // use the first writer!
                  writer = reg.Writers[0] as IDocumentWriter;

                  DocumentCancelEventArgs argsCancel = new DocumentCancelEventArgs(doc, null, mSaveFileDialog.FileName);
                  OnDocumentWriting(argsCancel);

                  if (argsCancel.Cancel)
                  {
                     handled = true;
                  }
                  else if (writer != null)
                  {
                     // PrepareForWriting is called here only for Save As. The plain save path
                     // writes without calling it.
                     if (forceSaveAs)
                        doc.PrepareForWriting();

                     docWritten = TryWrite(writer, doc, mSaveFileDialog.FileName);

                     // set file name in the main window title
                     if (docWritten)
                        Application.MDIParent.UpdateTitleBar();
                  }

                  // save last used path
                  if (reg != null)
                     reg.DefaultPaths.LastUsedPath = System.IO.Path.GetDirectoryName(mSaveFileDialog.FileName);
               }
               else
               {
                  handled = true;
               }
            }
            else
            {
               CySaveFileDialog dlg = new CySaveFileDialog(CyFileType.TORVOLIODocument, reg.Writers, path);
               if (dlg.ShowDialog(owner) == DialogResult.OK)
               {
                  // Display a cancel-able event!
                  DocumentCancelEventArgs argsCancel = new DocumentCancelEventArgs(doc, null);
                  OnDocumentWriting(argsCancel);

                  if (argsCancel.Cancel) // canceled
                  {
                     handled = true;
                  }
                  else
                  {
                     writer = dlg.ChosenWriter as IDocumentWriter;

                     if (writer != null)
                     {
                        if (forceSaveAs)
                           doc.PrepareForWriting();

                        docWritten = TryWrite(writer, doc, dlg.ChosenFile);

                        // set file name in the main window title
                        if (docWritten)
                           Application.MDIParent.UpdateTitleBar();
                     }
                  }
               }
               else
               {
                  // the user cancels writing a document
                  handled = true;
               }
            }
         }
         else // file name has been specified with doc
         {
            DocumentCancelEventArgs argsCancel = new DocumentCancelEventArgs(doc, null);
            OnDocumentWriting(argsCancel);
            if (argsCancel.Cancel) // canceled
            {
               handled = true;
            }
            else
            {
               docWritten = TryWrite(writer, doc, doc.DocumentFileName);
            }
         }

         // Handled stays false on a completed write attempt, whether it succeeded or failed, and
         // also when no writer was found; the messages below only appear if the writer reports
         // errors or is missing.
         if (!handled) // an error happend
         {
            if (writer == null)
            {
               DialogResult res = MessageBox.Show(owner,
                  ResourceHelper.GetString("CyDoc_NoWriterRegisteredMsg"),
                  ResourceHelper.GetString("CyGeneral_ErrorCaption"),
                  MessageBoxButtons.OK,
                  MessageBoxIcon.Error);
            }
            else if (writer.BugStack.HasErrors)
            {
               if (writer.BugStack.ProcessAborted)
               {
                  // at least one exception
                  if (writer.BugStack.Exceptions.Count > 0)
                  {
                     DialogResult res = MessageBox.Show(writer.BugStack.ComposeMessage(ResourceHelper.GetString("CyDoc_DocumentSaveErrorMsg")),
                        ResourceHelper.GetString("CyGeneral_ErrorCaption"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                  }
               }
               else // some warnings
               {
                  DialogResult res = MessageBox.Show(writer.BugStack.ComposeMessage(ResourceHelper.GetString("CyDoc_DocumentSaveWarningMsg")),
                     ResourceHelper.GetString("CyGeneral_ErrorCaption"),
                     MessageBoxButtons.OK,
                     MessageBoxIcon.Warning);
               }
            }
         }

         // The modified flag is cleared and DocumentWritten is raised only after a confirmed,
         // non-empty write.
         if (docWritten) // after save!
         {
            //after saving everything was fine
            doc.SetDirtyFlag(false);

            DocumentEventArgs args = new DocumentEventArgs(doc);
            OnDocumentWritten(args);
         }

         // Handled is true when the user or a DocumentWriting handler cancels, so SaveDocument
         // then returns false; a completed write returns false here, so SaveDocument returns true.
         return handled; // if handled is false, then an error happend!
      }

      /// <summary>
      /// Try to write a document to disk. The method creates a backup copy of the original file
      /// and restores it if some error happened. The method returns true if everything was
      /// is fine.
      /// </summary>
      /// <param name="writer"></param>
      /// <param name="doc"></param>
      /// <param name="path"></param>
      /// <returns></returns>
      private static bool TryWrite(IDocumentWriter writer, Document doc, string path)
      {
         // A file that already exists at the target is moved aside first, so a failed or empty
         // write can be rolled back by moving it back; a new file has no backup and nothing to
         // restore.
         string backupPath = null;
         // make a backup copy of the original file if the file exist
         if (File.Exists(path))
         {
            // give the file the default backup extension
            backupPath = System.IO.Path.ChangeExtension(path, Torvolio.PrilaZo.Configuration.CyConfig.DefaultBackupExtension);
            // delete, if backup file exists before
            File.Delete(backupPath);
            // copy the currently saved data into the Backup file
            File.Move(path, backupPath);
         }

         // try to write the file
         bool docWritten = writer.Write(doc, path, true);

         // Only when a backup exists can a failure be undone; for a new path a failed write leaves
         // whatever the writer produced in place.
         if (backupPath != null)
         {
            if (docWritten)
            {
               // Check for content
               FileInfo fi = new FileInfo(path);
               // A zero-length file counts as a failed write even when the writer reports success;
               // the original is restored and false is returned, so the document stays modified.
               if (fi.Length == 0)
               {
                  // Writing was not successful!!! Restore the original file!
                  File.Delete(path); // delete the empty or invalid file 
                  File.Move(backupPath, path); // restore original from backup

                  // Display a message box
                  DialogResult res = MessageBox.Show(ResourceHelper.GetString("CyDoc_DocumentFileEmptyErrorMsg"),
                     ResourceHelper.GetString("CyGeneral_ErrorCaption"),
                     MessageBoxButtons.OK,
                     MessageBoxIcon.Error);
                  docWritten = false;
               }
            }
            else
            {
               // Writing was not successful!!! Restore the original file!
               File.Delete(path); // delete the invalid file
               // The failed output is deleted before the backup is moved back, because File.Move
               // does not overwrite an existing target.
               File.Move(backupPath, path); // restore original from backup

               // Display a message box
               DialogResult res = MessageBox.Show(ResourceHelper.GetString("CyDoc_DocumentFileEmptyErrorMsg"),
                  ResourceHelper.GetString("CyGeneral_ErrorCaption"),
                  MessageBoxButtons.OK,
                  MessageBoxIcon.Error);
            }
         }

         return docWritten;
      }

      #endregion

      #region Global members ==================================================

      /// <summary>
      /// Holds at most one document at a time; IsClosingDocument compares against this single
      /// field.
      /// </summary>
      private Document _closingDoc = null;

      #endregion

   }
}
