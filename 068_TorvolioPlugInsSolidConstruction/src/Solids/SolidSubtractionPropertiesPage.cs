/*
 * Property page for solid subtraction settings: whether elements and objects are subtracted, which
 * foils each is taken from and which types are excluded, plus a preview of the 2D line properties.
 * As with the other pages, construction either builds the controls or only reads size and title,
 * deferring setup to PostInitialize. OnInitDialogPage binds the preview and sets up the scope
 * selectors for the owner's document and foil, or for the active ones. UpdateDialogData transfers
 * values in either direction and then enables the scope and type controls to match the two
 * subtraction switches. Every editing control reports changes through OnNonVisualParamChanged.
 */
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.SolidConstruction;
using Torvolio.CyCore;
using Torvolio.CyCore.Controls;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CySolid.Csg;
using Torvolio.PrilaZo;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace Torvolio.PlugIns.SolidConstruction.Solids
{
	public class SolidSubtractionPropertiesPage : CyUserDialogPage
	{
		/// <summary>
		/// Set in OnInitDialogPage and used by OnPageActivated. UpdateDialogData casts Data again
		/// instead.
		/// </summary>
		private SolidSubtractionProperties subtractionProps;

		private GroupBox grpView2D;

		private Label lblLineProperties;

		private LinePropertiesPreview prvLineProperties;

		private ObjectScopeSelector objectScopeSelector;

		private ObjectScopeSelector elementScopeSelector;

		private CheckBox chkObjects;

		private CheckBox chkElements;

		private Label lblElementScope;

		private ObjectTypeSelector elementTypeSelector;

		private Label lblElementTypes;

		private Label lblObjectTypes;

		private Label lblObjectScope;

		private ObjectTypeSelector objectTypeSelector;

		private GroupBox grpSubtraction;

		public SolidSubtractionPropertiesPage()
			: this(false)
		{
		}

		public SolidSubtractionPropertiesPage(bool preInitialize)
		{
			if (preInitialize)
			{
				base.preInitialized = true;
				ResourceManager resourceManager = new ResourceManager(typeof(SolidSubtractionPropertiesPage));
				base.preInitSize = ((Size)resourceManager.GetObject("$this.Size"));
				base.preInitText = resourceManager.GetString("$this.Text");
			}
			else
			{
				// Goes through InitializePage rather than InitializeComponent alone, so the change
				// events are wired on both construction paths.
				InitializePage();
			}
		}

		public override void PostInitialize()
		{
			base.PostInitialize();
			InitializePage();
		}

		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			subtractionProps = (base.Data as SolidSubtractionProperties);
			if (subtractionProps == null)
			{
				throw new BaseInvalidOperationException("This page is intended for 'SolidSubtractionProperties' only!");
			}
			// The preview gets the settings' LineProps object itself, and its edits are reported
			// through PropertiesChanged.
			prvLineProperties.LineProperties = subtractionProps.LineProps;
			BaseObject baseObject = subtractionProps.Parent as BaseObject;
			// A parent that is missing or not a BaseObject falls back to the application's active
			// document and foil.
			if (baseObject == null)
			{
				elementScopeSelector.Initialize(Torvolio.CyCore.Application.ActiveDocument, Torvolio.CyCore.Application.ActiveFoil);
				objectScopeSelector.Initialize(Torvolio.CyCore.Application.ActiveDocument, Torvolio.CyCore.Application.ActiveFoil);
			}
			else
			{
				elementScopeSelector.Initialize(baseObject.Document, baseObject.Foil);
				objectScopeSelector.Initialize(baseObject.Document, baseObject.Foil);
			}
			// Limits each type selector to the categories AECManager offers for subtraction.
			elementTypeSelector.SupportedCategories = AECManager.SubtractionElements;
			objectTypeSelector.SupportedCategories = AECManager.SubtractionObjects;
			base.OnInitDialogPage(sender, e);
		}

		public override void OnPageActivated(CyDialogPageContainer sender, CyPageSelectionEventArgs psea)
		{
			base.OnPageActivated(sender, psea);
			if (subtractionProps != null)
			{
				// Clears SelectedNode whenever this page is shown, then raises a change with the
				// DialogPageActivated reason.
				subtractionProps.SelectedNode = null;
				OnDialogPageChanged(this, new CyDialogChangeEventArgs(DialogChangeReason.DialogPageActivated, psea));
			}
		}

		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.Nothing;
			}
			SolidSubtractionProperties solidSubtractionProperties = base.Data as SolidSubtractionProperties;
			// Returns Canceled when Data does not hold subtraction settings.
			if (solidSubtractionProperties == null)
			{
				return UpdateDialogDataResult.Canceled;
			}
			updatingDialogData = true;
			UpdateDialogDataResult result;
			try
			{
				if (updateDialogData)
				{
					solidSubtractionProperties.ElementSubtraction = chkElements.Checked;
					solidSubtractionProperties.ElementFoils = elementScopeSelector.Selection;
					// Passes the settings' existing excluded-type collection to the selector to
					// fill, instead of assigning a new one.
					elementTypeSelector.GetExcludedTypes(solidSubtractionProperties.ExcludedElementTypes);
					solidSubtractionProperties.ObjectSubtraction = chkObjects.Checked;
					solidSubtractionProperties.ObjectFoils = objectScopeSelector.Selection;
					objectTypeSelector.GetExcludedTypes(solidSubtractionProperties.ExcludedObjectTypes);
					result = UpdateDialogDataResult.Data;
				}
				else
				{
					chkElements.Checked = solidSubtractionProperties.ElementSubtraction;
					elementScopeSelector.Selection = solidSubtractionProperties.ElementFoils;
					elementTypeSelector.ExcludedTypes = solidSubtractionProperties.ExcludedElementTypes;
					chkObjects.Checked = solidSubtractionProperties.ObjectSubtraction;
					objectScopeSelector.Selection = solidSubtractionProperties.ObjectFoils;
					objectTypeSelector.ExcludedTypes = solidSubtractionProperties.ExcludedObjectTypes;
					result = UpdateDialogDataResult.Display;
				}
				// Enabled state follows the settings after either transfer. For example, with
				// ElementSubtraction false, the element scope and type controls are disabled
				// whatever foils or types are stored.
				lblElementScope.Enabled = solidSubtractionProperties.ElementSubtraction;
				elementScopeSelector.Enabled = solidSubtractionProperties.ElementSubtraction;
				lblElementTypes.Enabled = solidSubtractionProperties.ElementSubtraction;
				elementTypeSelector.Enabled = solidSubtractionProperties.ElementSubtraction;
				lblObjectScope.Enabled = solidSubtractionProperties.ObjectSubtraction;
				objectScopeSelector.Enabled = solidSubtractionProperties.ObjectSubtraction;
				lblObjectTypes.Enabled = solidSubtractionProperties.ObjectSubtraction;
				objectTypeSelector.Enabled = solidSubtractionProperties.ObjectSubtraction;
			}
			finally
			{
				updatingDialogData = false;
			}
			return result;
		}

		private void InitializePage()
		{
			InitializeComponent();
			initiallyFocusedControl = chkElements;
			// All seven editing controls send their change events to the same base handler. They
			// can only be wired after InitializeComponent has created them.
			prvLineProperties.PropertiesChanged += base.OnNonVisualParamChanged;
			chkElements.CheckedChanged += base.OnNonVisualParamChanged;
			elementScopeSelector.SelectionChanged += base.OnNonVisualParamChanged;
			elementTypeSelector.SelectionChanged += base.OnNonVisualParamChanged;
			chkObjects.CheckedChanged += base.OnNonVisualParamChanged;
			objectScopeSelector.SelectionChanged += base.OnNonVisualParamChanged;
			objectTypeSelector.SelectionChanged += base.OnNonVisualParamChanged;
		}

		/// <summary>
		/// Builds the subtraction and 2D view group boxes and applies their layout and texts from
		/// resources while layout is suspended.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager componentResourceManager = new ComponentResourceManager(typeof(SolidSubtractionPropertiesPage));
			grpView2D = new GroupBox();
			prvLineProperties = new LinePropertiesPreview();
			lblLineProperties = new Label();
			grpSubtraction = new GroupBox();
			lblObjectTypes = new Label();
			lblObjectScope = new Label();
			objectTypeSelector = new ObjectTypeSelector();
			lblElementTypes = new Label();
			lblElementScope = new Label();
			elementTypeSelector = new ObjectTypeSelector();
			chkObjects = new CheckBox();
			chkElements = new CheckBox();
			objectScopeSelector = new ObjectScopeSelector();
			elementScopeSelector = new ObjectScopeSelector();
			grpView2D.SuspendLayout();
			grpSubtraction.SuspendLayout();
			((ISupportInitialize)this).BeginInit();
			SuspendLayout();
			grpView2D.Controls.Add(prvLineProperties);
			grpView2D.Controls.Add(lblLineProperties);
			componentResourceManager.ApplyResources(grpView2D, "grpView2D");
			grpView2D.Name = "grpView2D";
			grpView2D.TabStop = false;
			prvLineProperties.Cursor = Cursors.Hand;
			componentResourceManager.ApplyResources(prvLineProperties, "prvLineProperties");
			prvLineProperties.Name = "prvLineProperties";
			componentResourceManager.ApplyResources(lblLineProperties, "lblLineProperties");
			lblLineProperties.Name = "lblLineProperties";
			grpSubtraction.Controls.Add(lblObjectTypes);
			grpSubtraction.Controls.Add(lblObjectScope);
			grpSubtraction.Controls.Add(objectTypeSelector);
			grpSubtraction.Controls.Add(lblElementTypes);
			grpSubtraction.Controls.Add(lblElementScope);
			grpSubtraction.Controls.Add(elementTypeSelector);
			grpSubtraction.Controls.Add(chkObjects);
			grpSubtraction.Controls.Add(chkElements);
			grpSubtraction.Controls.Add(objectScopeSelector);
			grpSubtraction.Controls.Add(elementScopeSelector);
			componentResourceManager.ApplyResources(grpSubtraction, "grpSubtraction");
			grpSubtraction.Name = "grpSubtraction";
			grpSubtraction.TabStop = false;
			componentResourceManager.ApplyResources(lblObjectTypes, "lblObjectTypes");
			lblObjectTypes.Name = "lblObjectTypes";
			componentResourceManager.ApplyResources(lblObjectScope, "lblObjectScope");
			lblObjectScope.Name = "lblObjectScope";
			componentResourceManager.ApplyResources(objectTypeSelector, "objectTypeSelector");
			objectTypeSelector.Name = "objectTypeSelector";
			objectTypeSelector.SplitButton = false;
			objectTypeSelector.UseVisualStyleBackColor = true;
			componentResourceManager.ApplyResources(lblElementTypes, "lblElementTypes");
			lblElementTypes.Name = "lblElementTypes";
			componentResourceManager.ApplyResources(lblElementScope, "lblElementScope");
			lblElementScope.Name = "lblElementScope";
			componentResourceManager.ApplyResources(elementTypeSelector, "elementTypeSelector");
			elementTypeSelector.Name = "elementTypeSelector";
			elementTypeSelector.SplitButton = false;
			elementTypeSelector.UseVisualStyleBackColor = true;
			componentResourceManager.ApplyResources(chkObjects, "chkObjects");
			chkObjects.Name = "chkObjects";
			chkObjects.UseVisualStyleBackColor = true;
			componentResourceManager.ApplyResources(chkElements, "chkElements");
			chkElements.Name = "chkElements";
			chkElements.UseVisualStyleBackColor = true;
			componentResourceManager.ApplyResources(objectScopeSelector, "objectScopeSelector");
			objectScopeSelector.Name = "objectScopeSelector";
			objectScopeSelector.SplitButton = false;
			objectScopeSelector.UseVisualStyleBackColor = true;
			componentResourceManager.ApplyResources(elementScopeSelector, "elementScopeSelector");
			elementScopeSelector.Name = "elementScopeSelector";
			elementScopeSelector.SplitButton = false;
			elementScopeSelector.UseVisualStyleBackColor = true;
			Controls.Add(grpSubtraction);
			Controls.Add(grpView2D);
			base.Name = "SolidSubtractionPropertiesPage";
			componentResourceManager.ApplyResources(this, "$this");
			grpView2D.ResumeLayout(false);
			grpView2D.PerformLayout();
			grpSubtraction.ResumeLayout(false);
			grpSubtraction.PerformLayout();
			((ISupportInitialize)this).EndInit();
			ResumeLayout(false);
		}
	}
}
