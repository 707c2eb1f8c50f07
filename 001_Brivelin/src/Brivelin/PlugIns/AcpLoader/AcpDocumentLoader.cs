/*
 * Imports an ACP project file into a new document and reads the embedded preview image of such a
 * file. The path overload of Load opens the file, creates the loader dialog that the stream
 * overload relies on, and disposes that dialog afterwards. The stream overload parses the file
 * with AcpIO and asks the user to confirm the import. It then builds a prefilled document and a
 * view, loads each story's elements, intersects the walls and restores clipping. Progress,
 * cancellation and errors pass through instance fields that each load resets. Failures are logged,
 * the first-level cause is pushed onto BugStack, and null is returned.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Windows.Forms;

using Brivelin.CyAEC;
using Brivelin.CyAEC.Elements;
using Brivelin.CyAEC.Model;
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Serialization;
using Brivelin.CyGUI;
using Brivelin.CyGUI.Base;
using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.IO;

using Brivelin.CyAEC.Elements.Terrain;
using Brivelin.CyAEC.Elements.Wall;

using Application = Brivelin.CyCore.Application;

namespace Brivelin.PlugIns.AcpLoader
{
	/// <summary>
	/// Acts as document loader, generic loader and preview provider for the same file type.
	/// </summary>
	public class AcpDocumentLoader : IDocumentLoader, ILoader, ILoaderPreviewProvider
	{
		/// <summary>
		/// Builds a one-entry file-type list under the CYX type id and overwrites that entry's
		/// first extension with ".acp", so the loader advertises .acp files under that id.
		/// </summary>
		public AcpDocumentLoader()
		{
			m_loadableTypes = new FileTypeDescriptionList((int)CyFileType.CYX);
			m_loadableTypes.Add(new FileTypeDescription(ResourceHelper.GetString("strAcpFileDescription"), (int)CyFileType.CYX));
			m_loadableTypes[0].Extensions[0] = ".acp";
		}

		#region ILoader Members

		/// <summary>
		/// A fixed display name, unlike the file description, which comes from resources.
		/// </summary>
		string ILoader.Name
		{
			get
			{
				return @"ACP Project Loader";
			}
		}

		FileTypeDescriptionList ILoader.SupportedFileTypes
		{
			get
			{
				return m_loadableTypes;
			}
		}

		/// <summary>
		/// Reads only the header and the chunk table, never the project itself. Returns null when
		/// the file is missing, the header can't be read, no entry carries the preview tag, or any
		/// read throws; the catch logs the error.
		/// </summary>
		public PreviewInfo CreatePreviewInfo(string file)
		{
			// if the file does not exist
			if (!File.Exists(file))
			{
				// there can be no preview-info
				return null;
			}

			// Declared outside the try so that the finally can close it on every exit, including
			// the early returns.
			BinaryReader reader = null;

			try
			{
				// open a binary file-stream
				reader = new BinaryReader(new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read), System.Text.Encoding.Default);

				AcpFile.ACP_HEADER acpFileHeader;

				// read the header
				if (!AcpFile.ReadHeader(reader, out acpFileHeader))
				{
					// reading the header failed
					return null;
				}

				// Each table entry is 16 bytes: a 4-byte tag followed by 12 more bytes. For the
				// preview entry, the first 4 of those 12 bytes hold an absolute offset. Example: a
				// non-matching entry at position 100 leaves the reader at 104 after the tag, and
				// the 12-byte skip moves it to 116, the next entry.
				for (int i = 0; i < acpFileHeader.cntChunks; i++)
				{
					// If the header's chunk count is larger than the table, reading runs past the
					// end of the stream; this check throws EndOfStreamException instead, which the
					// catch logs before returning null.
					if (reader.BaseStream.Position >= reader.BaseStream.Length)
					{
						throw new EndOfStreamException();
					}

					// preview-image chunk
					if (reader.ReadUInt32() == 3735553u)
					{
						uint chunkOffset = reader.ReadUInt32();
						// The offset is measured from the start of the stream, so it is assigned
						// rather than added to the current position.
						reader.BaseStream.Position = chunkOffset;

						return AcpFile.ReadPreviewInfo(reader, Path.GetFileNameWithoutExtension(file));
					}
					else
					{
						// seek to next chunk
						reader.BaseStream.Position += 12L;
					}
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, @"CreatePreviewInfo", e, LoggingType.StackTrace);
			}
			finally
			{
				if (reader != null)
				{
					// Closing the BinaryReader also closes the FileStream it wraps.
					reader.Close();
				}
			}

			return null;
		}

		#endregion

		#region IDocumentLoader Members

		/// <summary>
		/// Holds the exceptions from the most recent Load. Both Load overloads reset it on entry,
		/// so read it before starting another load.
		/// </summary>
		public ExceptionStack BugStack
		{
			get
			{
				return this.m_exceptionStack;
			}
		}

		/// <summary>
		/// Sets m_dlgAcpLoader, which the stream overload requires, so imports from a path should
		/// go through this overload. The dialog is disposed and cleared in the finally whatever the
		/// outcome. A missing file raises a user exception whose message ends with the path; the
		/// catch records it on BugStack and sets ProcessAborted.
		/// </summary>
		public virtual Document Load(string fileName, EventHandlerList documentDelegates)
		{
			Stream inStream = null;

			this.m_exceptionStack.Reset();

			try
			{
				// if the file does not exist
				if (!File.Exists(fileName))
				{
					// throw an exception
					throw new BaseUserException(@"File not found.", String.Format(@"{0}{1}({2})", ResourceHelper.GetString("msgDocumentFileNotFound"), Environment.NewLine, fileName));
				}

				// open a stream
				inStream = new FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read);

				// initialize dialogs
				this.m_dlgAcpLoader = new AcpLoaderDialog(fileName);

				// load the project
				Document document = this.Load(inStream, documentDelegates);
				inStream.Close();

				// set the document's file-name
				if (document != null) { document.DocumentFileName = fileName; }

				return document;
			}
			catch (Exception e)
			{
				Logging.Log(this, @"Load", e, LoggingType.StackTrace);

				this.PushExceptionStack(e);

				this.m_exceptionStack.ProcessAborted = true;

				// close the document-stream
				if (inStream != null) { inStream.Close(); }

				return null;
			}
			finally
			{
				// close dialogs
				if (this.m_dlgAcpLoader != null) { this.m_dlgAcpLoader.Dispose(); this.m_dlgAcpLoader = null; }
			}
		}

		/// <summary>
		/// The outer try covers parsing and the import dialog; a failed read throws into the outer
		/// catch. If the user does not confirm the dialog, nothing is built and null is returned
		/// without ProcessAborted being set. The inner try covers building the document. io is
		/// disposed in the outer finally on every path.
		/// </summary>
		public virtual Document Load(Stream inStream, EventHandlerList documentDelegates)
		{
			this.m_exceptionStack.Reset();

			Document document = null;
			// Reset on each load so that a cancel flag left over from a previous load cannot abort
			// this one.
			this.m_progressDialog = null;
			this.m_userCanceled = false;
			AcpIO io = null;

			try
			{
				io = new AcpIO();

				// open the file
				if (!io.Read(inStream))
				{
					// The stream is closed before the failure is raised, but only if it is still
					// readable.
					if (inStream.CanRead) { inStream.Close(); }

					// throw an exception to stop loading the project
					throw new BaseException(@"Reading the project file failed.");
				}

				// set project info
				this.m_dlgAcpLoader.Initialize(io);

				// confirm import paths
				if (this.m_dlgAcpLoader.ShowDialog(Application.MDIWindow, DialogCreateFlags.DialogWait | DialogCreateFlags.ModeAppModal | DialogCreateFlags.CenterOnParentActiveWindow | DialogCreateFlags.AutoDelete) == DialogResult.OK)
				{
					// initialize and open the progress-dialog
					this.m_progressDialog = new CyProgressDialog();
					this.m_progressDialog.Text = ResourceHelper.GetString("strDocLoadProgressTitle");
					this.m_progressDialog.OverallText = ResourceHelper.GetString("strDocLoadProgressInitializing");
					this.m_progressDialog.ShowBothBars = false;
					// The Cancel button only sets m_userCanceled. The load sees the flag at the
					// DetectUserCancel checkpoints, so a cancel takes effect at the next
					// checkpoint, not in the middle of a step.
					this.m_progressDialog.CancelClicked += OnCancelBtClicked;
					this.m_progressDialog.Show(Application.MDIWindow);
					// Records whether this load has clipping turned off, so that the inner finally
					// re-enables it exactly once after an abnormal exit.
					bool clippingDisabled = false;

					try
					{
						// create a new Document
						document = CreatePrefilledDocument();

						// set the document's title
						document.Data.Name = this.m_dlgAcpLoader.ProjectInfo.Name;

						// create event-argument
						DocumentCancelEventArgs eventArgs = new DocumentCancelEventArgs(document, this.m_exceptionStack);

						// initiate a custom loading process
						DocumentCancelEventHandler handler = documentDelegates[@"DocumentLoading"] as DocumentCancelEventHandler;

						// A handler registered under the key "DocumentLoading" receives the
						// document and the exception stack, and can set Cancel to stop the import.
						if (handler != null)
						{
							handler(eventArgs);
						}

						// was custom loading canceled
						if (eventArgs.Cancel)
						{
							// The inner finally still runs after this return: it closes the
							// progress dialog, re-enables the view managers and shows the warnings
							// dialog.
							return null;
						}

						// The bar's range is set to the wall count before the progress dialog is
						// handed to io.
						this.m_progressDialog.OverallMaximum = this.m_dlgAcpLoader.ProjectInfo.WallCount;

						DetectUserCancel();

						// io holds both dialogs only while the load runs; the inner finally clears
						// them before io is disposed.
						io.myUserWindow = this.m_progressDialog;
						io.myPrefsWindow = this.m_dlgAcpLoader;
						// Failing to read texture names only logs a warning; texture resolution
						// and the replace-textures dialog still run.
						if (!io.ReadTextureNames())
						{
							Logging.Log(this, @"Load", @"Reading texture names failed.", LoggingType.Warning);
						}

						io.ResolveTextures();

						this.m_dlgAcpLoader.ShowReplaceTexturesDialog();

						this.m_progressDialog.OverallText = ResourceHelper.GetString("strDocLoadProgressCreateView");
						this.m_progressDialog.OverallMaximum = 1;
						this.m_progressDialog.OverallValue = 0;

						// create a view on the new document
						IView view = CreateNewViewOnDocument(document, this.m_dlgAcpLoader);

						// disable all view-managers
						document.DisableAllViewMans(ViewManEnableToggleFlags.EnableDatabase | ViewManEnableToggleFlags.EnableViewBaseObjects);

						// disable clipping
						AECManager.DisableClipping();
						// Set right after clipping is disabled, so any exception between here and
						// the re-enable below leaves the flag true for the finally.
						clippingDisabled = true;
						// load environment
						if (!io.LoadEnvironment(document))
						{
							throw new BaseException(@"Creating AECModel failed.");
						}

						DetectUserCancel();

						// Runs one pass per child of the project info, using the child's position
						// as the story index. Each pass loads the element kinds in a fixed order.
						for (int storyIndex = 0; storyIndex < this.m_dlgAcpLoader.ProjectInfo.Children.Count; storyIndex++)
						{
							if (!io.LoadCeilings(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading ceilings failed.", LoggingType.Warning);
							}

							if (!io.LoadCeilingHoles(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading ceiling-holes failed.", LoggingType.Warning);
							}

							if (!io.LoadSupports(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading supports failed.", LoggingType.Warning);
							}

							if (!io.LoadChimneys(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading chimneys failed.", LoggingType.Warning);
							}

							if (!io.ReadBearers(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading bearers failed.", LoggingType.Warning);
							}

							if (!io.LoadGuides(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading guides failed.", LoggingType.Warning);
							}

							if (!io.LoadTexts(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading texts failed.", LoggingType.Warning);
							}

							//get walls first
							if (!io.ReadWindows(document, storyIndex, 1310720u))
							{
								Logging.Log(this, @"Load", @"Reading windows and doors failed.", LoggingType.Warning);
							}

							if (!io.LoadRoofs(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading roofs failed.", LoggingType.Warning);
							}

							if (!io.ReadDormers(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading dormers failed.", LoggingType.Warning);
							}

							//get doors and windows inside roofs (or on roofs' faces or eaves)
							if (!io.ReadWindows(document, storyIndex, 3014656u))
							{
								Logging.Log(this, @"Load", @"Reading windows and doors failed.", LoggingType.Warning);
							}

							if (!io.ReadRooms(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading windows and doors failed.", LoggingType.Warning);
							}

							if (!io.LoadStairs(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading stairs failed.", LoggingType.Warning);
							}

							if (!io.LoadSpheres(document, storyIndex))
							{
								Logging.Log(this, @"Load", @"Reading objects failed.", LoggingType.Warning);
							}
						}

						this.m_dlgAcpLoader.ShowReplaceObjectsDialog();

						// The range now counts stories, because UpdateAECModel advances the bar
						// once per story across all buildings.
						this.m_progressDialog.OverallMaximum = this.m_dlgAcpLoader.ProjectInfo.StoryCount;
						this.m_progressDialog.OverallValue = 0;

						// intersect the walls and update the stories
						UpdateAECModel(document);

						DetectUserCancel();

						this.m_progressDialog.OverallText = ResourceHelper.GetString("strDocLoadProgressUpdateClipping");
						this.m_progressDialog.OverallMaximum = 1;
						this.m_progressDialog.OverallValue = 0;

						// enable clipping
						AECManager.EnableClipping();
						clippingDisabled = false;
						AECManager.UpdateClipping(document);

						DetectUserCancel();

						io.FinishLoading(document);
						this.m_dlgAcpLoader.DoPostProcessing(document, this.m_progressDialog);

						DetectUserCancel();

						// activate the foil chosen in the dialog
						BFoil activeFoil = this.m_dlgAcpLoader.GetActiveFoil();
						// If the dialog supplies no foil, the view keeps the foil it was created
						// with.
						if (activeFoil != null)
						{
							view.ViewMap.ActiveFoil = activeFoil;
						}

						IViewMapGeo geoViewPort = view.ViewMap as IViewMapGeo;
						if (geoViewPort != null)
						{
							geoViewPort.ZoomAll();
						}
					}
					catch (ProgressAbortException abortException)
					{
						// A user cancel is logged at Info level and, unlike other errors, is not
						// pushed onto BugStack. Both catch paths close the document's views and
						// return null.
						Logging.Log(this, @"Load", abortException, LoggingType.Info);

						this.m_exceptionStack.ProcessAborted = true;

						// close doc and views
						DocumentLoader.CloseDocumentViews(document);

						return null;
					}
					catch (Exception loadException)
					{
						Logging.Log(this, @"Load", loadException, LoggingType.StackTrace);

						this.PushExceptionStack(loadException);

						this.m_exceptionStack.ProcessAborted = true;

						// close doc and views
						DocumentLoader.CloseDocumentViews(document);

						return null;
					}
					finally
					{
						io.myUserWindow = null;
						io.myPrefsWindow = null;

						// enable clipping if the load stopped while it was off
						if (clippingDisabled) { AECManager.EnableClipping(); }

						// close the dialogs
						if (this.m_progressDialog != null) { this.m_progressDialog.Close(); }

						// enable all view-managers
						if (document != null) { document.EnableAllViewMans(true); }

						// Shown on every exit from the inner block, including cancel and failure.
						this.m_dlgAcpLoader.ShowWarningsDialog();
					}

					return document;
				}
			}
			catch (Exception e)
			{
				// Reached when the read fails or the import dialog throws. By then the inner block
				// has usually not created a document, so document is normally still null here.
				Logging.Log(this, @"Load", e, LoggingType.StackTrace);

				this.PushExceptionStack(e);

				this.m_exceptionStack.ProcessAborted = true;

				// close doc and views
				DocumentLoader.CloseDocumentViews(document);
			}
			finally
			{
				if (io != null)
				{
					io.Dispose();
				}
			}

			return null;
		}

		/// <summary>
		/// Throws ProgressAbortException when Cancel has been clicked. The inner catch in Load
		/// turns it into an aborted load with a null result.
		/// </summary>
		private void DetectUserCancel()
		{
			if (this.m_userCanceled)
			{
				throw new ProgressAbortException();
			}
		}
		#endregion

		private void OnCancelBtClicked(object sender, EventArgs e)
		{
			this.m_userCanceled = true;
		}

		/// <summary>
		/// Runs after every element is loaded and handles one story at a time. All walls of a story
		/// are first fed to WallIntersector with a 0.01 tolerance, collecting into a single list.
		/// Only once that list is complete is each wall added to the story, every foil's layout
		/// intersected and the walls' inner segments updated; then the ceiling is updated. With
		/// StoryCount 3, the progress text reads (1/3), (2/3) and (3/3).
		/// </summary>
		private void UpdateAECModel(Document document)
		{
			BEnvironment environment = AECManager.GetEnvironment(document);

			// Without an environment there is nothing to intersect, and the progress bar is left
			// untouched.
			if (environment == null)
			{
				return;
			}

			foreach (BBuilding building in environment.Buildings)
			{
				foreach (BStory story in building.Stories)
				{
					this.m_progressDialog.OverallValue++;
					this.m_progressDialog.OverallText = String.Format(@"{0} ({1}/{2})", ResourceHelper.GetString("strDocLoadProgressUpdateAECModel"), this.m_progressDialog.OverallValue, this.m_progressDialog.OverallMaximum);

					DetectUserCancel();

					// collect the walls of the story
					BaseObjectCollList walls = environment.GetObjects(ObjectSearchScope.StoryDeep, story, typeof(BaseWall));
					BaseObjectCollList intersections = new BaseObjectCollList();

					foreach (BaseWall wall in walls)
					{
						WallIntersector.AddOneWall(wall, wall.Foil, IntersectionMode.Default, false, true, intersections, 0.01);
					}

					foreach (BaseWall wall in walls)
					{
						story.AddNewWall(wall, intersections);
					}

					foreach (IBaseObject obj in story.Foils.BaseObjectList)
					{
						// The cast requires every entry in the story's foil list to be a BFoil;
						// any other type throws, and Load treats that as a failed load.
						WallLayoutIntersector.IntersectAll((BFoil)obj, intersections);
					}

					foreach (BaseWall wall in walls)
					{
						wall.UpdateInnerSegmentData();
					}

					story.UpdateCeiling();
				}
			}
		}

		/// <summary>
		/// Pushes a single level: the inner exception when there is one, otherwise the exception
		/// itself. The outer wrapper and any deeper causes are dropped. A null stack, list or
		/// exception is ignored.
		/// </summary>
		private void PushExceptionStack(Exception ex)
		{
			if (this.m_exceptionStack == null || this.m_exceptionStack.Exceptions == null || ex == null)
			{
				return;
			}

			if (ex.InnerException != null)
			{
				this.m_exceptionStack.Exceptions.Push(ex.InnerException);
			}
			else
			{
				this.m_exceptionStack.Exceptions.Push(ex);
			}
		}

		/// <summary>
		/// Builds the document skeleton in order: internal foil, grid, world origin, shell foil
		/// with north arrow, AEC document data, then the internal AEC foil with environment and
		/// terrain. Every insert uses DoNotTrackAction and the undo manager is activated only at
		/// the end, so none of this skeleton can be undone.
		/// </summary>
		private static Document CreatePrefilledDocument()
		{
			Document document = new Document();

			// create the internal foil
			BFoil internalFoil = CreateFoil(document, typeof(BFoilInternal), @"Internal");
			document.AddFoil(internalFoil, true);

			// create global grid
			double gridSize = Util.Round(Application.Settings.Grid.GridSize);
			// The rounded size from the settings is used for both axes, giving a square grid.
			BGridRectangular grid = new BGridRectangular(document, gridSize, gridSize);
			document.InsertInternally(grid, Document.UndoMode.DoNotTrackAction);

			// create world-coord-origin
			BOrigin worldOrigin = new BOrigin(document);
			document.InsertInternally(worldOrigin, Document.UndoMode.DoNotTrackAction);

			// create a foil
			BFoil activeFoil = CreateFoil(document, typeof(BFoilShell), string.Empty);
			document.AddFoil(activeFoil, true);

			// create north-arrow
			BNorthArrow northArrow = new BNorthArrow(document);
			document.Insert(northArrow, activeFoil, Document.UndoMode.DoNotTrackAction);

			// create document-data for AEC
			AECManager.CreateDocumentData(document);

			// create the AEC foil
			WorkingPlane workingPlane = new WorkingPlane(AECModelNode.InternalAECFoilName);
			BFoil aecFoil = new BFoil(document, AECModelNode.InternalAECFoilName, workingPlane, false);
			document.AddFoil(aecFoil, true);

			// create environment
			BEnvironment environment = new BEnvironment(document);
			document.Insert(environment, aecFoil, Document.UndoMode.DoNotTrackAction);

			// create terrain
			BTerrain terrain = new BTerrain(document, environment);
			document.Insert(terrain, aecFoil, Document.UndoMode.DoNotTrackAction);

			// assign terrain to the environment
			environment.Terrain = terrain;

			BaseTerrainProperties terrainProperties = new BaseTerrainProperties();
			terrain.TerrainObject = new BaseTerrain(document, terrainProperties);
			// The terrain object goes onto the document's shell foil, while the terrain itself
			// sits on the AEC foil.
			document.Insert(terrain.TerrainObject, document.FoilShell, Document.UndoMode.DoNotTrackAction);

			document.DocUndoManager.Activate();

			return document;
		}

		/// <summary>
		/// The type argument selects the constructor: null or any other type gives a plain BFoil.
		/// The shell-foil constructor takes no name, so for that type foilName only names the
		/// working plane.
		/// </summary>
		private static BFoil CreateFoil(Document document, Type type, string foilName)
		{
			WorkingPlane workingPlane = new WorkingPlane(foilName);

			BFoil foil;

			if (type == typeof(BFoilInternal))
			{
				foil = new BFoilInternal(document, foilName, workingPlane);
			}
			else if (type == typeof(BFoilShell))
			{
				foil = new BFoilShell(document, workingPlane);
			}
			else
			{
				foil = new BFoil(document, foilName, workingPlane);
			}

			return foil;
		}

		/// <summary>
		/// Uses the first selectable foil in the document group's order; if there is none, a plain
		/// unnamed foil is created and added.
		/// </summary>
		private static IView CreateNewViewOnDocument(Document document, AcpLoaderDialog dialog)
		{
			BFoil view1Foil = null;

			// get first base-foil that is selectable
			foreach (IBaseObject obj in document.DocumentGroup.BaseObjectList)
			{
				BFoil tmpFoil = obj as BFoil;
				if (tmpFoil != null && tmpFoil.IsSelectable)
				{
					view1Foil = tmpFoil;
					break;
				}
			}

			// no foil available - create one
			if (view1Foil == null)
			{
				view1Foil = CreateFoil(document, null, string.Empty);
				document.AddFoil(view1Foil, true);
			}

			// create a new view-manager
			ViewManTopView view1Man = new ViewManTopView(document, Matrix4.identityMatrix);
			// The top view's scale comes from the imported project info.
			view1Man.Scale = dialog.ProjectInfo.Scale;

			// create a new view window
			IView window1 = Application.MDIParent.CreateView(document, view1Man, view1Foil, false);

			// resend all information to re-initialize the view-window with document-data and foil-data
			window1.ViewMap.ViewFoil.FireAppliedData(null);

			// maximize the window
			((Form)(window1.ViewMap.ViewForm)).WindowState = FormWindowState.Maximized;

			// set zoom parameters
			IViewMapGeo geoViewPort = window1.ViewMap as IViewMapGeo;
			if (geoViewPort != null)
			{
				// clear terrain objects from object viewing
				geoViewPort.ViewMan.ViewVisibilities.ExcludedBaseObjectTypes.Add(typeof(BaseTerrain));

				// make sure foil is visible
				geoViewPort.ViewMan.AdjustVisibility();
			}

			return window1;
		}

		/// <summary>
		/// Filled once in the constructor and returned as SupportedFileTypes.
		/// </summary>
		private readonly FileTypeDescriptionList m_loadableTypes;

		/// <summary>
		/// Set only while a path-based Load runs; null at all other times.
		/// </summary>
		private AcpLoaderDialog m_dlgAcpLoader;

		/// <summary>
		/// Reset on each load rather than replaced, so BugStack always returns the same object.
		/// </summary>
		private readonly ExceptionStack m_exceptionStack = new ExceptionStack();

		/// <summary>
		/// Stays null until the user confirms the import dialog.
		/// </summary>
		private CyProgressDialog m_progressDialog;
		/// <summary>
		/// Written by the Cancel handler and read only by DetectUserCancel.
		/// </summary>
		private bool m_userCanceled;
	}
}
