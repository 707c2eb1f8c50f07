/*
 * Loads project files of the one registered file type (extension ".acp") into a new Document, and
 * reads preview info from them. Load(string) opens a read-only stream and creates an ImportContext
 * that exists only for that call. It then hands off to Load(Stream), which reads the project with
 * a ProjectImporter, shows the settings dialog, builds a skeleton document and a top view, imports
 * buildings and per-story elements, computes wall intersections, restores clipping and runs post
 * processing. The cancel button only sets a flag; CheckIfAborted, called between steps, turns it
 * into a ProgressAbortException. Failures are logged, pushed onto bugStack and flagged as aborted,
 * and the load returns null.
 */
using System;
using System.IO;
using System.Text;
using System.ComponentModel;
using System.Windows.Forms;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using DoorDialogs;
using Application = Torvolio.CyCore.Application;

namespace Torvolio.PlugIns.AcpLoader
{
	/// <summary>
	/// Per-load state (import context, progress dialog, abort flag, exception stack) lives in
	/// instance fields that each Load call resets or replaces.
	/// </summary>
	public class AcpDocumentLoader : IDocumentLoader, ILoader, ILoaderPreviewProvider
	{
		#region Constructor/Destructor
		public AcpDocumentLoader()
		{
			// Capacity 1: the loader advertises exactly one file type description.
			fileTypes = new FileTypeDescriptionList(1);
			fileTypes.Add(
				new FileTypeDescription(ResourceHelper.GetString("strAcpFileDescription"), (int)CyFileType.Archicad));
			fileTypes[0].Extensions[0] = ".acp";
		}
		#endregion

		#region ILoader Members

		string ILoader.Name
		{
			get { return "ACP Project Loader"; }
		}

		private readonly FileTypeDescriptionList fileTypes;

		FileTypeDescriptionList ILoader.SupportedFileTypes
		{
			get{ return fileTypes; }
		}

		#endregion
		
		#region ILoaderPreviewProvider Members

		/// <summary>
		/// Returns null if the file is missing, the header does not read, no directory entry
		/// matches, or anything throws (the exception is logged). Directory entries are 16 bytes
		/// apart: 4 are read as an id, and a non-matching entry skips the remaining 12.
		/// </summary>
		public PreviewInfo CreatePreviewInfo(string file)
		{
			if (!File.Exists(file))
				return null;

			BinaryReader fileReader = null;
			try
			{
				FileStream stream = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read);
				fileReader = new BinaryReader(stream, Encoding.Default);
				AcpChunkFile.ACP_HEADER fileHeader;

				if (!AcpChunkFile.ReadHeader(fileReader, out fileHeader))
					return null;

				for (int i = 0; i < fileHeader.cntChunks; i++)
				{
					// A chunk count larger than the file holds ends the scan through this
					// exception, which the catch below logs before the method returns null.
					if (fileReader.BaseStream.Position >= fileReader.BaseStream.Length)	
						throw new EndOfStreamException();

					if (fileReader.ReadUInt32() == 0x00390001)
					{
						// On a matching id, the next 4 bytes are an absolute offset from the start
						// of the file to the preview data.
						UInt32 pos = fileReader.ReadUInt32();
						fileReader.BaseStream.Position = pos;
						return AcpChunkFile.ReadPreviewInfo(fileReader, Path.GetFileNameWithoutExtension(file));
					}

					fileReader.BaseStream.Position += 12;
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, "CreatePreviewInfo", ex, LoggingType.Error);
			}
			finally
			{
				// Closing the reader also closes the FileStream under it, including on the early
				// return paths inside the try.
				if (fileReader != null) fileReader.Close();
			}
			return null;
		}

		#endregion

		#region BugStack

		/// <summary>
		/// Collects exceptions from the most recent load; each Load call resets it first.
		/// </summary>
		private readonly ExceptionStack bugStack = new ExceptionStack();

		public ExceptionStack BugStack
		{
			get{ return bugStack; }
		}

		#endregion

		#region Load Methods

		/// <summary>
		/// A missing file throws BaseUserException, which the catch below records, so the caller
		/// gets null plus a bugStack entry rather than an exception.
		/// </summary>
		public virtual Document Load(string fileName, EventHandlerList documentDelegates)
		{
			Stream inStream = null;

			#region Set up and open stream

			bugStack.Reset();

			try
			{
				// check if file exists
				if (!File.Exists(fileName))
				{
					// file not found
					throw new BaseUserException("File not found.", string.Format("{0}{1}({2})", ResourceHelper.GetString("msgDocumentFileNotFound"), Environment.NewLine, fileName));
				}

				// open stream
				inStream = new FileStream(
					fileName,
					FileMode.Open,
					FileAccess.Read,
					FileShare.Read);
				// The import context must exist before Load(Stream) runs, because that overload
				// uses it throughout; the finally block disposes it and clears the field on every
				// outcome.
				docSettingsDialog = new ImportContext(fileName);
				// load from stream
				Document newDoc = Load(inStream, documentDelegates);

				// close stream
				inStream.Close();

				// store file name
				if (newDoc != null)
				{
					// The file name is stored only when a document was actually produced.
					newDoc.DocumentFileName = fileName;
				}

				return newDoc;
			}
			catch (Exception ex)
			{
				Logging.Log(this, "Load", ex, LoggingType.Error);

				//store exception
				AddException(ex);

				// ProcessAborted tells callers that inspect BugStack that the load failed, not
				// just that it returned null.
				bugStack.ProcessAborted = true;

				// close stream
				if (inStream != null)
					inStream.Close();

				return null;
			}
			finally
			{
				if (docSettingsDialog != null)
				{
					docSettingsDialog.Dispose();
					docSettingsDialog = null;
				}
			}
			#endregion
		}

        /// <summary>
        /// Wired to the progress dialog's cancel button; loading stops only at the next
        /// CheckIfAborted call.
        /// </summary>
        private void cancelProgress(object sender, EventArgs e)
        {
            isProcessAborted = true;
        }
        private ImportContext docSettingsDialog;

		public virtual Document Load(Stream inStream, EventHandlerList documentDelegates)
		{
			bugStack.Reset();

			Document newDoc = null;
			progressDialog = null;
			// Clearing the flag keeps a cancel from a previous load from aborting this one.
			isProcessAborted = false; // reset flag

			ProjectImporter projectFile = null;
			try
			{
				#region Read project file

				// read project file
				projectFile = new ProjectImporter();
				// A read failure closes the stream and throws; the outer catch logs it and returns
				// null.
				if(!projectFile.Read(inStream))
				{
					// close input stream
					if(inStream.CanRead)
						inStream.Close();

					throw new BaseException("Reading the project file failed.");
				}

				// The context is initialized from the read project before the settings dialog is
				// shown. Cancelling that dialog returns null without recording an exception or
				// setting ProcessAborted.
				docSettingsDialog.Initialize(projectFile);
				#endregion

				// show settings dialog
				if (docSettingsDialog.ShowDialog(Application.MDIWindow, (DialogCreateFlags)630) != DialogResult.OK)
					return null;

				#region Show progress dialog

				// The progress dialog is shown modelessly so that its cancel button can set the
				// abort flag during the import.
				progressDialog = new CyProgressDialog();
				progressDialog.Text = ResourceHelper.GetString("strDocLoadProgressTitle");
				progressDialog.OverallText = ResourceHelper.GetString("strDocLoadProgressInitializing");
				progressDialog.ShowBothBars = false;
				progressDialog.CancelClicked += new EventHandler(cancelProgress);
				progressDialog.Show(Application.MDIWindow);
				#endregion

				// Tracks whether the inner finally must turn clipping back on if an import step
				// throws.
				bool clippingDisabled = false;
				try
				{
					#region Create docuemnt, views and AECModel

					// create document
					newDoc = CreateDocument();
					newDoc.Data.Name = docSettingsDialog.ProjectInfo.Name;

					// DocumentLoading handlers receive the new document and bugStack and may set
					// Cancel. Returning here still runs the inner finally, which closes progress
					// and re-enables view managers.
					DocumentCancelEventArgs docCloseEA = new DocumentCancelEventArgs(newDoc, bugStack);
					DocumentCancelEventHandler docLoadingDelegate = documentDelegates["DocumentLoading"] as DocumentCancelEventHandler;
					if (docLoadingDelegate != null)
						docLoadingDelegate(docCloseEA);

					if (docCloseEA.Cancel)
						return null;

					// The progress range is the project's wall count while the importer holds the
					// progress dialog.
					progressDialog.OverallMaximum = docSettingsDialog.ProjectInfo.WallCount;

					CheckIfAborted();

					//create AECModel
					projectFile.ProgressDialog = progressDialog;
					// The importer gets the progress dialog and context only for the import phase;
					// the inner finally sets both back to null.
					projectFile.Context = docSettingsDialog;
					// Texture and per-element import failures are only logged as warnings, so the
					// load continues with whatever was imported.
					if(!projectFile.LoadTextures())
						Logging.Log(this, "Load", "Reading texture names failed.", LoggingType.Warning);
					projectFile.ScanObjectRecords();
					// The texture replacement dialog runs after the textures are loaded and the
					// object records are scanned.
					docSettingsDialog.ShowReplaceTexturesDialog();

					progressDialog.OverallText	= ResourceHelper.GetString("strDocLoadProgressCreateView");
					progressDialog.OverallMaximum = 1;
					progressDialog.OverallValue	= 0;

					// The view is created before the bulk import; view managers and clipping are
					// then switched off until the geometry is complete.
					IView view = CreateTopView(newDoc, docSettingsDialog);
					// disable view managers
					newDoc.DisableAllViewMans(ViewManEnableToggleFlags.Geometry|ViewManEnableToggleFlags.Animation);
					// disable clipping
					AECManager.DisableClipping();
					// Set immediately after DisableClipping so that a failure in ImportBuildings
					// still gets clipping restored.
					clippingDisabled = true;
                    //create geometry
                    if (!projectFile.ImportBuildings(newDoc))
						throw new BaseException("Creating AECModel failed.");

					CheckIfAborted();

					// read functional coatings
					for (int storyIndex=0;storyIndex<docSettingsDialog.ProjectInfo.Children.Count;storyIndex++)
					{
                        // Stories are processed in index order from 0 to Children.Count-1, each in
                        // a fixed element order. Openings are imported twice with different codes,
                        // once before roofs and once after dormers, before their placements are
                        // imported.
                        if (!projectFile.ImportCeilings(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading ceilings failed.", LoggingType.Warning);
                        if (!projectFile.ImportHoles(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading ceiling-holes failed.", LoggingType.Warning);
                        if (!projectFile.ImportSupports(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading supports failed.", LoggingType.Warning);
                        if (!projectFile.ImportChimneys(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading chimneys failed.", LoggingType.Warning);
                        if (!projectFile.ImportBearers(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading bearers failed.", LoggingType.Warning);
                        if (!projectFile.ImportGuides(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading guides failed.", LoggingType.Warning);
                        if (!projectFile.ImportTexts(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading texts failed.", LoggingType.Warning);
                        if (!projectFile.ImportOpenings(newDoc, storyIndex, 0x00140000u))
                            Logging.Log(this, "Load", "Reading windows and doors failed.", LoggingType.Warning);
                        if (!projectFile.ImportRoofs(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading roofs failed.", LoggingType.Warning);
                        if (!projectFile.ImportDormers(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading dormers failed.", LoggingType.Warning);
                        if (!projectFile.ImportOpenings(newDoc, storyIndex, 0x002E0000u))
                            Logging.Log(this, "Load", "Reading windows and doors failed.", LoggingType.Warning);
                        if (!projectFile.ImportOpeningPlacements(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading windows and doors failed.", LoggingType.Warning);
                        if (!projectFile.ImportStairs(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading stairs failed.", LoggingType.Warning);
                        if (!projectFile.ImportObjects(newDoc, storyIndex))
                            Logging.Log(this, "Load", "Reading objects failed.", LoggingType.Warning);
					}

					// The object replacement dialog runs once, after every story has been
					// imported.
					docSettingsDialog.ShowReplaceObjectsDialog();

					// create AECModel intersections
					progressDialog.OverallMaximum = docSettingsDialog.ProjectInfo.StoryCount;
					progressDialog.OverallValue = 0;
					CreateAECModelIntersections(newDoc);

					CheckIfAborted();

					#endregion

					#region Update clipping

					progressDialog.OverallText	= ResourceHelper.GetString("strDocLoadProgressUpdateClipping");
					progressDialog.OverallMaximum = 1;
					progressDialog.OverallValue	= 0;
					// Clipping is re-enabled before UpdateClipping, and the flag is cleared so the
					// finally block does not enable it a second time.
					AECManager.EnableClipping();
					clippingDisabled = false;
					AECManager.UpdateClipping(newDoc);
					#endregion

					CheckIfAborted();

					#region Import room labels and post processing

					// Room labels and post processing run after clipping has been updated for the
					// new geometry.
					projectFile.ImportRoomLabels(newDoc);
					docSettingsDialog.DoPostProcessing(newDoc, progressDialog);

					#endregion

					CheckIfAborted();

					//activate current foil
					BFoil firstLayoutFoil = docSettingsDialog.GetCurrentFoil();
					// The active foil is changed only when the context supplies one; otherwise the
					// view keeps the foil it was created with.
					if (firstLayoutFoil != null)
						view.ViewMap.ActiveFoil = firstLayoutFoil;

					//if 2d view zoom all
					IViewMapGeo viewMap = view.ViewMap as IViewMapGeo;
					if (viewMap != null)
						viewMap.ZoomAll();
				}
				catch(ProgressAbortException ex)
				{
					// A user cancel is logged as information and not pushed onto bugStack, but
					// ProcessAborted is still set and the document's views are closed.
					Logging.Log(this, "Load", ex, LoggingType.Information);
					bugStack.ProcessAborted = true;
					DocumentLoader.CloseDocumentViews(newDoc);
					return null;
				}
				catch(Exception ex)
				{
					Logging.Log(this, "Load", ex, LoggingType.Error);

					// store exception
					AddException(ex);

					bugStack.ProcessAborted = true;
					DocumentLoader.CloseDocumentViews(newDoc);
					return null;
				}
				finally
				{
					// Runs on success, cancel and failure alike: it restores clipping, detaches
					// the importer, closes progress, re-enables view managers and finally shows
					// the collected warnings.
					if (clippingDisabled)
						AECManager.EnableClipping();
					projectFile.ProgressDialog = null;
					projectFile.Context = null;
					// close progress dialog
					if (progressDialog != null)
						progressDialog.Close();

					// enable view managers
					if (newDoc != null)
						newDoc.EnableAllViewMans(true);
					//show dialog
					docSettingsDialog.ShowWarningsDialog();

				}

				return newDoc;
			}

			#region Exception handling
			catch(Exception ex)
			{
				// Catches failures before the inner try (reading the project, Initialize, the
				// settings dialog, creating the progress dialog) and any exception thrown from the
				// inner finally.
				Logging.Log(this, "Load", ex, LoggingType.Error);

				// store exception
				AddException(ex);

				bugStack.ProcessAborted = true;
				DocumentLoader.CloseDocumentViews(newDoc);
				return null;
			}
			finally
			{
				// The importer is disposed on every path, including a cancelled settings dialog.
				if (projectFile != null)
					projectFile.Dispose();
			}
			#endregion
		}

		/// <summary>
		/// Does nothing if the document has no environment. For each story it collects the
		/// subtree's walls and adds all of them into one shared intersection set; only then does it
		/// register the walls on the story, intersect each layout foil, update the inner segments
		/// and update the ceiling. Progress text reads, for example, "(2/5)" for the second of five
		/// stories.
		/// </summary>
		private void CreateAECModelIntersections(Document newDoc)
		{
			BEnvironment environment = AECManager.GetEnvironment(newDoc);
			if (environment == null)
				return;

			foreach (BBuilding building in environment.Buildings)
			{
				foreach (BStory story in building.Stories)
				{
					// update progress dialog
					progressDialog.OverallValue++;
					progressDialog.OverallText = string.Format("{0} ({1}/{2})", ResourceHelper.GetString("strDocLoadProgressUpdateAECModel"), progressDialog.OverallValue, progressDialog.OverallMaximum);

					// Cancel is honoured between stories, not within one.
					CheckIfAborted();

					// create intersection hulls
					BaseObjectCollList walls = environment.GetObjects(ObjectSearchScope.SubTree, story, typeof(Torvolio.CaltaRa.Elements.BaseWall));
					BaseObjectCollList ihIndData = new BaseObjectCollList();
					foreach (BaseWall wall in walls)
					{
						// Every wall must be in ihIndData before the story and layout intersection
						// steps below use it.
						WallIntersector.AddOneWall(wall, wall.Foil, IntersectionMode.ClipToProfile, false, true, ihIndData, 0.01);
					}

					// update story intersection hull data
					foreach (BaseWall wall in walls)
					{
						story.AddNewWall(wall, ihIndData);
					}

					// create wall layout intersections
					foreach (BFoil layoutFoil in story.Foils.BaseObjectList)
					{
						WallLayoutIntersector.IntersectAll(layoutFoil, ihIndData);
					}

					// update inner segment data
					foreach (BaseWall wall in walls)
					{
						wall.UpdateInnerSegmentData();
					}

					// update intersection plane
					story.UpdateCeiling();
				}
			}
		}

		private void CheckIfAborted()
		{
			if (isProcessAborted)
				throw new ProgressAbortException();
		}

		/// <summary>
		/// Only one level is unwrapped: the inner exception is stored if present, otherwise the
		/// exception itself. A null exception is ignored.
		/// </summary>
		private void AddException(Exception ex)
		{
			if(bugStack == null || bugStack.Exceptions == null || ex == null)
				return;

			if(ex.InnerException != null)
				bugStack.Exceptions.Push(ex.InnerException);
			else
				bugStack.Exceptions.Push(ex);
		}

		#endregion

		#region Private helper methods

		/// <summary>
		/// Builds the skeleton every loaded document starts with, in a required foil order:
		/// internal foil first, shell foil second, then the AEC model foil. Every insert uses
		/// ActivateNoUndo, and undo is activated only at the end.
		/// </summary>
		private static Document CreateDocument()
		{
			Document doc = new Document();

			#region GridObject

			// create gridobject and internally add to document
			BFoil internalFoil = CreateLayoutFoil(doc, typeof(Torvolio.CyCore.BFoilInternal), "Internal");
			doc.AddFoil(internalFoil, true); //first foil must be BFoilInternal
			// The grid spacing comes from the application settings, rounded, and is used for both
			// axes.
			double gridSize = Torvolio.CyMath.Util.Round(Application.Settings.Grid.GridSize);
			BGridRectangular grid = new BGridRectangular(doc, gridSize, gridSize);
			doc.InsertInternally(grid, Document.UndoMode.ActivateNoUndo);

			// create origin and internally add to document
			BOrigin origin = new BOrigin(doc);
			doc.InsertInternally(origin, Document.UndoMode.ActivateNoUndo);
			#endregion

			#region ModelFoil and Northarrow

			// create model foil
			BFoil shellFoil = CreateLayoutFoil(doc, typeof(Torvolio.CyCore.BFoilShell), string.Empty);
			doc.AddFoil(shellFoil, true); // second foil must be of type BFoilShell

			// add north arrow
			BNorthArrow northArrow = new BNorthArrow(doc);
			doc.Insert(northArrow, shellFoil, Document.UndoMode.ActivateNoUndo);
			#endregion

			#region AECModel

			// create AECModel related elements
			AECManager.CreateDocumentData(doc);

			// create AECModel layoutfoil
			WorkingPlane aecModelWorkingPlane = new WorkingPlane(AECModelNode.InternalAECFoilName);
			BFoil aecModelLayoutFoil = new BFoil(doc, AECModelNode.InternalAECFoilName, aecModelWorkingPlane, false);
			doc.AddFoil(aecModelLayoutFoil, true);

			// create AECModel environment (building)
			BEnvironment env = new BEnvironment(doc);
			doc.Insert(env, aecModelLayoutFoil, Document.UndoMode.ActivateNoUndo);

			// create terrain of environment
			BTerrain terrain = new BTerrain(doc, env);
			doc.Insert(terrain, aecModelLayoutFoil, Document.UndoMode.ActivateNoUndo);
			// Terrain and environment reference each other: the terrain is created with env, and
			// env.Terrain points back to it.
			env.Terrain = terrain;

			// create terrain object
			BaseTerrainProperties terrainProperties = new BaseTerrainProperties();
			terrain.TerrainObject = new BaseTerrain(doc, terrainProperties);
			doc.Insert(terrain.TerrainObject, doc.FoilShell, Document.UndoMode.ActivateNoUndo);
			#endregion

			// activate undo
			doc.DocUndoManager.Activate();

			return doc;
		}

		#region CreateLayoutFoil overloads

		/// <summary>
		/// Chooses the class by exact type match; null or any other type gives a plain BFoil.
		/// BFoilShell is built without the name argument.
		/// </summary>
		private static BFoil CreateLayoutFoil(Document doc, Type foilType, string foilName)
		{
			WorkingPlane wp = new WorkingPlane(foilName);
			BFoil foil;
			if (foilType == typeof (Torvolio.CyCore.BFoilInternal))
				foil = new BFoilInternal(doc, foilName, wp);
			else if (foilType == typeof (Torvolio.CyCore.BFoilShell))
				foil = new BFoilShell(doc, wp);
			else
				foil = new BFoil(doc, foilName, wp);
			return foil;
		}
		#endregion
		#region CreateTopView
		/// <summary>
		/// Uses the first selectable foil in the document group, or creates and adds an unnamed
		/// plain foil if none exists. The view scale comes from the project info, and terrain
		/// objects are hidden in geo views.
		/// </summary>
		private static IView CreateTopView(Document doc, ImportContext importDlgImpl)
		{
			BFoil view2dFoil = null;
			foreach (IBaseObject obj in doc.DocumentGroup.BaseObjectList)
			{
				BFoil foil = obj as BFoil;
				if (foil != null && foil.IsSelectable)
				{
					view2dFoil = foil;
					break;
				}
			}
			if (view2dFoil == null) //create model layout foil
			{
				view2dFoil = CreateLayoutFoil(doc, null, string.Empty);
				doc.AddFoil(view2dFoil, true);
			}
			ViewManTopView vm2d = new ViewManTopView(doc, Matrix4.identityMatrix);
			vm2d.Scale = importDlgImpl.ProjectInfo.Scale;
			IView view = Application.MDIParent.CreateView(doc, vm2d, view2dFoil, false);
			// fire applied data to update outlines and vertex references
			view.ViewMap.ViewFoil.FireAppliedData(null);
			// maximize window
			view.ViewMap.ViewForm.WindowState = System.Windows.Forms.FormWindowState.Maximized;

			// exclude terrain
			IViewMapGeo viewMap = view.ViewMap as IViewMapGeo;
			if (viewMap != null)
			{
				viewMap.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(typeof(Torvolio.CaltaRa.Elements.Terrain.BaseTerrain));
				viewMap.ViewMan.AdjustVisibility();
			}
			return view;
		}
		#endregion

        #endregion
        #region Private fields
        /// <summary>
        /// Set by cancelProgress and reset at the start of Load(Stream).
        /// </summary>
        bool isProcessAborted;
        /// <summary>
        /// Shared with CreateAECModelIntersections, which advances it per story; it is null outside
        /// a load.
        /// </summary>
        CyProgressDialog progressDialog;

        #endregion
    }
}
