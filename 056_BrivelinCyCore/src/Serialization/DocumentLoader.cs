/*
 * Reads a chunked document file and rebuilds a Document from it: the document chunk, then foil
 * chunks, then group and object chunks are each deserialized with the shared default formatter and
 * attached to the document or to the most recently read foil, so chunk order decides ownership.
 * Material, texture and string chunks are decoded along the way, and materials are linked to
 * textures and names only after all chunks are read. Several passes follow: reference
 * reconstruction, solid geometry, deserialization-finished callbacks, removal of empty view
 * managers, the load-finished event and refilling of visible views. Errors go to a bug stack
 * instead of escaping. A progress dialog's cancel button sets a flag that PollCancelAndThrow turns
 * into an abort exception at the next poll.
 */
using System;
using System.IO;
using System.Windows.Forms;
using System.Collections;
using System.ComponentModel;
using System.Runtime.Serialization;
using System.Collections.Generic;
using System.Runtime.Serialization.Formatters.Binary;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyGUI;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo.Globalization;
using Torvolio.PrilaZo.Serialization;

using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;

using DictionaryEntry = Torvolio.PrilaZo.Globalization.DictionaryEntry;

namespace Torvolio.CyCore.Serialization
{
    /// <summary>
    /// Serializer class used to create or open CYP documents.
    /// </summary>
	public class DocumentLoader : IDocumentLoader
	{
		#region PRIVATE_MEMBERS
        /// <summary>
        /// Filled once in the constructor and returned by SupportedFileTypes; readonly keeps the
        /// same list instance for the loader's lifetime.
        /// </summary>
        private readonly FileTypeDescriptionList supportedFileTypes;
        /// <summary>
        /// Holds materials and string entries read from chunks, so they can be linked after every
        /// chunk of the file has been read; cleared at the start of each stream load.
        /// </summary>
        private readonly ReconstructBuffer reconstructBuffer = new ReconstructBuffer();
        /// <summary>
        /// Errors of the current load; reset at the start of each Load call and flagged as aborted
        /// when a load fails or is cancelled, so a caller that gets null can inspect why.
        /// </summary>
        private readonly ExceptionStack bugStack = new ExceptionStack();
        /// <summary>
        /// Created anew for each stream load and closed in that load's finally block;
        /// ReconstructBuffer reaches it through ProgressDlg.
        /// </summary>
        private CyProgressDialog progressDlg;
        /// <summary>
        /// Set by the dialog's cancel event and read by PollCancelAndThrow; reset to false at the
        /// start of each stream load.
        /// </summary>
        private bool cancel = false;
        /// <summary>
        /// Static, so shared by all loaders; set only while CloseDocumentViews runs, so
        /// IsClosingDocument can tell other code that this document's views are being closed.
        /// </summary>
        private static Document closeDocument;
		#endregion

		#region PUBLIC_INTERFACE
		/// <summary>
		/// Creates an instance of the DocumentLoader class.
		/// </summary>
		public DocumentLoader()
        {
            // Capacity of one fits the single file type added below.
            this.supportedFileTypes = new FileTypeDescriptionList(1);

            // Registers the one document file type, pairing a localized description with the
            // product header TorvolioFile uses.
            int i = this.supportedFileTypes.Add(new FileTypeDescription(ResourceHelper.GetString("Core.IO.DocFileType"), TorvolioFile.FileHeaderProduct));
        }
        
        /// <summary>
        /// Name of the serializer.
        /// </summary>
        public virtual string Name
        {
            get
            {
                return "DocumentLoader";
            }
        }

        /// <summary>
        /// List of supported file types.
        /// </summary>
        public virtual FileTypeDescriptionList SupportedFileTypes
        {
            get
            {
                return this.supportedFileTypes;
            }
        }


        /// <summary>
        /// Creates a standard PreviewInfo object out of a document file specified.
        /// </summary>
        /// <param name="file">document file to create preview specified as absolute path and filename.</param>
        /// <returns>document preview info object</returns>
       	public PreviewInfo CreatePreviewInfo(string file)
		{
			// Preview creation is handed to TorvolioFile with the document file type; no loader
			// state is used or changed.
			return TorvolioFile.CreatePreviewInfo(file, CyFileType.Document);
		}

        /// <summary>
        /// Signature is the CyChunk ID to be used when loading the data.
        /// </summary>
        public FourCC Signature
        {
            get
            {
                // The file-head chunk ID that marks a file as a document file.
                return TorvolioChunkIDs.CYG_CHUNK_ID_CYP_FILEHEAD;
            }
        }

        /// <summary>
        /// The minimum supported file version.
        /// </summary>
        public int VersionHigh
        {
            get
            {
                return 0;//0
            }
        }

        /// <summary>
        /// Minor part of the minimum version; with VersionHigh it gives 0.6.
        /// </summary>
        public int VersionLow
        {
            get
            {
                return 6;//6
            }
        }

        /// <summary>
        /// Errors of the most recent load, filled through ProcessException; read it after Load
        /// returns null.
        /// </summary>
        public ExceptionStack BugStack
        {
            get
            {
                return this.bugStack;
            }
        }

        /// <summary>
        /// Loads a new document from the specified file.
        /// </summary>
        /// <param name="fileName">document file to load specified as absolute path and filename.</param>
        /// <param name="documentDelegates">document event delegates for progress handling</param>
        /// <returns>a new instance of the loaded document if successful, <see langword="null"/> otherwise.</returns>
        public virtual Document Load(string fileName, EventHandlerList documentDelegates)
        {
            // Declared outside the try so the catch can close the stream if the failure came after
            // it was opened.
            Stream inStream = null;
            // Clears errors of an earlier load so a missing-file error is the only entry.
            this.bugStack.Reset();
            try
            {
                // A missing file becomes a user exception with a localized header and message; the
                // catch below records it like any other failure.
                if (!File.Exists(fileName))
                {
                    throw new BaseUserException(ResourceHelper.GetString("Exception.FileNotFoundHeader.Exception"),
                                                string.Format(ResourceHelper.GetString("Exception.FileNotFoundMessage.Exception"),
                                                              ResourceHelper.GetString("Core.IO.BrivelinDocFile"),
                                                              Environment.NewLine,
                                                              fileName));
                }
                // FileShare.Read lets other readers open the file while it loads but keeps writers
                // out.
                inStream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);
                // The base stream overload catches its own errors and reports them through null
                // and the bug stack, so the catch here mostly handles failures of the existence
                // check and of opening the file.
                Document newDoc = this.Load(inStream, documentDelegates);
                inStream.Close();

                if (newDoc != null)
                {
                    // Only a loaded document gets the path; the stream overload has no name to
                    // set.
                    newDoc.DocumentFileName = fileName;
                }
                return newDoc;
            }
            catch (Exception e)
            {
                // Any failure is logged, pushed onto the bug stack and marked as aborted before
                // the stream is closed and null returned.
                Logging.Log(this, "Load: ", e, LoggingType.Error);
                this.ProcessException(e);
                this.bugStack.ProcessAborted = true;
                if (inStream != null)
                {
                    inStream.Close();
                }
                return null;
            }
            finally
            {
                // Runs after success and failure alike.
                GC.Collect();
                GC.WaitForPendingFinalizers(); // to have a small memory profile during step by step improvements in c++
            }
        }

        /// <summary>
        /// Loads a new document from an open stream.
        /// </summary>
        /// <param name="inStream">open stream containing serialized document data.</param>
        /// <param name="documentDelegates">document event delegates for progress handling</param>
        /// <returns>a new instance of the loaded document if successful, <see langword="null"/> otherwise.</returns>
        public virtual Document Load(Stream inStream, EventHandlerList documentDelegates)
        {
            // Restored on veto, cancel or error so the caller's stream is left where it was; after
            // success the position stays behind the data read.
            long oldInStreamPosition = inStream.Position;
            this.bugStack.Reset();

            // Stays null until the document chunk is read; foil and group chunks met before that
            // make LoadBFoil and LoadBGroup throw, which aborts the load.
            Document doc = null;

            // Progress ohne Document
            this.cancel = false;
            // Modeless dialog owned by the MDI window; its cancel button only sets the flag, so
            // cancelling takes effect at the next PollCancelAndThrow call.
            this.progressDlg = new CyProgressDialog();
            this.progressDlg.Text = ResourceHelper.GetString("Core.IO.ProgressLoadingDocument");
            this.progressDlg.OverallText = ResourceHelper.GetString("Core.IO.ProgressLoadingDocumentOverall");
            this.progressDlg.ShowBothBars = false;
            this.progressDlg.CancelClicked += new EventHandler(this.CancelPressedHandler);
            this.progressDlg.Show(Application.MDIWindow);

            // Counts foils attached to the document; with the next counter it sizes the progress
            // maxima of the later passes.
            int childFoilIndex;
            // Counts groups and base objects attached to foils, whichever foil they went to.
            int childGroupEltsIndex;
            SerializationContext desserContext;
            StreamingContext currentContext;
            int counter;

            // Always the most recently read foil; every following group or object chunk is
            // attached to it.
            BFoil newFoil = null;
            BGroup newGroup = null;
            BaseObject newObj = null;
            try
            {
                // Init static dictionaries
                this.reconstructBuffer.InitStaticDictionaries();

                childFoilIndex = 0;
                childGroupEltsIndex = 0;
                
                using (TorvolioFile cygFile = new TorvolioFile())
                {
                    // Copy the stream, because of header analysis and inserting items in chunks
                    if (cygFile.Read(inStream) == false)
                    {
                        throw new BaseException(ResourceHelper.GetString("Core.Exception.NoFileData"));
                    }

                    // The default formatter is shared, and its SerializationContext is filled with
                    // this loader and the file's version so that objects being deserialized can
                    // call CheckFileVersion; the writer is cleared for the duration.
                    currentContext = Util.DefaultFormatter.Context;
                    desserContext = currentContext.Context as SerializationContext;
                    if (desserContext != null)
                    {
                        desserContext.CurrentLoader = this;
                        desserContext.CurrentWriter = null;
                        desserContext.FileVersionHigh = cygFile.Header.VersionHigh;
                        desserContext.FileVersionLow = cygFile.Header.VersionLow;
                    }

                    // One-based, so the dialog shows "1 of n" for the first chunk.
                    counter = 1;
                    this.progressDlg.OverallMaximum = cygFile.Chunks.Count;
                    // Polled once before the first chunk so a cancel pressed while the file was
                    // being read stops here.
                    this.PollCancelAndThrow();

                    foreach (FileChunk chunk in cygFile.Chunks)
                    {
                        this.progressDlg.OverallValue = counter;
                        this.PollCancelAndThrow();

                        this.progressDlg.OverallText = string.Format(ResourceHelper.GetString("CyGUI.Progress.OverallText"), ResourceHelper.GetString("Core.IO.BrivelinDocFile"), counter, cygFile.Chunks.Count);
                        this.PollCancelAndThrow();

                        // Chunks with an unlisted ID are skipped but still advance the progress
                        // counter.
                        if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_DOC)
                        {
                            // LoadDocument returns null after recording the error, and that null
                            // is turned into an exception so the whole load aborts.
                            doc = LoadDocument(chunk, cygFile.Header);

                            if (doc == null)
                            {
                                throw new BaseNullReferenceException(ResourceHelper.GetString("Core.IO.DocumentIsNull"));
                            }
                            else
                            {
                                DocumentCancelEventArgs e = new DocumentCancelEventArgs(doc, this.bugStack);
                                // Subscribers can veto the load once the document object exists
                                // but before any content is attached; a veto returns null without
                                // flagging the bug stack or closing views, while the finally still
                                // closes the dialog.
                                DocumentCancelEventHandler handler = documentDelegates[Const.EvDocumentCancelBeforeLoadDocument] as DocumentCancelEventHandler;
                                if (handler != null)
                                {
                                    handler(e);
                                }
                                //if canceled, stop loading
                                if (e.Cancel)
                                {
                                    inStream.Position = oldInStreamPosition;
                                    return null;
                                }
                            }
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_BFOIL)
                        {
                            // A foil failing with a SerializationException comes back as a
                            // BFoilBlackBox, so only other failures, or a missing document, lead
                            // to the exception below.
                            newFoil = this.LoadBFoil(chunk, doc);
                            if ((newFoil != null) && (doc != null))
                            {
                                newFoil.Document = doc;
                                // Foils become children of the document group, in file order.
                                doc.DocumentGroup.AddBaseObject(newFoil);
                                childFoilIndex++;
                            }
                            else
                            {
                                throw new BaseNullReferenceException(ResourceHelper.GetString("Core.IO.FoilNullException"));
                            }
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_BGROUP)
                        {
                            // A failed group, or one read before any foil, is dropped without
                            // aborting; its error stays in the bug stack.
                            newGroup = this.LoadBGroup(chunk, doc);
                            if ((newGroup != null) && (newFoil != null))
                            {
                                newGroup.Document = doc;
                                newFoil.AddBaseObject(newGroup);
                                childGroupEltsIndex++;
                            }
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_BASEOBJECT)
                        {
                            // Objects go to the latest foil, like groups.
                            newObj = this.LoadBaseObject(chunk);
                            if ((newObj != null) && (newFoil != null))
                            {
                                newObj.Document = doc;
                                newFoil.AddBaseObject(newObj);
                                childGroupEltsIndex++;
                            }
                            else
                            {
                                // An object that could not be loaded is kept as raw chunk data in
                                // the foil's objectBlackBox so its data stays with the foil; with
                                // no foil read yet the chunk is dropped.
                                if (newFoil != null)
                                {
                                    if (newFoil.objectBlackBox == null)
                                    {
                                        newFoil.objectBlackBox = new FileChunkList();
                                    }

                                    // The clone, not the chunk owned by cygFile, is stored and
                                    // also attached to the latest recorded error.
                                    FileChunk c = (FileChunk)chunk.Clone();

									// copy chunk for deferred loading
									if (this.bugStack.Exceptions != null)
                                    {
                                        if (this.bugStack.Exceptions.Count > 0)
                                        {
                                            // Peek reads the most recently pushed error without
                                            // removing it; if it is a document error it is given
                                            // the foil and the chunk so the failed object can be
                                            // traced later.
                                            IDocumentException bbe = this.bugStack.Exceptions.Peek() as IDocumentException;
											if (bbe != null)
											{
												bbe.Foil = newFoil;
												bbe.FileChunk = c;
											}
                                        }
                                    }
									
                                    int index = newFoil.objectBlackBox.Add(c);
                                }
                            }
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_MATERIAL)
                        {
                            // Materials are decoded now but linked to textures and names only in
                            // FlushStrings, after every chunk has been read, so texture and string
                            // chunks later in the file can still be used.
                            MI mi = new MI();
                            mi.m = CygFile.DecodeMaterialChunk(chunk, out mi.diffuseTextureGUID, out mi.ambientTextureGUID, out mi.normalMapTextureGUID, out mi.nameGUID, true, out _);
                            int index = this.reconstructBuffer.Materials.Add(mi);
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_TEXTURE)
                        {
                            // Textures are registered with SceneManager immediately; a chunk that
                            // decodes to null is skipped.
                            ITexture tex = CygFile.DecodeTextureChunk(chunk);
							if (tex != null)
							{
								SceneManager.AddTexture(tex);
							}
                        }
                        else if (chunk.ChunkID == TorvolioChunkIDs.CYG_CHUNK_ID_STRINGS)
                        {
                            // Several string chunks are allowed: the first fills an empty buffer,
                            // later ones are appended to it.
                            DictionaryEntryList strings = TorvolioFile.DecodeStringChunk(chunk);

                            if (this.reconstructBuffer.DictionaryEntries == null)
                            {
                                this.reconstructBuffer.DictionaryEntries = strings;
                            }
                            else
                            {
                                this.reconstructBuffer.DictionaryEntries.AddRange(strings);
                            }
                        }

                        counter++;
                    }
                }

                // A file with no document chunk ends here and returns null with no error recorded
                // and no abort flag.
                if (doc != null)
                {
                    // Re-add the strings from the last build to the dictionary
                    this.reconstructBuffer.FlushStrings(doc, this);

                    // Re-link all objects to avoid same handles for different objects after RemoveAllChanged events
                    int i = 1;
                    // One progress step per foil and per object in it, matching the counts
                    // gathered while loading.
                    this.progressDlg.OverallMaximum = childFoilIndex + childGroupEltsIndex;
                    this.PollCancelAndThrow();
                    foreach (BFoil foil in doc.DocumentGroup.BaseObjectList)
                    {
                        this.progressDlg.OverallText = string.Format(ResourceHelper.GetString("CyGUI.Progress.OverallText"), ResourceHelper.GetString("Core.Progress.ReferenceReconstruction"), i, this.progressDlg.OverallMaximum);
                        this.PollCancelAndThrow();
                        this.progressDlg.OverallValue = i;
                        this.PollCancelAndThrow();

                        try
                        {
                            // An error relinking one foil or object is logged and skipped so it
                            // cannot abort the whole load.
                            foil.OnReconstructReferences(); // links objects globally if needed
                        }
                        catch (Exception e2)
                        {
                            Logging.Log(this, "Load: danach", e2, LoggingType.Error);
                        }

                        i++;

                        foreach (BaseObject obj in foil.BaseObjectList)
                        {
                            this.progressDlg.OverallText = string.Format(ResourceHelper.GetString("CyGUI.Progress.OverallText"), ResourceHelper.GetString("Core.Progress.ReferenceReconstruction"), i, this.progressDlg.OverallMaximum);
                            this.PollCancelAndThrow();
                            this.progressDlg.OverallValue = i;
                            this.PollCancelAndThrow();

                            try
                            {
                                obj.OnReconstructReferences(); // links objects globally if needed
                            }
                            catch (Exception e3)
                            {
                                Logging.Log(this, "Load: Danach2", e3, LoggingType.Error);
                            }
                            i++;
                        }
                        // Each foil's boundaries are invalidated once its objects are relinked;
                        // the document's layer boundaries follow once after all foils.
                        foil.InvalidateBoundaries(null);
                    }
					doc.InvalidateLayerBoundaries(null);

                    // every reference is linked again: tell the foils and the document
                    List<BFoil> loadedFoils = new List<BFoil>();
                    foreach (BFoil foil in doc.DocumentGroup.BaseObjectList)
                    {
                        loadedFoils.Add(foil);
                    }
                    foreach (BFoil foil in loadedFoils)
                    {
                        foil.FireReconstructedReferencesEvent(EventArgs.Empty);
                    }
                    // The document is told last, after every foil has been told.
                    doc.FireReconstructedReferencesEvent(EventArgs.Empty);

                    // collect solid shapes of foils
                    // because theeir SolidGeometry are needed in the layer reconstruction
                    i = 1;
                    // Only BConstructionalElement objects rebuild solid geometry, but every object
                    // advances the progress counter.
                    this.progressDlg.OverallMaximum = childGroupEltsIndex;
                    this.PollCancelAndThrow();
                    foreach (BFoil foil in doc.DocumentGroup.BaseObjectList)
                    {
                        foreach (BaseObject obj in foil.BaseObjectList)
                        {
                            this.progressDlg.OverallText = string.Format(ResourceHelper.GetString("CyGUI.Progress.OverallText"), ResourceHelper.GetString("Core.Progress.GeometryReconstruction"), i, this.progressDlg.OverallMaximum);
                            this.PollCancelAndThrow();
                            this.progressDlg.OverallValue = i;
                            this.PollCancelAndThrow();

                            BConstructionalElement cEl = obj as BConstructionalElement;
                            if (cEl != null)
                            {
                                try
                                {
                                    cEl.OnReconstructSolidGeometry(); // sets up the references (which are filled with layer-objects) as well
                                }
                                catch (Exception exc)
                                {
                                    Logging.Log(this, "Load: CollectSolidsRek", exc, LoggingType.Error);
                                }
                            }
                            i++;
                        }
                    }

                    i = 1;
                    // View managers, foils and objects share one counter i, so the bar runs
                    // through the view loop and then the foil loop without restarting.
                    this.progressDlg.OverallMaximum = doc.ViewManContainer.Count + childFoilIndex + childGroupEltsIndex;
                    this.PollCancelAndThrow();
                    // Example: RequestCoordSysPoint has only an initDelegate
                    foreach (ViewMan man in doc.ViewManContainer)
                    {
                        this.progressDlg.OverallText = string.Format(ResourceHelper.GetString("CyGUI.Progress.OverallText"), ResourceHelper.GetString("Core.Progress.DeserializationInit"), i, this.progressDlg.OverallMaximum);
                        this.PollCancelAndThrow();
                        this.progressDlg.OverallValue = i;
                        this.PollCancelAndThrow();

                        try
                        {
                            // View managers finish first, then each foil followed by its own
                            // objects; errors in any single callback are logged and skipped.
                            man.OnDeserializationFinished();
                        }
                        catch (Exception e2)
                        {
                            Logging.Log(this, "Load: danach2", e2, LoggingType.Error);
                        }

                        i++;
                    }

                    foreach (BFoil foil in doc.DocumentGroup.BaseObjectList)
                    {
                        this.progressDlg.OverallText = string.Format(ResourceHelper.GetString("CyGUI.Progress.OverallText"), ResourceHelper.GetString("Core.Progress.DeserializationInit"), i, this.progressDlg.OverallMaximum);
                        this.PollCancelAndThrow();
                        this.progressDlg.OverallValue = i;
                        this.PollCancelAndThrow();

						try
						{
							foil.OnDeserializationFinished();
						}
						catch (Exception e3)
						{
							Logging.Log(this, "Load: Danach2", e3, LoggingType.Error);
						}

                        i++;

                        foreach (BaseObject eltObject in foil.BaseObjectList)
                        {
                            this.progressDlg.OverallText = string.Format(ResourceHelper.GetString("CyGUI.Progress.OverallText"), ResourceHelper.GetString("Core.Progress.DeserializationInit"), i, this.progressDlg.OverallMaximum);
                            this.PollCancelAndThrow();
                            this.progressDlg.OverallValue = i;
                            this.PollCancelAndThrow();

							try
							{
								eltObject.OnDeserializationFinished();
							}
							catch (Exception e3)
							{
								Logging.Log(this, "Load: Danach2", e3, LoggingType.Error);
							}

                            i++;
                        }
                    }

                    // Delete all ViewMen without forms (needed for add layerelement dialog)
                    ViewManCollList viewManList = null;
                    // View managers with Count zero are collected first and removed after the
                    // loop, so the container is not changed while it is being enumerated.
                    foreach (ViewMan man in doc.ViewManContainer)
                    {
                        if (man.Count == 0)
                        {
                            if (viewManList == null)
                            {
                                viewManList = new ViewManCollList();
                            }
                            viewManList.Add(man);
                        }
                    }


					if (viewManList != null)
					{
						Logging.Log(this, "Load: ", ResourceHelper.GetString("Core.IO.RemoveEmptyWindows"), LoggingType.Warning);
						foreach (ViewMan man in viewManList)
						{
							doc.ViewManContainer.Remove(man);
						}
					}
					// Done.

					bool wasEnabled = doc.DisableAllViewMans(ViewManEnableToggleFlags.AccumulateUpdates);
					try
					{
						// A failure in the load-finished handler is recorded in the bug stack but
						// does not fail the load.
						DocumentEventHandler handler = documentDelegates[Const.EvDocumentLoadFinished] as DocumentEventHandler;
						if (handler != null)
						{
							try
							{
								handler(new DocumentEventArgs(doc));
							}
							catch (Exception e4)
							{
								this.ProcessException(e4);
							}
						}
					}
					finally
					{
						// Runs even if the handler throws; a cancel polled inside it raises
						// ProgressAbortException, which the catch below handles.
						ReconstructBuffer.CreateVMTextures(doc, this);
						if (wasEnabled == true)
						{
							doc.EnableAllViewMans(true);
						}
					}
				}
				// Success leaves the stream positioned after the data that was read.
				return doc;
            }
            catch (ProgressAbortException e)
            {
                // Cancelling is logged as information and not pushed onto the bug stack, but still
                // flags an abort and closes any views already opened for the document.
                Logging.Log(this, "Load: ", e, LoggingType.Information);
                this.bugStack.ProcessAborted = true;
                CloseDocumentViews(doc);
                inStream.Position = oldInStreamPosition;
                return null;
            }
            catch (Exception e)
            {
                Logging.Log(this, "Load: ", e, LoggingType.Error);
                this.ProcessException(e);
                this.bugStack.ProcessAborted = true;
                CloseDocumentViews(doc);
                inStream.Position = oldInStreamPosition;
                return null;
            }
            finally
            {
                // The dialog is closed on every path, including a veto.
                this.progressDlg.Close();
            }
		} // Load(Stream)
        
        /// <summary>
        /// Evaluates the minimum version necessary for the objects to be deserialized
        /// the objects clone operation has to insert a value in the SerializationContext through this method and 
        /// the deserialize has to call this method with minVersionHigh and minVersionLow to test for compatibility
        /// </summary>
        /// <param name="context">the StreamingContext used by the BinaryFormatter during Serialization.Util.DefaultFormatter.Serialize(stream, obj).</param>
        /// <param name="minVersionHigh">minimum major version number which can be loaded.</param>
        /// <param name="minVersionLow">minimum minor version number which can be loaded.</param>
        /// <returns><see langword="true"/> if the version is compatible, <see langword="false"/> otherwise.</returns>
        public static bool CheckFileVersion(StreamingContext context, int minVersionHigh, int minVersionLow)
        {
            // Only a SerializationContext whose current loader is a DocumentLoader can pass; any
            // other context returns false.
            SerializationContext desserContext = context.Context as SerializationContext;
            if (desserContext != null)
            {
                if (desserContext.CurrentLoader is DocumentLoader)
                {
                    // Example: file 0.7 against minimum 0.6 passes here, since 7 >= 6 and 0 >= 0;
                    // file 1.2 against 0.6 fails here on the minor part but passes below because 1
                    // > 0; file 0.5 against 0.6 returns false.
                    if (desserContext.FileVersionLow >= minVersionLow && desserContext.FileVersionHigh >= minVersionHigh)
                    {
                        return true;
                    }
                    else
                    {
                        if (desserContext.FileVersionHigh > minVersionHigh)
                        {
                            return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// For closing all views of the document in case of an exception.
        /// </summary>
        /// <param name="doc">documen whose views have to be closed.</param>
        public static void CloseDocumentViews(Document doc)
        {
			// A null document does nothing, which covers failures before the document chunk was
			// read.
			if (doc != null)
			{
				DocumentLoader.closeDocument = doc;
				try
				{
                    // The starting view count caps the number of passes, so a view that stays in
                    // the list after closing cannot cause an endless loop; each pass always takes
                    // the first view.
                    int count = doc.Views.Count;
                    while ((doc.Views.Count > 0) && (count > 0))
					{
						IView view = doc.Views[0];
						if (view.ViewMap != null)
						{
							if (view.ViewMap.ViewMan != null)
							{
								// The view's manager is removed from the document before the view
								// itself is closed.
								doc.RemoveViewMan(view.ViewMap.ViewMan);
							}
                        }
                        Application.MDIParent.CloseView(view);
						count--;
					}
				}
				finally
				{
					// Cleared in the finally so a failure while closing does not leave the
					// document marked.
					DocumentLoader.closeDocument = null;
				}
			}
        }

        public static bool IsClosingDocument(Document doc)
        {
			// Compares by reference; outside CloseDocumentViews the field is null, so only a null
			// argument matches then.
			return (DocumentLoader.closeDocument == doc);
        }
		#endregion

		#region INTERNAL_STUFF

		#region CancelHandlers
		/// <summary>
		/// Lets ReconstructBuffer update the dialog of the load in progress.
		/// </summary>
		internal CyProgressDialog ProgressDlg
        {
            get
            {
                return this.progressDlg;
            }
        }

        /// <summary>
        /// Called between progress updates throughout loading; the ProgressAbortException it throws
        /// ends in the cancel branch of Load(Stream).
        /// </summary>
        internal void PollCancelAndThrow()
        {
            if (this.cancel == true)
            {
                throw new ProgressAbortException();
            }
        }

        /// <summary>
        /// Subscribed to the CancelClicked event of each new dialog; it only records the request.
        /// </summary>
        private void CancelPressedHandler(object sender, EventArgs e)
        {
            this.cancel = true;
        }
        #endregion

        #region DecryptFunction
        /// <summary>
        /// A document chunk holds an Int32 length followed by that many bytes of formatter data,
        /// which are deserialized from a memory stream.
        /// </summary>
        private Document LoadDocument(FileChunk fc, TorvolioHeader cygnHead)
        {
            try
            {
                BinaryReader reader = fc.OpenRead();

                int xChunkSize = reader.ReadInt32();
                byte[] xChunkData = reader.ReadBytes(xChunkSize);

                MemoryStream stream = new MemoryStream(xChunkData);
                Document doc = (Document)Util.DefaultFormatter.Deserialize(stream);
                stream.Close();
                fc.Close();
                if (doc != null)
                {
                    // The document takes the version from the file header, not from the loader's
                    // minimum.
                    doc.SetVersionNumber(cygnHead.VersionHigh, cygnHead.VersionLow);
                }
                return doc;
            }
            catch (Exception exc)
            {
                // Failure returns null after recording the error; Load(Stream) then aborts with
                // its own exception.
                Logging.Log(this, "LoadDocument: ", exc, LoggingType.Error);
                this.ProcessException(exc);
                fc.Close();
                return null;
            }
        }

        /// <summary>
        /// Same chunk layout as LoadDocument; the document is needed only to build the black-box
        /// fallback.
        /// </summary>
        private BFoil LoadBFoil(FileChunk fc, Document docfront)
        {
            if (docfront == null)
            {
                throw new BaseArgumentNullException("Core.Exception.ArgumentNull", "Core.Exception.NeedOpenedDocument");
            }
            else
            {
                try
                {
                    BinaryReader reader = fc.OpenRead();

                    int xChunkSize = reader.ReadInt32();
                    byte[] xChunkData = reader.ReadBytes(xChunkSize);

                    MemoryStream stream = new MemoryStream(xChunkData);
                    // On a SerializationException the error is logged only at the All logging
                    // level, nothing is pushed to the bug stack, and the chunk is passed unclosed
                    // with the document to a BFoilBlackBox that stands in for the foil.
                    BFoil newFoil = (BFoil)Util.DefaultFormatter.Deserialize(stream);
                    stream.Close();
                    fc.Close();
                    return newFoil;
                }
                catch(System.Runtime.Serialization.SerializationException e1)
                {
                    // we'll have to log this to find good error messages for customers
                    if (GlobalConfig.LoggingLevel == LoggingLevelType.All)
                    {
                        Logging.Log(this, "LoadBFoil: ", e1, LoggingType.Error);
                    }
                    
                    // this is just to load older files which were incompatible with the latest solution.
                    return (BFoil)new BFoilBlackBox(docfront, fc);
                }
                catch (Exception exc)
                {
                    // Other failures are recorded and return null, which makes Load(Stream) abort.
                    Logging.Log(this, "LoadBFoil: ", exc, LoggingType.Error);
                    this.ProcessException(exc);
                    fc.Close();
                    return null;
                }
            }
        }

        /// <summary>
        /// Any failure is logged, recorded and returns null; the caller then skips the group
        /// instead of aborting.
        /// </summary>
        private BGroup LoadBGroup(FileChunk fc, Document docfront)
        {
            if (docfront == null)
            {
                throw new BaseArgumentNullException("Core.Exception.ArgumentNull", "Core.Exception.NeedOpenedDocument");
            }
            else
            {
                try
                {
                    BinaryReader reader = fc.OpenRead();

                    int xChunkSize = reader.ReadInt32();
                    byte[] xChunkData = reader.ReadBytes(xChunkSize);

                    MemoryStream stream = new MemoryStream(xChunkData);
                    BGroup eltGroup = (BGroup)Util.DefaultFormatter.Deserialize(stream);
                    stream.Close();
                    fc.Close();
                    return eltGroup;
                }
                catch (Exception exc)
                {
                    Logging.Log(this, "LoadBGroup: ", exc, LoggingType.Error);
                    this.ProcessException(exc);
                    fc.Close();
                    return null;
                }
            }
        }

        /// <summary>
        /// An object chunk begins with a length-prefixed name string before the Int32 size and
        /// data; the name serves only in log messages.
        /// </summary>
        private BaseObject LoadBaseObject(FileChunk fc)
        {
            string fileContentName = String.Empty;
            try
            {
                BinaryReader reader = fc.OpenRead();

                fileContentName = reader.ReadString();

                int xChunkSize = reader.ReadInt32();
                byte[] xChunkData = reader.ReadBytes(xChunkSize);

                MemoryStream stream = new MemoryStream(xChunkData);
                BaseObject obj = (BaseObject)Util.DefaultFormatter.Deserialize(stream);
                stream.Close();
                return obj;
            }
            catch(System.Runtime.Serialization.SerializationException e1)
            {
                // we'll have to log this to find good error messages for customers
                if (GlobalConfig.LoggingLevel == LoggingLevelType.All)
                {
                    // Serialization failures are logged only at the All level and not pushed to
                    // the bug stack; the null return makes the caller keep the raw chunk in the
                    // foil's objectBlackBox.
                    Logging.Log(this, String.Format("LoadBaseObject of {0}: ", fileContentName), e1, LoggingType.Error);
                }
                
                // this is just to load older files which were incompatible with the latest solution.
                return null;
            }
            catch (Exception exc)
            {
                Logging.Log(this, String.Format("LoadBaseObject of {0}: ", fileContentName), exc, LoggingType.Error);
                this.ProcessException(exc);
                return null;
            }
            finally
            {
                // The chunk is closed on every path, success included.
                fc.Close();
            }
        }

        /// <summary>
        /// Pushes the inner exception when there is one, otherwise the exception itself; for
        /// example, an exception wrapping a cast error pushes the cast error. A null exception or a
        /// missing stack pushes nothing.
        /// </summary>
        private void ProcessException(Exception e)
        {
            if ((this.bugStack != null) && (this.bugStack.Exceptions != null) && (e != null))
            {
                if (e.InnerException != null) // if it was a SerializationException, only the inner exception is interesting.
                {
                    this.bugStack.Exceptions.Push(e.InnerException);
                }
                else
                {
                    this.bugStack.Exceptions.Push(e);
                }
            }
        }
		#endregion

		/// <summary>
		/// One decoded material with the GUIDs FlushStrings uses to find its textures and name
		/// strings after all chunks are read.
		/// </summary>
		internal class MI
        {
            public IMaterial m; // material name
            public Guid diffuseTextureGUID;  // diffuse texture name
            public Guid ambientTextureGUID;  // ambient texture name
            public Guid normalMapTextureGUID;  // normal map name
            public Guid nameGUID;  // id name
        }

        #region ReconstructBuffer \Construction Factory Serialization like class
        /// <summary>
        /// Deferred-linking store owned by one DocumentLoader; filled while chunks are read and
        /// consumed by FlushStrings, while CreateVMTextures is static and uses only its arguments.
        /// </summary>
        internal class ReconstructBuffer
        {
            readonly ArrayList materials;
            DictionaryEntryList dictionaryEntries;

            internal ReconstructBuffer()
            {
                this.materials = new ArrayList();
                this.dictionaryEntries = null;
            }

            internal ArrayList Materials
            {
                get
                {
                    return this.materials;
                }
            }

            internal DictionaryEntryList DictionaryEntries
            {
                get
                {
                    return this.dictionaryEntries;
                }
                set
                {
                    this.dictionaryEntries = value;
                }
            }
            
            /// <summary>
            /// The string list instance is kept and only emptied, so after the first load the next
            /// strings chunk is appended to it rather than assigned.
            /// </summary>
            internal void InitStaticDictionaries()
            {
                this.materials.Clear();
                if (this.dictionaryEntries != null)
                {
                    this.dictionaryEntries.Clear();
                }
            }

            /// <summary>
            /// For each material, the ambient and normal-map textures are looked up by GUID and set
            /// only if found; then every string entry matching the material's name GUID is added to
            /// Dictionary under the material's own NameGUID, and the material is registered with
            /// SceneManager.
            /// </summary>
            internal void FlushStrings(Document doc, DocumentLoader loader)
            {
                int counter = 1;

                // The bar restarts with one step per buffered material.
                loader.ProgressDlg.OverallMaximum = this.materials.Count;
                loader.PollCancelAndThrow();

                foreach (MI mi in this.materials)
                {
                    loader.ProgressDlg.OverallText = string.Format(ResourceHelper.GetString("CyGUI.Progress.OverallText"), ResourceHelper.GetString("Core.Progress.Strings"), counter, this.materials.Count);
                    loader.PollCancelAndThrow();
                    loader.ProgressDlg.OverallValue = counter;
                    loader.PollCancelAndThrow();

                    // Null entries and entries without a decoded material still advance the
                    // counter but are otherwise skipped.
                    if (mi != null)
                    {
                        //link cooresponding textures !!! to material
                        if (mi.m != null)
                        {
                            if (mi.ambientTextureGUID != Guid.Empty)
                            {
                                ITexture ambientTexture = SceneManager.FindTexture(mi.ambientTextureGUID);
                                if (ambientTexture != null)
                                {
                                    mi.m.BaseTexture = ambientTexture;
                                }
                            }
                            if (mi.normalMapTextureGUID != Guid.Empty)
                            {
                                ITexture normalmapTexture = SceneManager.FindTexture(mi.normalMapTextureGUID);
                                if (normalmapTexture != null)
                                {
                                    mi.m.NormalMap = normalmapTexture;
                                }
                            }

                            // assign string resources to the material name
                            if (this.dictionaryEntries != null)
                            {
                                // Each matching entry is added, so a name stored for two cultures
                                // gives two AddEntry calls with different LCIDs.
                                foreach (DictionaryEntry de in this.dictionaryEntries)
                                {
                                    if (de.EntryGuid == mi.nameGUID)
                                    {
                                        Dictionary.AddEntry(mi.m.NameGUID, de.EntryValue, de.EntryCultureLCID);
                                    }
                                }
                            }

                            // register the material at the scene manager
                            SceneManager.AddMaterial(mi.m);
                        }
                    }
                    counter++;
                }
            }

            /// <summary>
            /// Static and given the loader only to drive its dialog and cancel polling; it refills
            /// views after the load-finished event.
            /// </summary>
            static internal void CreateVMTextures(Document doc, DocumentLoader loader)
            {
                // Reinsert all data to all views of the document
                int counter = 1;

                // One progress step per view of the document.
                loader.ProgressDlg.OverallMaximum = doc.Views.Count;
                loader.PollCancelAndThrow();

                foreach (IView view in doc.Views)
                {
                    loader.ProgressDlg.OverallText = string.Format(ResourceHelper.GetString("CyGUI.Progress.OverallText"), ResourceHelper.GetString("Core.Progress.VisualizationReconstruction"), counter, doc.Views.Count);
                    loader.PollCancelAndThrow();
                    loader.ProgressDlg.OverallValue = counter;
                    loader.PollCancelAndThrow();

                    if (view != null)
                    {
                        IViewMap viewmap = view.ViewMap;
                        // Only views whose form is visible get all objects inserted; hidden views
                        // are skipped.
                        if (viewmap.ViewForm.Visible == true)
                        {
                            viewmap.ViewMan.InsertAllObjects();
                        }
                    }

                    counter++;
                }
            }
        }
        #endregion
        #endregion
    }
}
