/*
 * Runs the conversion of a list of 3D object files inside a modal progress form, starting from the
 * form's first Activated event. Each source file gets a loader from the IO registry and is loaded
 * into the embedded preview scene, adjusted with the ConverterSettings values and saved as a
 * ".cyg" file. When the loader is asynchronous, it reports progress through aSyncListener while
 * convert pumps the message loop, waiting until asyncSink is cleared or cancel is set. The loop,
 * the cancel button and the status callback all share the fields asyncBase, asyncSink, cancel and
 * errorStrings. Failed targets are collected in errorStrings and listed after the form closes; if
 * none failed, the user sees a count of converted objects instead.
 */
using System;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.PrilaZo.Threading;
using Torvolio.CyVisu.Files;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinProgressBar;

namespace Torvolio.PlugIns.Converter
{
	public class ProgressDialog : Form
	{
		private delegate void ProgressUpdateHandler (int progress, UltraProgressBar progressBar);
		private UltraButton btnCancel;
		private UltraLabel lblDialogTitle;
		private UltraLabel lblCurrentFile;
		private UltraProgressBar progressBarOverall;
		private TorvolioPreview TorvolioPreview;
		private Container components;
		private UltraProgressBar progressBarCurrent;
		/// <summary>
		/// Set by showDialog so the conversion starts only once; Activated fires again each time
		/// the form regains focus, for example after the overwrite question box closes.
		/// </summary>
		private bool abort = false;
		/// <summary>
		/// Set by the cancel button; the wait loop in convert, aSyncListener and the per-file loop
		/// all stop on it.
		/// </summary>
		private bool cancel = false;
		private AsyncIoBase asyncBase;
		private AsyncIoSink asyncSink;
		/// <summary>
		/// True when the current file was loaded synchronously into the preview instead of through
		/// asyncBase; convert then converts TorvolioPreview.CurrentObject.
		/// </summary>
		private bool inefficientDropMode = false;
		private string[] files;
		/// <summary>
		/// Counts calls to convertObject that reached the save step; DisplayErrors puts it in the
		/// success message.
		/// </summary>
		private int cCounter = 0;
		private bool batchMode;
		/// <summary>
		/// Replaced at the start of convert, then filled by convert and convertObject with source
		/// or target paths that failed.
		/// </summary>
		private StringCollection errorStrings = new StringCollection();
		private TorvolioObjectScaling.ConverterSettings rawObjectData;
		private Label lblStatus;
		private TorvolioObjectScaling.ConverterDialogData batchFileData;

		/// <param name="fileNames">
		///     files to convert
		/// </param>
		/// <param name="isBatchMode">
		///     convert each file separately
		/// </param>
		/// <param name="settings">
		///     object settings
		/// </param>
		/// <param name="dialogData">
		///     target directory settings
		/// </param>
		internal ProgressDialog(string[] fileNames, bool isBatchMode, TorvolioObjectScaling.ConverterSettings settings, TorvolioObjectScaling.ConverterDialogData dialogData)
		{
			InitializeComponent();
			batchMode = isBatchMode;
			lblDialogTitle.Text = ResourceHelper.GetString("strConverting3DObjects");
			lblCurrentFile.Text = ResourceHelper.GetString("strConvertTitle");
			rawObjectData = settings;
			batchFileData = dialogData;
			files = fileNames;
		}
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">
		///     true to release managed resources
		/// </param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
			// Any load still pending when the form is disposed is aborted here, after the base
			// form has been disposed.
			if (asyncSink != null) {
				asyncSink.Abort(100L);
			}
		}
		
		private void showDialog (object sender, EventArgs e)
		{
			// Runs the whole conversion synchronously inside the Activated handler, then closes
			// the form.
			if (!abort) {
				abort = true;
				if (batchMode) {
					// With batchMode set, each file is converted separately; otherwise
					// batchConvert writes the preview scene into one file named by the first
					// entry.
					convert(files);
				} else {
					batchConvert(files);
				}
				Close();
			}
		}
		
		private void cancleDlgListener (object sender, EventArgs e)
		{
			// Detaches the status listener before stopping, so no further ticks reach
			// aSyncListener. Clearing asyncBase makes convert skip adding the scene of the aborted
			// file.
			if (!cancel) {
				lblCurrentFile.Text = ResourceHelper.GetString("strOperationIsAborting");
				if (asyncBase != null) {
					asyncBase.eventStatusTick -= aSyncListener;
				}
				if (InvokeRequired) {
					Invoke(new Converter.VoidDelegate(cancelAsyncOperation));
				} else {
					cancelAsyncOperation();
				}
				asyncBase = null;
				cancel = true;
			}
		}
		
		/// <summary>
		/// Can be raised off the UI thread. While the state is WORKING, it forwards OverallProgress
		/// to progressBarCurrent. Any other state runs cancelAsyncOperation, which clears asyncSink
		/// and so ends the wait loop in convert.
		/// </summary>
		private void aSyncListener(StatusTickEventArgs e)
		{
			if ((e.State == ThreadBaseState.WORKING) && !cancel) {
				// Takes a local copy because the cancel handler can set asyncBase to null between
				// the null check and the use.
				AsyncIoBase currentBase = asyncBase;
				if (currentBase != null) {
					updateProgressBar(((SharedProgressData) (currentBase.Data)).OverallProgress, progressBarCurrent);
				}
			} else {
				if (InvokeRequired) {
					Invoke(new Converter.VoidDelegate(cancelAsyncOperation));
				} else {
					cancelAsyncOperation();
				}
			}
		}
		
		private void deactiveListener(object sender, EventArgs e)
		{
			// Forces a full garbage collection every time the form loses activation.
			GC.Collect();
		}
		
		/// <summary>
		///     async load.
		/// </summary>
		/// <param name="fileName">
		///     file
		/// </param>
		/// <returns>
		///     true if the file can be loaded
		/// </returns>
		private bool asyncload(string fileName)
		{
			// Picks a loader in two passes: first one that supports the extension and loads
			// asynchronously, then any loader that supports the extension. Returns false when
			// neither pass finds one.
			string extension = 
			System.IO.Path.GetExtension 
			     (fileName);
			// Resets the per-file state so nothing left over from the previous file is used.
			asyncBase = null;
			inefficientDropMode = false;
			progressBarCurrent.Visible = true;
			ISceneNodeLoader selectedLoader = null;
			foreach (ILoader loader in IOManager.IORegistry[CyFileType.DirectX].Loaders) {
				ISceneNodeLoader isceneNodeLoader = (ISceneNodeLoader)loader;
				if (loader.SupportedFileTypes.IncludesExtension(extension) && isceneNodeLoader.AsynchronousSupport) {
					selectedLoader = isceneNodeLoader;
					break;
				}
			}
			if (selectedLoader == null) {
				foreach (ILoader loader in IOManager.IORegistry[CyFileType.DirectX].Loaders) {
					ISceneNodeLoader iSceneNodeLoader = (ISceneNodeLoader) loader;
					if (loader.SupportedFileTypes.IncludesExtension(extension)) {
						selectedLoader = iSceneNodeLoader;
						break;
					}
				}
			}
			if (selectedLoader == null) {
				return false;
			}
			if (!selectedLoader.AsynchronousSupport) {
				// Synchronous loaders are accepted only for ".aco" files, compared
				// case-insensitively. Such a file is loaded straight into the preview and
				// asyncBase stays null, so convert takes the inefficientDropMode branch.
				if (string.Compare(System.IO.Path.GetExtension(fileName.ToLower()), ".aco", true) == 0) {
					TorvolioPreview.ClearScene();
					TorvolioPreview.CurrentObject = TorvolioPreview.AddObject(fileName);
					TorvolioPreview.ShowAll();
					inefficientDropMode = true;
					progressBarCurrent.Visible = false;
					return true;
				}
				return false;
			}
			AsyncIoData data = new AsyncIoData();
			data.FileName = fileName;
			asyncBase = selectedLoader as AsyncIoBase;
			// The listener is attached before AsyncLoad; loading itself begins only when convert
			// calls asyncSink.Start.
			asyncBase.eventStatusTick += aSyncListener;
			asyncSink = selectedLoader.AsyncLoad(data);
			return true;
		}
		
		/// <summary>
		///     batch convert.
		/// </summary>
		/// <param name="fileNames">
		///     files
		/// </param>
		private void batchConvert(string[] fileNames)
		{
			// The extension of the first file name picks the first matching Mesh writer. All
			// objects now in the preview scene are grouped and written to that first file; if no
			// writer matches, nothing is written.
			string extension = 
			System.IO.Path.GetExtension 
			     (fileNames[0]);
			IGroupNode group = 
			TorvolioPreview.CreateGroup 
			     ();
			foreach (IWriter writer in IOManager.IORegistry[CyFileType.Mesh].Writers) {
				ISceneNodeWriter iSceneNodeWriter = (ISceneNodeWriter) writer;
				if (writer.SupportedFileTypes.IncludesExtension(extension)) {
					for (int i = 0; i < TorvolioPreview.Scene.Objects.Count; i++) {
						group.AddChild(TorvolioPreview.Scene.Objects[i]);
					}
					iSceneNodeWriter.Write(group, fileNames[0]);
					break;
				}
			}
		}
		
		/// <summary>
		///     cancel Operation.
		/// </summary>
		private void cancelAsyncOperation()
		{
			// Clearing asyncSink is what releases the DoEvents wait loop in convert. A failing
			// Stop is only logged.
			if (asyncBase != null) {
				try {
					if (asyncSink != null) {
						asyncSink.Stop(100);
					}
				}
				catch (Exception 
				      exception) {
					Logging.Log(this, "ObjectLoaded", exception.Message, LoggingType
						         .Error);
				}
				asyncBase.eventStatusTick -= aSyncListener;
				asyncSink = null;
			}
			TorvolioPreview.ShowAll();
		}
		
		/// <summary>
		///     convert.
		/// </summary>
		/// <param name="fileNames">
		///     files
		/// </param>
		private void convert(string[] fileNames)
		{
			try {
				// The bar's value is set to i before each file, so for 3 files it reads 0, 1 and 2
				// and never reaches the maximum.
				progressBarOverall.Maximum = fileNames.Length;
				errorStrings = new StringCollection();
				for (int i = 0; i < fileNames.Length; i++) {
					lblStatus.Text = ResourceHelper.GetString("strLoadingObject");
					string sourceFile = fileNames[i];
					string targetFile = sourceFile;
					if (batchFileData.WithStructure) {
						// This keeps the path below CurrentDirectory. With CurrentDirectory
						// "C:\in" and source "C:\in\a\b.3ds", the result is "a\b", with the
						// leading separator removed.
						targetFile = targetFile.Remove(0, batchFileData.CurrentDirectory.Length).TrimStart(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar);
						// Drops the extension from the relative path while keeping its folders.
						string extension = System.IO.Path.GetExtension(targetFile);
						targetFile = targetFile.Remove(targetFile.Length - extension.Length);
					} else {
						// Flat mode keeps only the bare name, so "C:\in\a\b.3ds" becomes "b".
						targetFile = System.IO.Path.GetFileNameWithoutExtension(targetFile);
					}
					// For example, TargetDirectory "D:\out" and relative path "a\b" give
					// "D:\out\a\b.cyg".
					targetFile = System.IO.Path.Combine(batchFileData.SameDirectory ? batchFileData.CurrentDirectory : batchFileData.TargetDirectory, targetFile) + ".cyg";
					// A file is converted when the target is missing. When it exists, it is
					// converted unless FileHandle is UseExisting or, under Ask, the user answers
					// No; the question box appears only under Ask.
					if (!System.IO.File.Exists(targetFile) || (batchFileData.FileHandle != FileHandling.Ask || MessageBox.Show(ResourceHelper.GetString("msgOverWriteFile").Replace("%s", targetFile), ResourceHelper.GetString("strOverWriteFileTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.No) && batchFileData.FileHandle != FileHandling.UseExisting) {
						TorvolioPreview.Scene.ClearScene();
						lblCurrentFile.Text = sourceFile;
						progressBarOverall.Value = i;
						// A file with no usable loader is skipped without an errorStrings entry.
						if (!asyncload(sourceFile)) {
							cancelAsyncOperation();
						} else {
							// Targets of 260 characters or more are skipped without an
							// errorStrings entry; missing target folders are created first.
							if (targetFile.Length < 260) {
								if (!System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(targetFile))) {
									System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(targetFile));
								}
								if (asyncBase != null) {
									asyncSink.Start();
									// Pumps window messages so the progress bar and cancel button
									// keep working during the load.
									while (asyncSink != null && !cancel) {
										Application.DoEvents();
									}
									if (asyncBase != null) {
										// A load that produced no scene records the source file
										// and moves on to the next one.
										if (asyncBase.Data.Scene == null) {
											errorStrings.Add(sourceFile);
											continue;
										}
										TorvolioPreview.Scene.AddObject(asyncBase.Data.Scene);
										TorvolioPreview.ShowAll();
										TorvolioPreview.Refresh();
										convertObject(asyncBase.Data.Scene, targetFile);
										asyncBase.eventStatusTick -= aSyncListener;
									}
								} else if (inefficientDropMode) {
									convertObject(TorvolioPreview.CurrentObject, targetFile);
									Application.DoEvents();
								}
								// After a cancel, the remaining files are not processed.
								if (cancel) {
									break;
								}
							}
						}
					}
				}
				// The form is closed before the summary or error dialog is shown.
				Close();
				DisplayErrors();
				asyncBase = null;
			} catch (Exception ex) {
				Logging.Log(this, "Convert", ex.Message, LoggingType.Error);
			}
		}
		
		/// <summary>
		///     convert Object.
		/// </summary>
		/// <param name="objectNode">
		///     object scene
		/// </param>
		/// <param name="targetPath">
		///     path
		/// </param>
		/// <returns>
		///     false if the object could not be converted
		/// </returns>
		private bool convertObject(ISceneNode objectNode, string targetPath)
		{
			// Applies the settings in a fixed order: uniform scale, default Z, drop mode, material
			// changes, welding, then a Z rotation baked into the geometry. It then adds the chunks
			// and saves the scene.
			lblStatus.Text = ResourceHelper.GetString("strConvertingObject");
			lblStatus.Refresh();
			try {
				if (objectNode == null) {
					errorStrings.Add(targetPath);
					return false;
				}
				objectNode.TransformControl.ScaleBy(rawObjectData.ScaleFactor, rawObjectData.ScaleFactor, rawObjectData.ScaleFactor);
				objectNode.DefaultZ = rawObjectData.DefaultZ;
				objectNode.DropMode = rawObjectData.DropMode;
				if (rawObjectData.ChangeShininess) {
					TorvolioObjectScaling.ScaledObjectProperties.SetShininess(objectNode, rawObjectData.Shininess);
				}
				if (rawObjectData.TwoSidedMat) {
					TorvolioObjectScaling.ScaledObjectProperties.EnableTwoSidedMaterials(objectNode);
				}
				if (rawObjectData.ChangeSpecularRate) {
					TorvolioObjectScaling.ScaledObjectProperties.SetSpecularIntensity(objectNode, rawObjectData.SpecularRate);
				}
				// A factor of exactly 1.0 leaves the diffuse values unchanged, so the call is
				// skipped.
				if (rawObjectData.DiffuseFactor != 1.0 && rawObjectData.ChangeDiffuseRate) {
					TorvolioObjectScaling.ScaledObjectProperties.ApplyDiffuseFactor(objectNode, rawObjectData);
				}
				if (rawObjectData.WeldMaterials) {
					objectNode.WeldMaterials(true);
					objectNode.WeldGeometry();
				}
				if (rawObjectData.RotateZ && rawObjectData.RotationZ != 0.0) {
					objectNode.TransformControl.RotateZ(rawObjectData.RotationZ);
					objectNode.ApplyTransformToGeometry();
				}
				// The info and PDF chunks go on the last object of the preview scene, not on
				// objectNode.
				ISceneNode sceneNode = TorvolioPreview.Scene.Objects[TorvolioPreview.Scene.Objects.Count - 1];
				if (rawObjectData.CreateInfoChunk && !TorvolioObjectScaling.ScaledObjectProperties.WriteInfoChunk(sceneNode, targetPath, rawObjectData)) {
					errorStrings.Add(targetPath + ResourceHelper.GetString("strInfoChunkFailed"));
				}
				if (rawObjectData.DocumentName != string.Empty && !TorvolioObjectScaling.ScaledObjectProperties.EmbedPdfChunk(sceneNode, rawObjectData.DocumentName, targetPath)) {
					errorStrings.Add(targetPath + ResourceHelper.GetString("strPdfChunkFailed"));
				}
				// The whole preview scene is saved, not only objectNode.
				if (!TorvolioPreview.Scene.SaveAsObject(targetPath)) {
					errorStrings.Add(targetPath);
				}
				// The counter still rises when a chunk or save failure was recorded above.
				cCounter++;
				return true;
			} catch {
				errorStrings.Add(targetPath);
				return false;
			}
		}
		
		/// <summary>
		/// Calls from other threads re-run this method on the UI thread. Values of 100 or more are
		/// not assigned, so the bar keeps its last lower value.
		/// </summary>
		private void updateProgressBar(int progress, UltraProgressBar progressBar)
		{
			if (progressBar.InvokeRequired) {
				ProgressUpdateHandler dele = updateProgressBar;
				Invoke(dele, progress, progressBar);
				return;
			}
			if (progress < 100) {
				progressBar.Value = progress;
			}
		}
		
		/// <summary>
		///     display Errors.
		/// </summary>
		private void DisplayErrors()
		{
			// With no recorded failures the user gets the converted count; otherwise
			// ConvertErrorDlg lists errorStrings.
			if (errorStrings.Count == 0) {
				MessageBox.Show(ResourceHelper.GetString("strDirConverted").Replace("%n", cCounter.ToString()), ResourceHelper.GetString("strConvertTitle"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			} else {
				using (ConvertErrorDlg errorDlg = new ConvertErrorDlg{
					ErrorList = errorStrings
				}) {
					errorDlg.ShowDialog((IWin32Window) this);
				}
			}
		}
		
		/// <summary>
		/// Wires btnCancel to cancleDlgListener, Activated to showDialog and Deactivate to
		/// deactiveListener, and sets up the preview control that hosts the loaded objects.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(ProgressDialog));
			btnCancel = new UltraButton();
			lblDialogTitle = new UltraLabel();
			lblCurrentFile = new UltraLabel();
			progressBarOverall = new UltraProgressBar();
			TorvolioPreview = new TorvolioPreview();
			progressBarCurrent = new UltraProgressBar();
			lblStatus = new Label();
			SuspendLayout();
			// 
			// btnCancel
			// 
			btnCancel.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless;
			btnCancel.DialogResult = DialogResult.Cancel;
			resources.ApplyResources(btnCancel, "btnCancel");
			btnCancel.Name = "btnCancel";
			btnCancel.Click += cancleDlgListener;
			// 
			// lblDialogTitle
			// 
			resources.ApplyResources(lblDialogTitle, "lblDialogTitle");
			lblDialogTitle.Name = "lblDialogTitle";
			// 
			// lblCurrentFile
			// 
			resources.ApplyResources(lblCurrentFile, "lblCurrentFile");
			lblCurrentFile.Name = "lblCurrentFile";
			// 
			// progressBarOverall
			// 
			progressBarOverall.BorderStyle = Infragistics.Win.UIElementBorderStyle.Etched;
			resources.ApplyResources(progressBarOverall, "progressBarOverall");
			progressBarOverall.Name = "progressBarOverall";
			// 
			// TorvolioPreview
			// 
			TorvolioPreview.AllowDrop = true;
			TorvolioPreview.BackColor = Color.RoyalBlue;
			TorvolioPreview.BackgroundBottomColor = Color.FromArgb(127, 255, 127, 0);
			TorvolioPreview.BackgroundColor = Color.FromArgb(65, 105, 225, 255);
			TorvolioPreview.BackgroundHighColor = Color.FromArgb(127, 127, 255, 0);
			TorvolioPreview.BackgroundLowColor = Color.FromArgb(0, 102, 0, 0);
			TorvolioPreview.BackgroundMode = BackgroundMode.BlackBackground;
			TorvolioPreview.BackgroundTopColor = Color.FromArgb(0, 0, 102, 0);
			TorvolioPreview.BackpicURL = "";
			TorvolioPreview.CurrentObject = null;
			TorvolioPreview.DisplayMode = DisplayMode.Texture;
			TorvolioPreview.DrawSnapGhost = true;
			TorvolioPreview.FixedLineColor = Color.Black;
			TorvolioPreview.FixedLines = false;
			TorvolioPreview.InternalLightsOn = true;
			resources.ApplyResources(TorvolioPreview, "TorvolioPreview");
			TorvolioPreview.MeasurementFactor = 1.0;
			TorvolioPreview.MeasurementLabel = "m";
			TorvolioPreview.MeasurementsVisible = true;
			TorvolioPreview.MenuEnabled = true;
			TorvolioPreview.Name = "TorvolioPreview";
			TorvolioPreview.ObjectBasePath = "";
			TorvolioPreview.ObjectsLightsOn = false;
			TorvolioPreview.ObjectURL = "";
			TorvolioPreview.Ortho = false;
			TorvolioPreview.PhiPsiLocked = false;
			TorvolioPreview.PickRadius = 7.5;
			TorvolioPreview.RayAntialias = AntialiasMode.Normal;
			TorvolioPreview.ShowFaceNormals = false;
			TorvolioPreview.ShowVertexNormals = false;
			TorvolioPreview.SnapEditing = false;
			TorvolioPreview.SnapEnabled = true;
			TorvolioPreview.SnapPointColor = Color.FromArgb(127, 0, 0, 0);
			TorvolioPreview.SnapPointHighlightColor = Color.FromArgb(255, 0, 0);
			TorvolioPreview.SnapPointRadius = 16;
			TorvolioPreview.SnapPointsVisible = false;
			TorvolioPreview.SnapPointTransparency = 0.25;
			TorvolioPreview.SnapRadius = 0.3;
			TorvolioPreview.SnapsOn = SnapFlags.Grid | SnapFlags.ObjectSnaps | SnapFlags.GridSnaps | SnapFlags.ObjectBoundingBoxSnaps;
			TorvolioPreview.TextureBasePath = "";
			TorvolioPreview.UIEnabled = true;
			TorvolioPreview.Zoom = 100.0;
			// 
			// progressBarCurrent
			// 
			progressBarCurrent.BorderStyle = Infragistics.Win.UIElementBorderStyle.Etched;
			resources.ApplyResources(progressBarCurrent, "progressBarCurrent");
			progressBarCurrent.Name = "progressBarCurrent";
			// 
			// lblStatus
			// 
			resources.ApplyResources(lblStatus, "lblStatus");
			lblStatus.Name = "lblStatus";
			// 
			// $this
			// 
			resources.ApplyResources(this, "$this");
			ControlBox = false;
			Controls.Add(lblStatus);
			Controls.Add(progressBarCurrent);
			Controls.Add(TorvolioPreview);
			Controls.Add(progressBarOverall);
			Controls.Add(lblCurrentFile);
			Controls.Add(lblDialogTitle);
			Controls.Add(btnCancel);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			Name = "ProgressDialog";
			Deactivate += deactiveListener;
			Activated += showDialog;
			ResumeLayout(false);
			PerformLayout();
		}
	}
}
