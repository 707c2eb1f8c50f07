using System;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.PrilaZo.IO;
using Torvolio.PlugIns.ConstructionalParts.Openings;

namespace Torvolio.PlugIns.ConstructionalParts.OpeningConstruction
{
	/// <summary>
	/// Property page with construction related properties to a window
	/// </summary>
	public partial class WindowConstructionPropertiesPage : CyUserDialogPage
	{
		#region ---------- Constructors ----------

		/// <summary>
		/// Default constructor
		/// </summary>
		public WindowConstructionPropertiesPage()
			: this(false)
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="preInitialize">True for pre-initializing the dialog page synchronized with
		/// plug-in pre-initialization</param>
		public WindowConstructionPropertiesPage(bool preInitialize)
		{
			// Only the size and the caption are read from the resources here; the controls are
			// built later in PostInitialize.
			if (preInitialize)
			{
				// Plug-in PreInitialize
				preInitialized = true;
				System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(WindowConstructionPropertiesPage));
				preInitSize = ((System.Drawing.Size)(resources.GetObject("$this.Size")));
				preInitText = resources.GetString("$this.Text");
				return;
			}

			// Normal constructor
			InitializeComponent();
		}

		#endregion

		#region ---------- Methods ----------

		/// <summary>
		/// PostInitialize
		/// </summary>
		public override void PostInitialize()
		{
			base.PostInitialize();
			InitializeComponent();
		}

		#endregion

		#region ---------- Overrides ----------

		/// <summary>
		/// Method gets called as soon as the dialog page is added to the real DialogPageContainer
		/// </summary>
		/// <param name="sender">Event sender</param>
		/// <param name="e">Event arguments</param>
		protected override void OnInitDialogPage(object sender, CyInitDialogEventArgs e)
		{
			// Subscribe to size changes on the sibling opening and additional elements pages so
			// the element size follows them. Each page is matched to at most one of the two types.
			foreach (CyPageNode pageNode in PageNode.DialogPageContainer.PageNodes)
			{
				if (pageNode.DialogPage != this)
				{
					OpeningPropertiesPage opp = pageNode.DialogPage as OpeningPropertiesPage;
					if (opp != null)
					{
						opp.OpeningPropertiesChanged += new EventHandler(OnWidthHeightChanged);
						continue;
					}
					AdditionalOpeningElementsPage aoep = pageNode.DialogPage as AdditionalOpeningElementsPage;
					if (aoep != null)
					{
						aoep.ShutterSupportPropertiesChanged += new EventHandler(OnWidthHeightChanged);
					}
				}
			}
			base.OnInitDialogPage(sender, e);
		}

		/// <summary>
		/// Method for transferring dialog data to controls or vice versa
		/// </summary>
		/// <param name="updateDialogData">True transfers control values to dialog data, false otherwise</param>
		/// <returns>Result of the transfer</returns>
		protected override UpdateDialogDataResult UpdateDialogData(bool updateDialogData)
		{
			// This stops re-entry. Setting control values below raises ValueChanged, which would
			// otherwise bring the code back here.
			if (updatingDialogData)
			{
				return UpdateDialogDataResult.Cancelled;
			}

			WindowConstructionProperties props = Data as WindowConstructionProperties;
			if (props == null)
			{
				return UpdateDialogDataResult.Failed;
			}

			// The flag is cleared at the end only on the normal path; an exception in between
			// would leave the page blocked.
			updatingDialogData = true;
			UpdateDialogDataResult result;
			if (updateDialogData)
			{
				// Update dialog data from controls
				props.Width = this.numElementWidth.Value;
				props.Height = this.numElementHeight.Value;
				props.ParapetHeight = this.edtParapetHeight.Value;
				props.ConstructionFile = this.catalogFileSelector.File;
				this.constructionControl.UpdateSketch(true);
				result = UpdateDialogDataResult.ControlsToDialogValues;
			}
			else
			{
				// Update controls with dialog data
				this.numElementWidth.Value = props.Width;
				this.numElementHeight.Value = props.Height;
				this.edtParapetHeight.Value = props.ParapetHeight;
				// Update opening dimensions
				BaseOpeningProperties parent = GetOpeningProperties();
				// Element values are set first so that the opening width and height can be derived
				// from them. The catalog selector is set while the flag is on, so its FileChanged
				// event does not load the file again.
				InitializeElementWidth(parent);
				InitializeElementHeight(parent, null);
				// Update the rest
				this.catalogFileSelector.File = props.ConstructionFile;
				this.constructionControl.InitializeContent(props);
				result = UpdateDialogDataResult.DialogValuesToControls;
			}
			updatingDialogData = false;

			return result;
		}

		/// <summary>
		/// Get the additional height if the current side is the right/top side
		/// </summary>
		/// <param name="right">Add height if it is the right side?</param>
		/// <returns>Size to be added</returns>
		private double GetAdditionalHeightForRight(bool right)
		{
			AdditionalElementsProperties additionalProps = GetAdditionalProperties();
			if (additionalProps != null && additionalProps.ShutterType == ShutterType.RollingShutter)
			{
				if (right && !additionalProps.LeaveHeight)
				{
					return additionalProps.Height;
				}
				if (additionalProps.LeaveHeight)
				{
					return additionalProps.Height;
				}
				return 0;
			}
			return 0;
		}

		/// <summary>
		/// OnFinishedDialogPage
		/// </summary>
		/// <param name="sender">Event sender</param>
		/// <param name="e">Event arguments</param>
		protected override void OnFinishedDialogPage(object sender, CyFinishDialogEventArgs e)
		{
			base.OnFinishedDialogPage(sender, e);
			// Unsubscribing with a new delegate works because delegate equality compares the
			// target and the method. This must mirror the subscriptions made in OnInitDialogPage,
			// or the sibling pages keep a reference to this page.
			foreach (CyPageNode pageNode in PageNode.DialogPageContainer.PageNodes)
			{
				if (pageNode.DialogPage != this)
				{
					OpeningPropertiesPage opp = pageNode.DialogPage as OpeningPropertiesPage;
					if (opp != null)
					{
						opp.OpeningPropertiesChanged -= new EventHandler(OnWidthHeightChanged);
						continue;
					}
					AdditionalOpeningElementsPage aoep = pageNode.DialogPage as AdditionalOpeningElementsPage;
					if (aoep != null)
					{
						aoep.ShutterSupportPropertiesChanged -= new EventHandler(OnWidthHeightChanged);
					}
				}
			}
		}

		#endregion

		public void OnWidthHeightChanged(object sender, EventArgs e)
		{
			BaseOpeningProperties props = GetOpeningProperties();
			if (props != null)
			{
				if (sender == this.edtWidth)
				{
					// The previous flag is saved and restored, not just cleared, so that a nested
					// call made from UpdateDialogData keeps that method's guard set. While the
					// flag is set, UpdateDialogData returns Cancelled and catalog file changes are
					// ignored.
					bool old = updatingDialogData;
					updatingDialogData = true;
					if (props.RabbetType != RabbetType.None)
					{
						this.numElementWidth.Value = this.edtWidth.Value + props.RabbetLeft + props.RabbetRight;
					}
					else
					{
						this.numElementWidth.Value = this.edtWidth.Value;
					}
					updatingDialogData = old;
				}
				else if (sender == this.edtHeight)
				{
					bool old = updatingDialogData;
					updatingDialogData = true;
					// Passing false subtracts the rolling shutter box height only when LeaveHeight
					// is set, so an edit here is exactly reversed by InitializeElementHeight.
					double AddToHeight = GetAdditionalHeightForRight(false);
					if (props.RabbetType != RabbetType.None)
					{
						// Opening 1.51 with rabbets 0.02 and 0.02 and a box of 0.25 gives an
						// element height of 1.51 + 0.04 - 0.25 = 1.30.
						this.numElementHeight.Value = this.edtHeight.Value + props.RabbetTop + props.RabbetBottom - AddToHeight;
					}
					else
					{
						this.numElementHeight.Value = this.edtHeight.Value - AddToHeight;
					}
					updatingDialogData = old;
				}
				else if (sender == this.numElementWidth)
				{
					InitializeElementWidth(props);
				}
				else if (sender == this.numElementHeight)
				{
					InitializeElementHeight(props, (e as BaseOpeningPropertyChangedEventArgs));
				}
				else if (e is BaseOpeningPropertyChangedEventArgs)
				{
					BaseOpeningPropertyChangedEventArgs args = (BaseOpeningPropertyChangedEventArgs)e;
					this.edtHeight.Value = this.edtHeight.Value + args.HeightDifference;
					this.numElementHeight.Value = this.numElementHeight.Value + args.ElementHeightDifference;
				}
				else
				{
					InitializeElementWidth(props);
					InitializeElementHeight(props, (e as BaseOpeningPropertyChangedEventArgs));
				}
			}

			OnVisualMediumSubParamChanged(this, e);
		}

		/// <summary>
		/// Construction file has been changed
		/// </summary>
		/// <param name="e">Sender</param>
		/// <param name="f">File changed arguments</param>
		private void OnConstructionFileChanged(object e, FileChangedEventArgs f)
		{
			if (updatingDialogData)
			{
				return;
			}

			IFileTypeCategory category = IOManager.IOCategories[AECCategoryType.CassettePartConstruction];
			if (category != null)
			{
				IConstructionLoader loader = category.IORegister.FindLoaderByExtension(f.FileName) as IConstructionLoader;
				if (loader != null)
				{
					Construction construction = loader.Load(f.FileName);
					if (construction != null)
					{
						WindowConstructionProperties props = Data as WindowConstructionProperties;
						if (props != null)
						{
							// The loaded values are copied into the existing construction object,
							// not swapped in, so references to props.Construction stay valid.
							props.Construction.CopyValuesFrom(construction);
							props.ConstructionFile = f.FileName;
							// With UseObjectSize the catalog dimensions replace the current ones;
							// the parapet height is only taken when the construction defines one.
							// Otherwise the loaded construction is given the current size.
							if (f.UseObjectSize)
							{
								props.Width = construction.Width;
								props.Height = construction.Height;
								if (construction.UseParapetHeight)
								{
									props.ParapetHeight = construction.ParapetHeight;
								}
							}
							else
							{
								props.Construction.Width = props.Width;
								props.Construction.Height = props.Height;
							}
							props.InvokeEvent(DialogDataEventType.DataChanged, this, EventArgs.Empty);
						}
					}
				}
			}
		}

		/// <summary>
		/// Construction has changed
		/// </summary>
		/// <param name="e">Sender</param>
		/// <param name="f">Construction control changed arguments</param>
		private void OnConstructionChanged(object e, ConstructionChangedEventArgs f)
		{
			// Rebuild and material count changes need the whole page refreshed. The checks run in
			// order of priority and only the first match is reported.
			if (f.RebuildConstruction)
			{
				OnDialogPageChanged(this, f);
				return;
			}
			if (f.MaterialCountChanged)
			{
				OnDialogPageChanged(this, f);
				return;
			}
			if (f.MaterialChanged)
			{
				OnMaterialChanged(this, f);
				return;
			}
			if (f.TextureTransformed)
			{
				OnTextureTransformed(this, f);
				return;
			}
			OnNonVisualParamChanged(this, f);
		}

		/// <summary>
		/// Perform the initial layout of the dialog page
		/// </summary>
		private void InitializeComponent()
		{
			InitializeComponent_CyDesigner();

			initiallyFocusedControl = edtWidth;

			this.catalogFileSelector.FileTypeCategory = IOManager.IOCategories[AECCategoryType.CassettePartConstruction];

			// Register events
			edtWidth.ValueChanged += new EventHandler(OnWidthHeightChanged);
			edtHeight.ValueChanged += new EventHandler(OnWidthHeightChanged);
			edtParapetHeight.ValueChanged += new EventHandler(OnNonVisualParamChanged);
			numElementWidth.ValueChanged += new EventHandler(OnWidthHeightChanged);
			numElementHeight.ValueChanged += new EventHandler(OnWidthHeightChanged);

			edtWidth.ValueChanging += new EventHandler(OnDialogPageChanging);
			edtHeight.ValueChanging += new EventHandler(OnDialogPageChanging);
			edtParapetHeight.ValueChanging += new EventHandler(OnDialogPageChanging);
			numElementWidth.ValueChanging += new EventHandler(OnDialogPageChanging);
			numElementHeight.ValueChanging += new EventHandler(OnDialogPageChanging);
		}

		/// <summary>
		/// Get opening page node
		/// </summary>
		/// <returns>Opening page node or null</returns>
		private CyDialogPage GetOpeningDialogPageNode()
		{
			foreach (CyPageNode pageNode in PageNode.DialogPageContainer.PageNodes)
			{
				// Returns the first other page whose data is opening properties.
				if (pageNode.DialogPage != this && pageNode.DataObject is BaseOpeningProperties)
				{
					return pageNode.DialogPage;
				}
			}
			return null;
		}

		/// <summary>
		/// Get opening properties
		/// </summary>
		/// <returns>Opening properties</returns>
		private BaseOpeningProperties GetOpeningProperties()
		{
			BaseOpeningProperties props = null;
			// The first BaseOpeningProperties found is returned, or null if there is none. Callers
			// other than OnWidthHeightChanged use the result without a null check.
			foreach (CyDialogData data in Data.DialogDataObjects)
			{
				props = data as BaseOpeningProperties;
				if (props != null)
				{
					break;
				}
			}
			return props;
		}

		/// <summary>
		/// Get additional opening properties
		/// </summary>
		/// <returns>Additional opening properties</returns>
		private AdditionalElementsProperties GetAdditionalProperties()
		{
			AdditionalElementsProperties props = null;
			foreach (CyDialogData data in Data.DialogDataObjects)
			{
				props = data as AdditionalElementsProperties;
				if (props != null)
				{
					break;
				}
			}
			return props;
		}

		/// <summary>
		/// Update the width field from the element width
		/// </summary>
		/// <param name="props">Opening properties</param>
		private void InitializeElementWidth(BaseOpeningProperties props)
		{
			bool old = updatingDialogData;
			updatingDialogData = true;
			if (props.RabbetType != RabbetType.None)
			{
				this.edtWidth.Value = this.numElementWidth.Value - props.RabbetLeft - props.RabbetRight;
			}
			else
			{
				this.edtWidth.Value = this.numElementWidth.Value;
			}
			updatingDialogData = old;
		}

		/// <summary>
		/// Update the height field from the element height
		/// </summary>
		/// <param name="props">Opening properties</param>
		/// <param name="e">Property changed arguments</param>
		private void InitializeElementHeight(BaseOpeningProperties props, BaseOpeningPropertyChangedEventArgs e)
		{
			// Passing false means the rolling shutter box height is added only when LeaveHeight is
			// set; with LeaveHeight off the opening height equals the element height plus rabbets.
			double AddToHeight = GetAdditionalHeightForRight(false);
			bool old = updatingDialogData;
			updatingDialogData = true;
			if (props.RabbetType != RabbetType.None)
			{
				// Element 1.30 with top and bottom rabbets 0.02 and a kept 0.25 box height gives
				// an opening height of 1.26 + 0.25 = 1.51.
				this.edtHeight.Value = this.numElementHeight.Value - props.RabbetTop - props.RabbetBottom + AddToHeight;
			}
			else
			{
				this.edtHeight.Value = this.numElementHeight.Value + AddToHeight;
			}
			updatingDialogData = old;
		}
	}
}
