/*
 * Edits the timber cross-sections (width and height) of roof members for the roof style held in
 * Data, which must be a RoofStyleBaseProperties. UpdateDialogData(false) copies the style's
 * default crease, default section and style-level sizes into the numeric editors.
 * UpdateDialogData(true) writes the editors back to the default crease and section, then to every
 * section and crease in RoofSections. The inherited updatingDialogData flag blocks re-entry and
 * stops the rafter handlers from raising change events while the page fills itself. The kerf depth
 * editor writes to the style on each change.
 */
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo;
using Infragistics.Win.Misc;
using System;
using System.ComponentModel;
using System.Resources;
using System.Windows.Forms;

namespace Torvolio.PlugIns.RoofConstruction
{
	public partial class WoodDimensionsPage : CyUserDialogPage
	{
		#region Fields

		/// <summary>
		/// Each roof member has a width editor, a height editor and a label. All are created in
		/// InitializeLayout and stay null until it runs.
		/// </summary>
		private Label lblElement;
		private Label lblWidth;
		private Label lblHeight;
		private NumericEditor numRafterWidth;
		private Label lblRafter;
		private NumericEditor numRafterHeight;
		private NumericEditor numCollarBeamHeight;
		private NumericEditor numCollarBeamWidth;
		private Label lblCollarBeam;
		private NumericEditor numRidgePurlinHeight;
		private NumericEditor numRidgePurlinWidth;
		private Label lblRidgePurlin;
		private NumericEditor numInferiorPurlinHeight;
		private NumericEditor numInferiorPurlinWidth;
		private Label lblInferiorPurlin;
		private NumericEditor numCommonPurlinHeight;
		private NumericEditor numCommonPurlinWidth;
		private Label lblCommonPurlin;
		private NumericEditor numRidgeValleyRafterHeight;
		private NumericEditor numRidgeValleyRafterWidth;
		private Label lblRidgeValleyRafter;
		private NumericEditor numCollarBoardHeight;
		private NumericEditor numCollarBoardWidth;
		private Label lblCollarBoard;
		/// <summary>
		/// Holds every member editor and label; the kerf depth editor sits apart in
		/// ultraPurlinDepth.
		/// </summary>
		private UltraGroupBox groupWoodDimensions;
		private NumericEditor numKerfDepth;
		private UltraGroupBox ultraPurlinDepth;
		private Label labelKerfDepth;
		/// <summary>
		/// Released in Dispose when it is not null.
		/// </summary>
		private IContainer components;

		#endregion //Fields

		#region Constructors

		/// <summary>
		/// Passes false, so the controls are built at once.
		/// </summary>
		public WoodDimensionsPage()
			: this(false)
		{ }

		/// <summary>
		/// With preInitialize true, only the page size and title are read from resources and no
		/// controls are created. PostInitialize must then run before UpdateDialogData or any editor
		/// is touched, because the editor fields are still null.
		/// </summary>
		public WoodDimensionsPage(bool preInitialize)
		{
			if (preInitialize)
			{
				this.preInitialized = true;

				// These "$this.Size" and "$this.Text" entries are among those that
				// ApplyResources(this, "$this") applies during the full layout.
				ResourceManager rm = new ResourceManager(typeof(WoodDimensionsPage));
				this.preInitSize = (System.Drawing.Size)rm.GetObject("$this.Size");
				this.preInitText = rm.GetString("$this.Text");
			}
			else
				InitializeLayout();
		}

		#endregion //Constructors

		#region Methods

		#region Overrides

		/// <summary>
		/// The component container is disposed only on explicit disposal, not from a finalizer; the
		/// base class then releases the rest.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
				if (components != null)
					components.Dispose();

			base.Dispose(disposing);
		}

		/// <summary>
		/// Completes a page created with preInitialize true: the base step runs first, then the
		/// controls are built.
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();
			InitializeLayout();
		}

		#endregion //Overrides

		#region Events

		/// <summary>
		/// When the page is not loading itself, this checks whether the rafter height now differs
		/// from the default crease rafter height by more than 0.0001. If it does, listeners are
		/// asked through an AEC event whether the change may stand. For example, a stored 0.2 and
		/// an edited 0.20005 differ by 0.00005, so no event is raised.
		/// </summary>
		private void numRafterHeight_ValueChanged(object sender, EventArgs e)
		{
			if (!this.updatingDialogData)
			{
				RoofStyleBaseProperties roofStyle = this.Data as RoofStyleBaseProperties;
				if (roofStyle != null)
					if (Math.Abs(this.numRafterHeight.Value - roofStyle.DefaultCrease.Rafter.Height) > 0.0001)
					{
						// The event carries the whole style as its data, with the properties
						// description, and listeners reply through returnedData.
						FenviVan.MelvaTix.AECEventArgs eventArgs = new FenviVan.MelvaTix.AECEventArgs(this.Data, FenviVan.MelvaTix.eAECEventArgsDescription.eProperties);
						FenviVan.MelvaTix.AECEvents.FireOnInsertBaseObject("WoodDimensionsPage.RafterChanged", eventArgs);
						// A listener answering the string "CANCEL" vetoes the edit. The editors
						// are reloaded from the style, which undoes the typed value, and the
						// page-changed notification is skipped.
						if (eventArgs.returnedData is string r && r == "CANCEL")
						{
							// updatingDialogData is false in this branch, so the load runs in
							// full. While it sets the editors, its own flag keeps those writes
							// from raising the event again.
							this.UpdateDialogData(false);
							return;
						}
					}
			}
			// Reached on every path except a veto, including while the page is loading itself and
			// when Data is not a roof style.
			this.OnDialogPageChanged(sender, e);
		}

		/// <summary>
		/// Uses the same veto logic as the height handler but compares against the default crease
		/// rafter width. It raises the same "WoodDimensionsPage.RafterChanged" event name.
		/// </summary>
		private void numRafterWidth_ValueChanged(object sender, EventArgs e)
		{
			if (!this.updatingDialogData)
			{
				RoofStyleBaseProperties roofStyle = this.Data as RoofStyleBaseProperties;
				if (roofStyle != null)
					if (Math.Abs(this.numRafterWidth.Value - roofStyle.DefaultCrease.Rafter.Width) > 0.0001)
					{
						FenviVan.MelvaTix.AECEventArgs eventArgs = new FenviVan.MelvaTix.AECEventArgs(this.Data, FenviVan.MelvaTix.eAECEventArgsDescription.eProperties);
						FenviVan.MelvaTix.AECEvents.FireOnInsertBaseObject("WoodDimensionsPage.RafterChanged", eventArgs);
						if (eventArgs.returnedData is string r && r == "CANCEL")
						{
							this.UpdateDialogData(false);
							return;
						}
					}
			}
			this.OnDialogPageChanged(sender, e);
		}

		/// <summary>
		/// Writes kerf depth straight to the style on each change, without waiting for
		/// UpdateDialogData(true). It has no updatingDialogData guard, so it also runs when the
		/// load path sets this editor.
		/// </summary>
		private void numKerfDepth_ValueChanged(object sender, EventArgs e)
		{
			try
			{
				// If Data is not a roof style, roofStyle is null and the next line throws a
				// NullReferenceException, which the catch below only logs.
				RoofStyleBaseProperties roofStyle = this.Data as RoofStyleBaseProperties;
				// The 0.0001 tolerance skips the write when the editor already matches
				// DefaultKerfDepth.
				if (Torvolio.CyMath.Util.Abs(this.numKerfDepth.Value - roofStyle.DefaultKerfDepth) > 0.0001)
				{
					roofStyle.DefaultKerfDepth = this.numKerfDepth.Value;
					// The value is stored on the style first, then passed with the style to
					// SetRafterKervDepth.
					RoofStyleBaseProperties.SetRafterKervDepth(roofStyle, this.numKerfDepth.Value);
				}
			}
			catch (Exception ex)
			{
				// Only the stack trace is logged. OnDialogPageChanged is never called from this
				// handler, on success or failure.
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
			}
		}

		#endregion //Events

		#region Protected

		/// <summary>
		/// Moves values between the editors and the roof style: false loads the editors from the
		/// style, and true saves the editors into it. It returns Unchanged on re-entry, Error when
		/// Data is not a roof style, FullUpdateOk after a load and UpdateOk after a save.
		/// </summary>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// A call made while another is still running returns Unchanged and touches nothing.
			if (this.updatingDialogData)
				return UpdateDialogDataResult.Unchanged;

			// Set before any editor is written, so the rafter handlers see a load in progress and
			// raise no events.
			this.updatingDialogData = true;

			UpdateDialogDataResult result;
			RoofStyleBaseProperties roofStyle = this.Data as RoofStyleBaseProperties;
			// The flag must be cleared on this early return as well, or every later call would
			// return Unchanged.
			if (roofStyle == null)
			{
				this.updatingDialogData = false;
				return UpdateDialogDataResult.Error;
			}

			if (!updateDialogData)
			{
				RoofCrease crease = roofStyle.DefaultCrease;
				RoofSection roofSection = roofStyle.DefaultSection;

				// GetWoodDimension's bool selects height when true and width when false, matching
				// the Height and Width editors. SetWoodDimension on the save path follows the same
				// convention.
				this.numRafterWidth.Value = crease.GetWoodDimension(RoofComponentType.Rafter, false);
				this.numRafterHeight.Value = crease.GetWoodDimension(RoofComponentType.Rafter, true);
				this.numCollarBeamWidth.Value = crease.GetWoodDimension(RoofComponentType.Collar, false);
				this.numCollarBeamHeight.Value = crease.GetWoodDimension(RoofComponentType.Collar, true);
				// The inferior purlin is read from the default section rather than the crease,
				// with Size.x as width and Size.y as height.
				this.numInferiorPurlinWidth.Value = roofSection.InferiorPurlin.Size.x;
				this.numInferiorPurlinHeight.Value = roofSection.InferiorPurlin.Size.y;
				this.numCommonPurlinWidth.Value = crease.GetWoodDimension(RoofComponentType.Purlin, false);
				this.numCommonPurlinHeight.Value = crease.GetWoodDimension(RoofComponentType.Purlin, true);
				// The ridge purlin is read from the default crease here. The save path writes it
				// to RidgePurlin.Size on the default section and on each section.
				this.numRidgePurlinWidth.Value = crease.GetWoodDimension(RoofComponentType.RidgePurlin, false);
				this.numRidgePurlinHeight.Value = crease.GetWoodDimension(RoofComponentType.RidgePurlin, true);
				// The collar board editors show the style-level SizeValleyBoard, and the
				// ridge/valley rafter editors show SizeHipValleyRafter. Both use x as width and y
				// as height.
				this.numCollarBoardHeight.Value = roofStyle.SizeValleyBoard.y;
				this.numCollarBoardWidth.Value = roofStyle.SizeValleyBoard.x;
				this.numRidgeValleyRafterWidth.Value = roofStyle.SizeHipValleyRafter.x;
				this.numRidgeValleyRafterHeight.Value = roofStyle.SizeHipValleyRafter.y;
				// This write fires numKerfDepth_ValueChanged, which has no updatingDialogData
				// guard.
				this.numKerfDepth.Value = roofStyle.DefaultKerfDepth;
				result = UpdateDialogDataResult.FullUpdateOk;
			}
			else
			{
				// Save order is: default section purlins, default crease rafters, cornice heights,
				// StartFireUpdateDialog, the remaining default crease and style-level sizes, and
				// finally the same values pushed into every section and crease.
				RoofSection roofSection = roofStyle.DefaultSection;

				// establish all crease's style
				// Update the values for each section
				roofSection.InferiorPurlin.Size.x = this.numInferiorPurlinWidth.Value;
				roofSection.InferiorPurlin.Size.y = this.numInferiorPurlinHeight.Value;
				roofSection.RidgePurlin.Size.x = this.numRidgePurlinWidth.Value;
				roofSection.RidgePurlin.Size.y = this.numRidgePurlinHeight.Value;

				// Update for crease in Style
				RoofCrease roofCrease = roofStyle.DefaultCrease;
				// The rafter sizes must be in place before the cornice, because the cornice height
				// is derived from the new rafter height.
				roofCrease.SetWoodDimension(RoofComponentType.Rafter, false, this.numRafterWidth.Value);
				roofCrease.SetWoodDimension(RoofComponentType.Rafter, true, this.numRafterHeight.Value);

				PrincipalCorniceProperties principalCornice = roofStyle.DefaultCrease.Cornice;
				// The cornice height is the rafter height plus the cornice board width, so a
				// rafter height of 0.20 with a board width of 0.02 gives 0.22.
				principalCornice.Height = this.numRafterHeight.Value + roofStyle.DefaultCrease.Cornice.BoardWidth;
				// Every crease in every section receives the default crease's cornice values
				// through CopyValuesFrom.
				foreach (RoofSection rSection in roofStyle.RoofSections)
					foreach (RoofCrease rCrease in rSection.RoofCreases)
						rCrease.Cornice.CopyValuesFrom(principalCornice);

				// Runs after the rafter and cornice values are saved but before the collar, common
				// purlin, board, hip/valley rafter and kerf values. Code reached through this call
				// sees the new rafter and cornice values while the rest are still old.
				roofStyle.StartFireUpdateDialog();

				// Update the values for each crease
				roofCrease.SetWoodDimension(RoofComponentType.Collar, false, this.numCollarBeamWidth.Value);
				roofCrease.SetWoodDimension(RoofComponentType.Collar, true, this.numCollarBeamHeight.Value);

				roofCrease.SetWoodDimension(RoofComponentType.Purlin, false, this.numCommonPurlinWidth.Value);
				roofCrease.SetWoodDimension(RoofComponentType.Purlin, true, this.numCommonPurlinHeight.Value);

				// Style-level sizes, with x as width and y as height, mirroring the load path.
				roofStyle.SizeValleyBoard.x = this.numCollarBoardWidth.Value;
				roofStyle.SizeValleyBoard.y = this.numCollarBoardHeight.Value;

				roofStyle.SizeHipValleyRafter.x = this.numRidgeValleyRafterWidth.Value;
				roofStyle.SizeHipValleyRafter.y = this.numRidgeValleyRafterHeight.Value;

				// numKerfDepth_ValueChanged also writes this value; here it is stored without
				// calling SetRafterKervDepth.
				roofStyle.DefaultKerfDepth = this.numKerfDepth.Value;

				// Update de crease with the new values
				foreach (RoofSection rSection in roofStyle.RoofSections)
				{
					// Each section takes the same purlin sizes already written to the default
					// section.
					rSection.InferiorPurlin.Size.x = this.numInferiorPurlinWidth.Value;
					rSection.InferiorPurlin.Size.y = this.numInferiorPurlinHeight.Value;
					rSection.RidgePurlin.Size.x = this.numRidgePurlinWidth.Value;
					rSection.RidgePurlin.Size.y = this.numRidgePurlinHeight.Value;
					
					foreach (RoofCrease rCrease in rSection.RoofCreases)
					{
						// Each crease is overwritten with all four member sizes from the editors,
						// so any per-crease values are replaced on save.
						rCrease.SetWoodDimension(RoofComponentType.Rafter, false, this.numRafterWidth.Value);
						rCrease.SetWoodDimension(RoofComponentType.Rafter, true, this.numRafterHeight.Value);
						rCrease.SetWoodDimension(RoofComponentType.Collar, false, this.numCollarBeamWidth.Value);
						rCrease.SetWoodDimension(RoofComponentType.Collar, true, this.numCollarBeamHeight.Value);
						rCrease.SetWoodDimension(RoofComponentType.Purlin, false, this.numCommonPurlinWidth.Value);
						rCrease.SetWoodDimension(RoofComponentType.Purlin, true, this.numCommonPurlinHeight.Value);
						// For creases, the hip/valley rafter size goes through SetWoodDimension;
						// the style keeps its own copy in SizeHipValleyRafter, set above.
						rCrease.SetWoodDimension(RoofComponentType.RidgeValleyRafter, false, this.numRidgeValleyRafterWidth.Value);
						rCrease.SetWoodDimension(RoofComponentType.RidgeValleyRafter, true, this.numRidgeValleyRafterHeight.Value);
					}
				}
				result = UpdateDialogDataResult.UpdateOk;
			}

			this.updatingDialogData = false;
			return result;
		}

		#endregion

		#region Layout

		/// <summary>
		/// Creates every control, applies layout and text from the page's resources, and places the
		/// editors into their group boxes. It is called from the constructor or from
		/// PostInitialize.
		/// </summary>
		private void InitializeLayout()
		{
			// ApplyResources sets each control's properties from the resource entries that start
			// with the name it is given.
			ComponentResourceManager resources = new ComponentResourceManager(typeof(WoodDimensionsPage));
			this.numRafterWidth = new NumericEditor();
			this.lblRafter = new Label();
			this.lblElement = new Label();
			this.lblWidth = new Label();
			this.lblHeight = new Label();
			this.numRafterHeight = new NumericEditor();
			this.numCollarBeamHeight = new NumericEditor();
			this.numCollarBeamWidth = new NumericEditor();
			this.lblCollarBeam = new Label();
			this.numRidgePurlinHeight = new NumericEditor();
			this.numRidgePurlinWidth = new NumericEditor();
			this.lblRidgePurlin = new Label();
			this.numInferiorPurlinHeight = new NumericEditor();
			this.numInferiorPurlinWidth = new NumericEditor();
			this.lblInferiorPurlin = new Label();
			this.numCommonPurlinHeight = new NumericEditor();
			this.numCommonPurlinWidth = new NumericEditor();
			this.lblCommonPurlin = new Label();
			this.numRidgeValleyRafterHeight = new NumericEditor();
			this.numRidgeValleyRafterWidth = new NumericEditor();
			this.lblRidgeValleyRafter = new Label();
			this.numCollarBoardHeight = new NumericEditor();
			this.numCollarBoardWidth = new NumericEditor();
			this.lblCollarBoard = new Label();
			this.groupWoodDimensions = new UltraGroupBox();
			this.numKerfDepth = new NumericEditor();
			this.ultraPurlinDepth = new UltraGroupBox();
			this.labelKerfDepth = new Label();
			((ISupportInitialize)(this.numRafterWidth)).BeginInit();
			((ISupportInitialize)(this.numRafterHeight)).BeginInit();
			((ISupportInitialize)(this.numCollarBeamHeight)).BeginInit();
			((ISupportInitialize)(this.numCollarBeamWidth)).BeginInit();
			((ISupportInitialize)(this.numRidgePurlinHeight)).BeginInit();
			((ISupportInitialize)(this.numRidgePurlinWidth)).BeginInit();
			((ISupportInitialize)(this.numInferiorPurlinHeight)).BeginInit();
			((ISupportInitialize)(this.numInferiorPurlinWidth)).BeginInit();
			((ISupportInitialize)(this.numCommonPurlinHeight)).BeginInit();
			((ISupportInitialize)(this.numCommonPurlinWidth)).BeginInit();
			((ISupportInitialize)(this.numRidgeValleyRafterHeight)).BeginInit();
			((ISupportInitialize)(this.numRidgeValleyRafterWidth)).BeginInit();
			((ISupportInitialize)(this.numCollarBoardHeight)).BeginInit();
			((ISupportInitialize)(this.numCollarBoardWidth)).BeginInit();
			((ISupportInitialize)(this.groupWoodDimensions)).BeginInit();
			// BeginInit and SuspendLayout hold back initialization and layout until all properties
			// and children are set. The matching EndInit and ResumeLayout calls come at the end of
			// the method.
			this.groupWoodDimensions.SuspendLayout();
			((ISupportInitialize)(this.numKerfDepth)).BeginInit();
			((ISupportInitialize)(this.ultraPurlinDepth)).BeginInit();
			this.ultraPurlinDepth.SuspendLayout();
			((ISupportInitialize)(this)).BeginInit();
			this.SuspendLayout();
			// 
			// numRafterWidth
			// 
			this.numRafterWidth.BackColor = System.Drawing.Color.Transparent;
			// Every numeric editor gets the same settings: a transparent background, DecimalPlaces
			// -4, a range of -1000 to 1000 and the Length value type. ApplyResources adds the
			// properties held in resources.
			this.numRafterWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numRafterWidth, "numRafterWidth");
			this.numRafterWidth.MaxValue = 1000D;
			this.numRafterWidth.MinValue = -1000D;
			this.numRafterWidth.Name = "numRafterWidth";
			// Initial value, which UpdateDialogData(false) replaces with the style's value.
			this.numRafterWidth.Value = 1D;
			this.numRafterWidth.ValueType = NumericValueType.Length;
			// 
			// lblRafter
			// 
			resources.ApplyResources(this.lblRafter, "lblRafter");
			this.lblRafter.Name = "lblRafter";
			// 
			// lblElement
			// 
			resources.ApplyResources(this.lblElement, "lblElement");
			this.lblElement.Name = "lblElement";
			// 
			// lblWidth
			// 
			resources.ApplyResources(this.lblWidth, "lblWidth");
			this.lblWidth.Name = "lblWidth";
			// 
			// lblHeight
			// 
			resources.ApplyResources(this.lblHeight, "lblHeight");
			this.lblHeight.Name = "lblHeight";
			// 
			// numRafterHeight
			// 
			this.numRafterHeight.BackColor = System.Drawing.Color.Transparent;
			this.numRafterHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numRafterHeight, "numRafterHeight");
			this.numRafterHeight.MaxValue = 1000D;
			this.numRafterHeight.MinValue = -1000D;
			this.numRafterHeight.Name = "numRafterHeight";
			this.numRafterHeight.Value = 1D;
			this.numRafterHeight.ValueType = NumericValueType.Length;
			// 
			// numCollarBeamHeight
			// 
			this.numCollarBeamHeight.BackColor = System.Drawing.Color.Transparent;
			this.numCollarBeamHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numCollarBeamHeight, "numCollarBeamHeight");
			this.numCollarBeamHeight.MaxValue = 1000D;
			this.numCollarBeamHeight.MinValue = -1000D;
			this.numCollarBeamHeight.Name = "numCollarBeamHeight";
			this.numCollarBeamHeight.Value = 1D;
			this.numCollarBeamHeight.ValueType = NumericValueType.Length;
			// 
			// numCollarBeamWidth
			// 
			this.numCollarBeamWidth.BackColor = System.Drawing.Color.Transparent;
			this.numCollarBeamWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numCollarBeamWidth, "numCollarBeamWidth");
			this.numCollarBeamWidth.MaxValue = 1000D;
			this.numCollarBeamWidth.MinValue = -1000D;
			this.numCollarBeamWidth.Name = "numCollarBeamWidth";
			this.numCollarBeamWidth.Value = 1D;
			this.numCollarBeamWidth.ValueType = NumericValueType.Length;
			// 
			// lblCollarBeam
			// 
			resources.ApplyResources(this.lblCollarBeam, "lblCollarBeam");
			this.lblCollarBeam.Name = "lblCollarBeam";
			// 
			// numRidgePurlinHeight
			// 
			this.numRidgePurlinHeight.BackColor = System.Drawing.Color.Transparent;
			this.numRidgePurlinHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numRidgePurlinHeight, "numRidgePurlinHeight");
			this.numRidgePurlinHeight.MaxValue = 1000D;
			this.numRidgePurlinHeight.MinValue = -1000D;
			this.numRidgePurlinHeight.Name = "numRidgePurlinHeight";
			this.numRidgePurlinHeight.Value = 1D;
			this.numRidgePurlinHeight.ValueType = NumericValueType.Length;
			// 
			// numRidgePurlinWidth
			// 
			this.numRidgePurlinWidth.BackColor = System.Drawing.Color.Transparent;
			this.numRidgePurlinWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numRidgePurlinWidth, "numRidgePurlinWidth");
			this.numRidgePurlinWidth.MaxValue = 1000D;
			this.numRidgePurlinWidth.MinValue = -1000D;
			this.numRidgePurlinWidth.Name = "numRidgePurlinWidth";
			this.numRidgePurlinWidth.Value = 1D;
			this.numRidgePurlinWidth.ValueType = NumericValueType.Length;
			// 
			// lblRidgePurlin
			// 
			resources.ApplyResources(this.lblRidgePurlin, "lblRidgePurlin");
			this.lblRidgePurlin.Name = "lblRidgePurlin";
			// 
			// numInferiorPurlinHeight
			// 
			this.numInferiorPurlinHeight.BackColor = System.Drawing.Color.Transparent;
			this.numInferiorPurlinHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numInferiorPurlinHeight, "numInferiorPurlinHeight");
			this.numInferiorPurlinHeight.MaxValue = 1000D;
			this.numInferiorPurlinHeight.MinValue = -1000D;
			this.numInferiorPurlinHeight.Name = "numInferiorPurlinHeight";
			this.numInferiorPurlinHeight.Value = 1D;
			this.numInferiorPurlinHeight.ValueType = NumericValueType.Length;
			// 
			// numInferiorPurlinWidth
			// 
			this.numInferiorPurlinWidth.BackColor = System.Drawing.Color.Transparent;
			this.numInferiorPurlinWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numInferiorPurlinWidth, "numInferiorPurlinWidth");
			this.numInferiorPurlinWidth.MaxValue = 1000D;
			this.numInferiorPurlinWidth.MinValue = -1000D;
			this.numInferiorPurlinWidth.Name = "numInferiorPurlinWidth";
			this.numInferiorPurlinWidth.Value = 1D;
			this.numInferiorPurlinWidth.ValueType = NumericValueType.Length;
			// 
			// lblInferiorPurlin
			// 
			resources.ApplyResources(this.lblInferiorPurlin, "lblInferiorPurlin");
			this.lblInferiorPurlin.Name = "lblInferiorPurlin";
			// 
			// numCommonPurlinHeight
			// 
			this.numCommonPurlinHeight.BackColor = System.Drawing.Color.Transparent;
			this.numCommonPurlinHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numCommonPurlinHeight, "numCommonPurlinHeight");
			this.numCommonPurlinHeight.MaxValue = 1000D;
			this.numCommonPurlinHeight.MinValue = -1000D;
			this.numCommonPurlinHeight.Name = "numCommonPurlinHeight";
			this.numCommonPurlinHeight.Value = 1D;
			this.numCommonPurlinHeight.ValueType = NumericValueType.Length;
			// 
			// numCommonPurlinWidth
			// 
			this.numCommonPurlinWidth.BackColor = System.Drawing.Color.Transparent;
			this.numCommonPurlinWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numCommonPurlinWidth, "numCommonPurlinWidth");
			this.numCommonPurlinWidth.MaxValue = 1000D;
			this.numCommonPurlinWidth.MinValue = -1000D;
			this.numCommonPurlinWidth.Name = "numCommonPurlinWidth";
			this.numCommonPurlinWidth.Value = 1D;
			this.numCommonPurlinWidth.ValueType = NumericValueType.Length;
			// 
			// lblCommonPurlin
			// 
			resources.ApplyResources(this.lblCommonPurlin, "lblCommonPurlin");
			this.lblCommonPurlin.Name = "lblCommonPurlin";
			// 
			// numRidgeValleyRafterHeight
			// 
			this.numRidgeValleyRafterHeight.BackColor = System.Drawing.Color.Transparent;
			this.numRidgeValleyRafterHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numRidgeValleyRafterHeight, "numRidgeValleyRafterHeight");
			this.numRidgeValleyRafterHeight.MaxValue = 1000D;
			this.numRidgeValleyRafterHeight.MinValue = -1000D;
			this.numRidgeValleyRafterHeight.Name = "numRidgeValleyRafterHeight";
			this.numRidgeValleyRafterHeight.Value = 1D;
			this.numRidgeValleyRafterHeight.ValueType = NumericValueType.Length;
			// 
			// numRidgeValleyRafterWidth
			// 
			this.numRidgeValleyRafterWidth.BackColor = System.Drawing.Color.Transparent;
			this.numRidgeValleyRafterWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numRidgeValleyRafterWidth, "numRidgeValleyRafterWidth");
			this.numRidgeValleyRafterWidth.MaxValue = 1000D;
			this.numRidgeValleyRafterWidth.MinValue = -1000D;
			this.numRidgeValleyRafterWidth.Name = "numRidgeValleyRafterWidth";
			this.numRidgeValleyRafterWidth.Value = 1D;
			this.numRidgeValleyRafterWidth.ValueType = NumericValueType.Length;
			// 
			// lblRidgeValleyRafter
			// 
			resources.ApplyResources(this.lblRidgeValleyRafter, "lblRidgeValleyRafter");
			this.lblRidgeValleyRafter.Name = "lblRidgeValleyRafter";
			// 
			// numCollarBoardHeight
			// 
			this.numCollarBoardHeight.BackColor = System.Drawing.Color.Transparent;
			this.numCollarBoardHeight.DecimalPlaces = -4;
			resources.ApplyResources(this.numCollarBoardHeight, "numCollarBoardHeight");
			this.numCollarBoardHeight.MaxValue = 1000D;
			this.numCollarBoardHeight.MinValue = -1000D;
			this.numCollarBoardHeight.Name = "numCollarBoardHeight";
			this.numCollarBoardHeight.Value = 2D;
			this.numCollarBoardHeight.ValueType = NumericValueType.Length;
			// 
			// numCollarBoardWidth
			// 
			this.numCollarBoardWidth.BackColor = System.Drawing.Color.Transparent;
			this.numCollarBoardWidth.DecimalPlaces = -4;
			resources.ApplyResources(this.numCollarBoardWidth, "numCollarBoardWidth");
			this.numCollarBoardWidth.MaxValue = 1000D;
			this.numCollarBoardWidth.MinValue = -1000D;
			this.numCollarBoardWidth.Name = "numCollarBoardWidth";
			this.numCollarBoardWidth.Value = 1D;
			this.numCollarBoardWidth.ValueType = NumericValueType.Length;
			// 
			// lblCollarBoard
			// 
			resources.ApplyResources(this.lblCollarBoard, "lblCollarBoard");
			this.lblCollarBoard.Name = "lblCollarBoard";
			// 
			// groupWoodDimensions
			// 
			this.groupWoodDimensions.Controls.Add(this.numCommonPurlinWidth);
			this.groupWoodDimensions.Controls.Add(this.lblCommonPurlin);
			this.groupWoodDimensions.Controls.Add(this.numRidgeValleyRafterHeight);
			this.groupWoodDimensions.Controls.Add(this.numRidgeValleyRafterWidth);
			this.groupWoodDimensions.Controls.Add(this.numCollarBeamWidth);
			this.groupWoodDimensions.Controls.Add(this.lblRidgeValleyRafter);
			this.groupWoodDimensions.Controls.Add(this.numCommonPurlinHeight);
			this.groupWoodDimensions.Controls.Add(this.lblCollarBeam);
			this.groupWoodDimensions.Controls.Add(this.numCollarBoardHeight);
			this.groupWoodDimensions.Controls.Add(this.numRidgePurlinHeight);
			this.groupWoodDimensions.Controls.Add(this.numCollarBoardWidth);
			this.groupWoodDimensions.Controls.Add(this.lblCollarBoard);
			this.groupWoodDimensions.Controls.Add(this.numRidgePurlinWidth);
			this.groupWoodDimensions.Controls.Add(this.lblRidgePurlin);
			this.groupWoodDimensions.Controls.Add(this.numRafterWidth);
			this.groupWoodDimensions.Controls.Add(this.lblHeight);
			this.groupWoodDimensions.Controls.Add(this.numInferiorPurlinHeight);
			this.groupWoodDimensions.Controls.Add(this.lblRafter);
			this.groupWoodDimensions.Controls.Add(this.lblElement);
			this.groupWoodDimensions.Controls.Add(this.lblWidth);
			this.groupWoodDimensions.Controls.Add(this.numInferiorPurlinWidth);
			this.groupWoodDimensions.Controls.Add(this.numRafterHeight);
			this.groupWoodDimensions.Controls.Add(this.lblInferiorPurlin);
			this.groupWoodDimensions.Controls.Add(this.numCollarBeamHeight);
			resources.ApplyResources(this.groupWoodDimensions, "groupWoodDimensions");
			this.groupWoodDimensions.Name = "groupWoodDimensions";
			// 
			// numKerfDepth
			// 
			this.numKerfDepth.BackColor = System.Drawing.Color.Transparent;
			this.numKerfDepth.DecimalPlaces = -4;
			resources.ApplyResources(this.numKerfDepth, "numKerfDepth");
			this.numKerfDepth.MaxValue = 1000D;
			this.numKerfDepth.MinValue = -1000D;
			this.numKerfDepth.Name = "numKerfDepth";
			// Value is set before the handler below is attached, so this write does not reach
			// numKerfDepth_ValueChanged while Data may still be unset.
			this.numKerfDepth.Value = 2D;
			this.numKerfDepth.ValueType = NumericValueType.Length;
			// This is the only ValueChanged subscription made in this method.
			this.numKerfDepth.ValueChanged += new EventHandler(this.numKerfDepth_ValueChanged);
			// 
			// ultraPurlinDepth
			// 
			this.ultraPurlinDepth.Controls.Add(this.numKerfDepth);
			this.ultraPurlinDepth.Controls.Add(this.labelKerfDepth);
			resources.ApplyResources(this.ultraPurlinDepth, "ultraPurlinDepth");
			this.ultraPurlinDepth.Name = "ultraPurlinDepth";
			// 
			// labelKerfDepth
			// 
			resources.ApplyResources(this.labelKerfDepth, "labelKerfDepth");
			this.labelKerfDepth.Name = "labelKerfDepth";
			// 
			// WoodDimensionsPage
			// 
			this.Controls.Add(this.ultraPurlinDepth);
			this.Controls.Add(this.groupWoodDimensions);
			this.Name = "WoodDimensionsPage";
			// Applies the "$this" entries, including the size and title that the preInitialize
			// constructor reads on its own.
			resources.ApplyResources(this, "$this");
			((ISupportInitialize)(this.numRafterWidth)).EndInit();
			((ISupportInitialize)(this.numRafterHeight)).EndInit();
			((ISupportInitialize)(this.numCollarBeamHeight)).EndInit();
			((ISupportInitialize)(this.numCollarBeamWidth)).EndInit();
			((ISupportInitialize)(this.numRidgePurlinHeight)).EndInit();
			((ISupportInitialize)(this.numRidgePurlinWidth)).EndInit();
			((ISupportInitialize)(this.numInferiorPurlinHeight)).EndInit();
			((ISupportInitialize)(this.numInferiorPurlinWidth)).EndInit();
			((ISupportInitialize)(this.numCommonPurlinHeight)).EndInit();
			((ISupportInitialize)(this.numCommonPurlinWidth)).EndInit();
			((ISupportInitialize)(this.numRidgeValleyRafterHeight)).EndInit();
			((ISupportInitialize)(this.numRidgeValleyRafterWidth)).EndInit();
			((ISupportInitialize)(this.numCollarBoardHeight)).EndInit();
			((ISupportInitialize)(this.numCollarBoardWidth)).EndInit();
			((ISupportInitialize)(this.groupWoodDimensions)).EndInit();
			// Passing false resumes layout logic without forcing an immediate layout pass.
			this.groupWoodDimensions.ResumeLayout(false);
			((ISupportInitialize)(this.numKerfDepth)).EndInit();
			((ISupportInitialize)(this.ultraPurlinDepth)).EndInit();
			this.ultraPurlinDepth.ResumeLayout(false);
			((ISupportInitialize)(this)).EndInit();
			this.ResumeLayout(false);
		}

		#endregion //Layout

		#endregion //Methods
	}
}
