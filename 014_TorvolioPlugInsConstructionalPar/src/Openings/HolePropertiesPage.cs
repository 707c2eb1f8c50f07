using System;
using System.Linq;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements.Openings;
using Torvolio.CyGUI.Base;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
	/// <summary>
	/// Represents the dialog page for the properties of holes.
	/// </summary>
	public partial class HolePropertiesPage : CyUserDialogPage
	{
		/// <summary>
        /// Constructor without arguments.
		/// </summary>
		public HolePropertiesPage ()
         : base ()
		{
			// The sub-page sizes and the opening sizes are kept in step: changing one recomputes
			// the other through the rabbets, guarded by updatingDialogData so the write-back does
			// not loop.
			InitializeComponent ();
         // Establish events.
			edtHeight.ValueChanged += OnWidthHeightChanged;
			edtWidth.ValueChanged  += OnWidthHeightChanged;

			edtParapetHeight.ValueChanged += OnNonVisualParamChanged;

		   // Element sizes share the width/height handler so editing them recomputes the opening
		   // sizes on this page.
		   numElementHeight.ValueChanged += OnWidthHeightChanged;
		   numElementWidth.ValueChanged += OnWidthHeightChanged;

         edtHeight.ValueChanging += OnDialogPageChanging;
			edtWidth.ValueChanging += OnDialogPageChanging;
			edtParapetHeight.ValueChanging += OnDialogPageChanging;
         numElementHeight.ValueChanging += OnDialogPageChanging;
         numElementWidth.ValueChanging += OnDialogPageChanging;

         // The contour choice changes the shape drawn in the preview, so it raises a visual
         // change, while the sill height only raises a non-visual one.
         optContourType.ValueChanged += OnVisualParamChanged;
		}

      /// <summary>
      /// Initializes the dialog page.
      /// </summary>
      /// <param name="sender">Sender of the event.</param>
      /// <param name="e">Event arguments.</param>
      protected override void OnInitDialogPage (object sender, CyInitDialogEventArgs e)
      {
         // Listening to the opening page keeps the sizes here recomputed when the rabbets change
         // there; the handler is removed again when the page finishes.
         OpeningPropertiesPage opp = GetOpeningPropertiesPage () as OpeningPropertiesPage;
         if (opp != null )
         {
            opp.OpeningPropertiesChanged += OnWidthHeightChanged;
         }
         base.OnInitDialogPage (sender, e);
      }

      /// <summary>
      /// Update page content or data.
      /// </summary>
      /// <param name="updateDialogData">Indicates whether data of page have to be updated.</param>
      /// <returns>Result of update operation.</returns>
      protected override UpdateDialogDataResult UpdateDialogData (bool updateDialogData)
      {
         // A nested call while values are being pushed into the editors must not read half-updated
         // controls back into the data.
         if (updatingDialogData == true)
         {
            return UpdateDialogDataResult.PartOfUpdate;
         }
         BaseHoleProperties props = this.Data as BaseHoleProperties;
         if ( props == null)
         {
            return UpdateDialogDataResult.Error;
         }

         updatingDialogData = true;

         UpdateDialogDataResult result;
         if (updateDialogData == true)
         {// from page to data
            // Only the element sizes are stored; the opening width and height on this page are
            // derived from them and the rabbets.
            props.Width = numElementWidth.Value;
            props.Height = numElementHeight.Value;
            props.ParapetHeight = edtParapetHeight.Value;
            props.ContourShape = (BaseHoleProperties.ContourType) optContourType.CheckedIndex;

            result = UpdateDialogDataResult.DataChanged;
         }
         else
         {// from data to page
            numElementWidth.Value = props.Width;
            numElementHeight.Value = props.Height;
            edtParapetHeight.Value = props.ParapetHeight;

            // Derive the opening sizes from the element sizes just loaded, before the contour is
            // set, so they show the stored values and not the designer defaults.
            BaseOpeningProperties opProps = GetOpeningProperties ();
            if (opProps != null)
            {
               ConfigOpeningElement (opProps);
               ConfigOpening (opProps);
            }

            // CheckedIndex matches the ContourType value because the option items carry data
            // values 0, 1 and 2 in that order.
            optContourType.CheckedIndex = (int) props.ContourShape;

            result = UpdateDialogDataResult.PageChanged;
         }
         ConfigPage (props);
         updatingDialogData = false;
         return result;
      }

      /// <summary>
      /// The dialog page is finished.
      /// </summary>
      /// <param name="sender">Sender of the event.</param>
      /// <param name="e">Event arguments.</param>
      protected override void OnFinishedDialogPage (object sender, CyFinishDialogEventArgs e)
      {
         base.OnFinishedDialogPage (sender, e);
         OpeningPropertiesPage opp = GetOpeningPropertiesPage () as OpeningPropertiesPage;
         if (opp != null )
         {
            opp.OpeningPropertiesChanged -= OnWidthHeightChanged;
         }
      }

      /// <summary>
      /// Diese Methode reagiert auf verschiedene Größenänderungen.
      /// </summary>
      /// <param name="sender">Sender of the event.</param>
      /// <param name="e">Event parameter.</param>
      public void OnWidthHeightChanged (object sender, EventArgs e)
      {
         BaseOpeningProperties props = GetOpeningProperties ();
         if (props != null)
         {
            if (sender == edtWidth)
            {
               // The previous flag value is restored rather than cleared, since this can run
               // inside UpdateDialogData, which must keep its guard set.
               bool oldUpdatingDialogData = updatingDialogData;
               updatingDialogData = true;
               if (props.RabbetType != RabbetType.None)
               {
                  // The element is the opening plus both rabbets, for example 1.00 + 0.05 + 0.05
                  // gives an element width of 1.10.
                  numElementWidth.Value = edtWidth.Value + props.RabbetLeft + props.RabbetRight;
               }
               else
               {
                  numElementWidth.Value = edtWidth.Value;
               }
               updatingDialogData = oldUpdatingDialogData;
            }
            else if (sender == edtHeight)
            {
               bool oldUpdatingDialogData = updatingDialogData;
               updatingDialogData = true;
               if (props.RabbetType != RabbetType.None)
               {
                  numElementHeight.Value = edtHeight.Value + props.RabbetTop + props.RabbetBottom;
               }
               else
               {
                  numElementHeight.Value = edtHeight.Value;
               }
               updatingDialogData = oldUpdatingDialogData;
            }
            else if (sender == numElementWidth)
            {
               ConfigOpeningElement (props);
            }
            else if (sender == numElementHeight)
            {
               ConfigOpening (props);
            }
            else
            {
               // Any other sender, such as the opening page, changed the rabbets, so both opening
               // sizes are recomputed from the unchanged element sizes.
               ConfigOpeningElement (props);
               ConfigOpening (props);
            }
         }
         // Raised for every sender so the preview is redrawn after any size change.
         base.OnVisualMediumSubParamChanged (this, e);
      }

      /// <summary>
      /// Passt die Elemente der Seite an den Lochtyp an.
      /// </summary>
      /// <param name="props">Aktuellen Eigenschaften.</param>
      private void ConfigPage (BaseHoleProperties props)
      {
         if (props == null)
         {
            return;
         }
         // The sill height only has a meaning for wall holes and is disabled for all others.
         edtParapetHeight.Enabled = props.HoleType == HoleType.Wall;
      }

      /// <summary>
      /// Returns the dialog page of opening properties.
      /// </summary>
      /// <returns>Dialog page of opening properties or null.</returns>
      private CyDialogPage GetOpeningPropertiesPage ()
      {
         // The opening page is found by its data object; this page itself is skipped.
         foreach (CyPageNode pn in PageNode.DialogPageContainer.PageNodes)
         {
            if (pn.DialogPage == this)
            {
               continue;
            }
            if (pn.DataObject is BaseOpeningProperties )
            {
               return pn.DialogPage;
            }
         }
         return null;
      }

      /// <summary>
      /// Retrieves the base opening properties.
      /// </summary>
      /// <returns>Base opening properties or null.</returns>
      private BaseOpeningProperties GetOpeningProperties ()
      {
         BaseOpeningProperties props = null;
         // Returns the first opening properties object among the dialog data, or null when there
         // is none.
         foreach (CyDialogData dd in Data.DialogDataObjects)
         {
            props = dd as BaseOpeningProperties;
            if (props != null)
            {
               break;
            }
         }
         return props;
      }

      /// <summary>
      /// Ajusts Element depending on size.
      /// </summary>
      /// <param name="props">Reference to opening properties.</param>
      private void ConfigOpeningElement (BaseOpeningProperties props)
      {
         bool oldUpdatingDialogData = updatingDialogData;
         updatingDialogData = true;
         if (props.RabbetType != RabbetType.None)
         {
            // The opening is the element minus both rabbets; element width 1.10 with rabbets 0.05
            // and 0.05 gives 1.00.
            edtWidth.Value = numElementWidth.Value - props.RabbetLeft - props.RabbetRight;
         }
         else
         {
            edtWidth.Value = numElementWidth.Value;
         }
         updatingDialogData = oldUpdatingDialogData;
      }

      /// <summary>
      /// Ajusts opening depending on size.
      /// </summary>
      /// <param name="props">Reference to opening properties.</param>
		private void ConfigOpening(BaseOpeningProperties props)
      {
         bool oldUpdatingDialogData = updatingDialogData;
         updatingDialogData = true;
         if (props.RabbetType != RabbetType.None)
         {
            // Element height 2.10 with top and bottom rabbets 0.05 and 0.05 gives an opening
            // height of 2.00.
            edtHeight.Value = numElementHeight.Value - props.RabbetTop - props.RabbetBottom;
         }
         else
         {
            edtHeight.Value = numElementHeight.Value;
         }
         updatingDialogData = oldUpdatingDialogData;
      }
	}
}
