using System.Linq;
using System.Windows.Forms;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Openings;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
   public partial class HoleRepTopViewPage : CyUserDialogPage
   {
      /// <summary>
      /// Constructor without arguments.
      /// </summary>
      public HoleRepTopViewPage ()
         : base ()
      {
         InitializeComponent ();
      }

      #region Overriden operations.

      /// <summary>
      /// Releases all resources used by this control.
      /// </summary>
      /// <param name="disposing">Indicates whether disposing or finalizing is being performed.</param>
      protected override void Dispose (bool disposing)
      {
         if (disposing && components != null)
         {
            components.Dispose ();
         }
         base.Dispose (disposing);
      }

      /// <summary>
      /// Initializes the page.
      /// </summary>
      /// <param name="sender">Sender of the event.</param>
      /// <param name="e">Event parameter.</param>
      protected override void OnInitDialogPage (object sender, CyInitDialogEventArgs e)
      {
         // The previews are handed the property objects of the data, so edits made in them reach
         // the data without a copy in UpdateDialogData.
         HoleRepresentationProperties repProps = Data as HoleRepresentationProperties;
         if (repProps != null)
         {
            prvTopViewLineProps.LineProperties = repProps.TopViewLineProps;
            prvTopViewFillProps.FillProperties = repProps.TopViewFillProps;
            prvInnerEdgeLineProps.LineProperties = repProps.InnerEdgeLineProps;
            prvOuterEdgeLineProps.LineProperties = repProps.OuterEdgeLineProps;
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
         // A nested call during an update is reported as part of it and changes nothing.
         if (updatingDialogData == true)
         {
            return UpdateDialogDataResult.PartOfUpdate;
         }

         HoleRepresentationProperties repProps = Data as HoleRepresentationProperties;
         if (repProps == null)
         {
            return UpdateDialogDataResult.Error;
         }

         updatingDialogData = true;
         UpdateDialogDataResult result;
         // The finally block resets the guard even when ConfigPage throws, so later updates are
         // not blocked.
         try
         {
            if (updateDialogData == true)
            {// from page to data
               result = UpdateDialogDataResult.DataChanged;
            }
            else
            {// from data to page
               result = UpdateDialogDataResult.PageChanged;
            }

            ConfigPage (repProps);
         }
         finally
         {
            updatingDialogData = false;
         }
         return result;
      }

      #endregion

      /// <summary>
      /// Sets the states of the dialog page.
      /// </summary>
      /// <param name="props">Reference to opening representation properties.</param>
      private void ConfigPage (HoleRepresentationProperties props)
      {
         if (props == null)
         {
            return;
         }
         // Without a hole as parent the hole type is unknown, and the controls keep their current
         // enabled state.
         BaseHole baHole = props.Parent as BaseHole;
         if (baHole == null)
         {
            return;
         }

         // Everything is enabled first so a change of hole type never leaves controls disabled
         // from an earlier call.
         lblTopViewLineProps.Enabled = true;
         prvTopViewLineProps.Enabled = true;
         lblTopViewFillProps.Enabled = true;
         prvTopViewFillProps.Enabled = true;
         lblInnerEdgeLineProps.Enabled = true;
         prvInnerEdgeLineProps.Enabled = true;
         lblOuterEdgeLineProps.Enabled = true;
         prvOuterEdgeLineProps.Enabled = true;

         switch (baHole.HoleProps.HoleType)
         {
            case HoleType.Wall:
               {
                  // A wall hole has no plan-view outline line, only inner and outer edge lines.
                  lblTopViewLineProps.Enabled = false;
                  prvTopViewLineProps.Enabled = false;
               }
               break;
            case HoleType.Ceiling:
               {
                  // A ceiling hole has no inner or outer edge lines; any other hole type keeps
                  // everything enabled.
                  lblInnerEdgeLineProps.Enabled = false;
                  prvInnerEdgeLineProps.Enabled = false;
                  lblOuterEdgeLineProps.Enabled = false;
                  prvOuterEdgeLineProps.Enabled = false;
               }
               break;
         }
      }

		/// <summary>
		/// Passes the event to parent.
		/// </summary>
		/// <param name="sender">Sender of the event.</param>
		/// <param name="e">Event parameter.</param>
		private void OnSubPropertiesChanged (object sender, PropertiesPreviewEventArgs e)
		{
			// Style changes do not alter geometry, so they are passed on as non-visual changes.
			base.OnNonVisualParamChanged (sender, e);
		}
   }
}
