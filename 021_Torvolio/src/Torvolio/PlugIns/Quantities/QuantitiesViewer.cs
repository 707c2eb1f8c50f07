/*
 * Lets the user pick model items in one checkbox tree and quantity types in another, and keeps a
 * BQuantitiesVisualizer inside the document's internal foil in step with both choices. Setting
 * Document loads the trees from that visualizer's properties, or from
 * Quantities.DefaultVisualizerProperties when there is no visualizer. Every tick in either tree
 * runs EvaluateChanges. When something is ticked in both trees, it creates the visualizer if
 * needed, copies the choice into it and reinserts it into the view managers. When either tree has
 * nothing ticked, it removes the visualizer. ShowDetails walks the visualizer's properties to
 * build a text report of formulas and results for a modal dialog.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.Text;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Quantities;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Collections;

using Torvolio.PrilaZo;
using Torvolio.CyGUI;
using Infragistics.Win.UltraWinTree;
using System.Collections.Generic;

namespace Torvolio.PlugIns.Quantities
{
	[ToolboxItem(true)]
	public class QuantitiesViewer : UserControl
	{
    #region Members
    /// <summary>
    /// Checkbox tree of model nodes; EvaluateChanges copies its CheckedItems into the visualizer's
    /// CheckedModelNodes.
    /// </summary>
    private AECModelTree aecModelTree;
    private Label lblScope;
    private Button btnSettings;
    private Label lblChoice;
    /// <summary>
    /// Holds its own copy of the visibility list, so its ticks reach the visualizer only through
    /// CopyVisibleFlagsFrom in EvaluateChanges.
    /// </summary>
    private QuantitiesVisibilityTree quantitiesVisibilityTree;
    private Button btnDetails;
    /// <summary>
    /// Document whose internal foil holds the visualizer; null while no document is shown.
    /// </summary>
    private Document document;
    #endregion

		#region Constructors
		public QuantitiesViewer()
		{
			InitializeComponent();
		}
    #endregion

    #region Properties
    [Browsable(false)]
		public Document Document
		{
			get { return document; }
			// Only a different document reloads the trees, so assigning the same one again keeps
			// the current ticks.
			set
			{
				if(document != value)
				{
          document = value;
          aecModelTree.Document = document;

					if (document != null)
					{
						// An existing visualizer restores the saved choice; without one, no model
						// node is ticked and the default visibility list is shown.
						BQuantitiesVisualizer quantitiesVisualizer = GetQuantitiesVisualizer();

						if (quantitiesVisualizer != null && quantitiesVisualizer.VisualizerProps != null)
						{
							aecModelTree.CheckedItems = quantitiesVisualizer.VisualizerProps.CheckedModelNodes;
							quantitiesVisibilityTree.Visibilities = quantitiesVisualizer.VisualizerProps.Visibilities;
						}
						else
						{
							aecModelTree.CheckedItems = null;
							quantitiesVisibilityTree.Visibilities = Quantities.DefaultVisualizerProperties.Visibilities;
						}
					}
					else
					{
						// Clears the visibility tree's nodes.
						quantitiesVisibilityTree.Visibilities = null;
					}
				}
			}
    }
    #endregion

    #region Internal Methods

    /// <summary>
    /// Rebuilds the model tree after the model changed; the visualizer's stored choice is not
    /// touched here.
    /// </summary>
    public void OnAECModelChanged()
    {
      this.aecModelTree.UpdateTree();
    }

    /// <summary>
    /// Each visible quantity type gets a heading underlined with one '=' per character, so "Area"
    /// gets "====". Under it come the children of each selected foil whose type is the visibility's
    /// BaseObjectType or derives from it, each with its formula and result. Without a visualizer
    /// the dialog shows empty text. The dialog is modal and is disposed after it closes.
    /// </summary>
    public void ShowDetails()
    {
      DetailsForm detailsForm = new DetailsForm();

      BQuantitiesVisualizer visz = GetQuantitiesVisualizer();
      if (visz != null)
      {
        QuantitiesVisualizerProperties visProps = visz.VisualizerProps;

        if (visProps != null)
        {
          QuantitiesVisibility visib;
          StringBuilder sbtext = new StringBuilder();
          // The objects come from the visualizer's properties, not from the trees' current ticks.
          BaseObjectCollList objects = visProps.GetSelectedWallAssociateObject();

          for (int j = 0; j < visProps.Visibilities.Count; j++)
          {
            visib = visProps.Visibilities[j];

            if (visib.Visible)
            {
              sbtext.AppendLine("");
              sbtext.AppendLine(visib.SubTypeName);

              for (int jj = 0; jj < visib.SubTypeName.Length; jj++)
                sbtext.Append("=");

              sbtext.AppendLine("");
              sbtext.AppendLine("");


              foreach (IBaseObject baseObject in objects)
              {
                if (baseObject is BFoil)
                {
                  BFoil foil = (BFoil)baseObject;
                  bool first = true;
                  // A foil with no name and no document gets no foil heading; instead each
                  // matching child is introduced by its own DialogTitle.
                  bool anonymous = (string.IsNullOrEmpty(foil.Name) && foil.Document == null);

                  foreach (IBaseObject childObject in foil.BaseObjectList)
                  {
                    Type childType = childObject.GetType();
                    if (childType == visib.BaseObjectType || childType.IsSubclassOf(visib.BaseObjectType))
                    {
                      // The foil heading is written once, at the first matching child, before it
                      // is known whether that child provides the quantity.
                      if (first || anonymous)
                      {
                        if (anonymous)
                        {
                          sbtext.AppendLine(((BaseObject)childObject).DialogTitle + ":");
                          sbtext.AppendLine("");
                        }
                        else
                        {
                          sbtext.AppendLine(foil.NameExtended + ":");
                          sbtext.AppendLine("");
                        }
                        first = false;
                      }

                      BRoom roomObject = childObject as BRoom;
                      if (!anonymous && roomObject != null)
                        sbtext.AppendLine(roomObject.DialogTitle + ":");

                      bool results = false;
                      switch (visib.QuantitiesType)
                      {
                        case QuantitiesType.Area:
                          IAreaProvider areaProv = childObject as IAreaProvider;
                          // This continue skips to the next child, so a child without the provider
                          // interface also gets no trailing blank line.
                          if (areaProv == null) continue;
                          AreaResult areaResult = areaProv.GetAreaResult(visib.Params);
                          if (areaResult != null)
                          {
                            sbtext.AppendLine(areaResult.Formula);
                            sbtext.AppendLine("= " + GetAreaString(areaResult.Area));
                            sbtext.AppendLine("");
                            results = true;
                          }
                          break;

                        case QuantitiesType.Length:
                          ILengthProvider lengthProv = childObject as ILengthProvider;
                          if (lengthProv == null) continue;
                          LengthResult lengthResult = lengthProv.GetLengthResult(visib.Params);
                          if (lengthResult != null)
                          {
                            sbtext.AppendLine(lengthResult.Formula);
                            // The first polygon length is written after "=   " and each later one
                            // after "  + ", so lengths 3 and 4 read as a sum beneath the formula.
                            for (int i = 0; i < lengthResult.Polygons.Count; i++)
                            {
                              if (i == 0)
                                sbtext.AppendLine("=   " + GetMetricString(lengthResult.Polygons[i].Length));
                              else
                                sbtext.AppendLine("  + " + GetMetricString(lengthResult.Polygons[i].Length));
                            }
                            sbtext.AppendLine("");
                            results = true;
                          }
                          break;

                        case QuantitiesType.Volume:
                          IVolumeProvider volumeProv = childObject as IVolumeProvider;
                          if (volumeProv == null) continue;
                          VolumeResult volumeResult = volumeProv.GetVolumeResult(visib.Params);
                          // A volume result without a Solid counts as no result.
                          if (volumeResult != null && volumeResult.Solid != null)
                          {
                            sbtext.AppendLine(volumeResult.Formula);
                            sbtext.AppendLine("= " + GetVolumeString(volumeResult.Solid.Volume()));
                            sbtext.AppendLine("");
                            results = true;
                          }
                          break;
                      }

                      // A provider that returned no result still gets a blank line, which keeps
                      // the entries apart.
                      if (!results)
                        sbtext.AppendLine("");
                    }
                  }
                }
              }
            }
          }

          detailsForm.Details.Text = sbtext.ToString();
        }
      }
      else
      {
        detailsForm.Details.Text = "";
      }

      detailsForm.ShowDialog(Torvolio.CyCore.Application.MDIWindow);
      detailsForm.Dispose();
    }

    #endregion

    #region Event Handlers

    /// <summary>
    /// Both tree events go through EvaluateChanges, so the visualizer follows every tick.
    /// </summary>
    private void aecModelTree_CheckedItemsChanged(object sender, System.EventArgs e)
    {
      EvaluateChanges();
    }

    private void quantitiesVisibilityTree_VisibilitiesChanged(object s, System.EventArgs e)
    {
      EvaluateChanges();
    }

    /// <summary>
    /// An existing visualizer's own dialog edits the document's choice and redraws on OK. Without a
    /// visualizer, the defaults that the next created visualizer starts from are edited instead.
    /// The defaults' dissection settings are updated in either case.
    /// </summary>
    private void btnShowSettingsDialog_Click(object sender, System.EventArgs e)
    {
      BQuantitiesVisualizer quantitiesVisualizer = GetQuantitiesVisualizer();

      // OK redraws the ticked rows with the new settings, as ticking a row draws them.
      if (quantitiesVisualizer != null)
      {
        if (quantitiesVisualizer.ShowDialog(Torvolio.CyCore.Application.MDIWindow) == DialogResult.OK)
          EvaluateChanges();
      }
      else
        Quantities.DefaultVisualizerProperties.ShowDialog(Torvolio.CyCore.Application.MDIWindow);

      Quantities.DefaultVisualizerProperties.UpdateDissectionSettings();
    }

    private void btnDetails_Click(object sender, System.EventArgs e)
    {
      ShowDetails();
    }

    #endregion

    #region Private Methods

    /// <summary>
    /// Returns null without a document or without an internal foil. Otherwise the new visualizer
    /// starts from the default properties and is inserted with the text found under the resource
    /// key strVisualizerUndoText.
    /// </summary>
    private BQuantitiesVisualizer CreateAndInsertQuantitiesVisualizer()
    {
      if (document == null)
        return null;

      if (document.FoilInternal == null)
        return null;

      BQuantitiesVisualizer quantVisz = new BQuantitiesVisualizer(document, Quantities.DefaultVisualizerProperties);

      document.InsertInternally(quantVisz, ResourceHelper.GetString("strVisualizerUndoText"));
      return quantVisz;
    }

    /// <summary>
    /// Returns the first BQuantitiesVisualizer in the internal foil, or null for no document, an
    /// embedded document or no internal foil.
    /// </summary>
    private BQuantitiesVisualizer GetQuantitiesVisualizer()
    {
      if (document == null || document.IsEmbedded)
        return null;

      BFoil defFoil = document.FoilInternal;
      if (defFoil != null)
      {
        foreach (IBaseObject bo in defFoil.BaseObjectList)
        {
          if (bo is BQuantitiesVisualizer)
          {
            BQuantitiesVisualizer visz= (BQuantitiesVisualizer)bo;

            // Problembehebung: Der Properties-Container darf nicht null sein.
            if (visz.VisualizerProps == null)
            {
              // EvaluateChanges and FinalizeVisualization read VisualizerProps without checking
              // for null.
              visz.Properties.Add(new QuantitiesVisualizerProperties());
            }

            return bo as BQuantitiesVisualizer;
          }
        }
      }

      return null;
    }

    /// <summary>
    /// Goes through GetQuantitiesVisualizer, so nothing is removed from an embedded document.
    /// </summary>
    private void RemoveQuantitiesVisualizer()
    {
      if (document == null)
        return;

      BQuantitiesVisualizer quantitiesVisualizer = GetQuantitiesVisualizer();

      if (quantitiesVisualizer != null)
        document.Remove(quantitiesVisualizer);
    }

    /// <summary>
    /// Keeps a visualizer only while at least one model node is ticked and at least one quantity
    /// type is visible; otherwise its element adjustments are reset and it is removed. View
    /// managers are disabled for the whole update and are re-enabled in finally only when
    /// DisableAllViewMans returned true.
    /// </summary>
    private void EvaluateChanges()
    {
      if (this.aecModelTree.CheckedItems.Count > 0 &&  this.quantitiesVisibilityTree.Visibilities.AnyItemVisible())
      {
        BQuantitiesVisualizer quantitiesVisualizer = GetQuantitiesVisualizer();

        if (quantitiesVisualizer == null)
          quantitiesVisualizer = CreateAndInsertQuantitiesVisualizer();

        if (quantitiesVisualizer != null && document != null)
        {
          bool visViewManDisable = document.DisableAllViewMans(ViewManEnableToggleFlags.Long|ViewManEnableToggleFlags.Short);
          try
          {
            // The elements of the previous choice are reset before the choice changes.
            if (quantitiesVisualizer.VisualizerProps.AutoAdjustElements)
              FinalizeVisualization(quantitiesVisualizer.VisualizerProps, true);

            // The visualizer is taken out of the view managers before its properties change and
            // inserted again afterwards, so the views pick up the new choice.
            document.ViewManRemove(quantitiesVisualizer, false);

            // Clear followed by AddRange replaces the stored choice rather than merging into it.
            quantitiesVisualizer.VisualizerProps.CheckedModelNodes.Clear();
            quantitiesVisualizer.VisualizerProps.CheckedModelNodes.AddRange(this.aecModelTree.CheckedItems);
            quantitiesVisualizer.VisualizerProps.Visibilities.CopyVisibleFlagsFrom(this.quantitiesVisibilityTree.Visibilities);

            document.ViewManInsert(quantitiesVisualizer, false);

            // Elements are adjusted only after the new choice is stored, because
            // FinalizeVisualization reads the selection and type lists from these properties.
            if (quantitiesVisualizer.VisualizerProps.AutoAdjustElements)
              FinalizeVisualization(quantitiesVisualizer.VisualizerProps, false);
          }
          finally
          {
            if (visViewManDisable)
              document.EnableAllViewMans(true);
          }
        }
      }
      else
      {
        // With nothing left to show, adjusted elements are reset while the visualizer still holds
        // the old choice, and only then is it removed.
        bool disbl2 = document.DisableAllViewMans(ViewManEnableToggleFlags.Long | ViewManEnableToggleFlags.Short);
        try
        {
          // Das gezeichnete Visualisierungs-Objekt holen...
          BQuantitiesVisualizer quantitiesVisualizer = GetQuantitiesVisualizer();

          // Bei Bedarf AutoAdjustElements
          if (quantitiesVisualizer != null)
          {
            if (quantitiesVisualizer.VisualizerProps.AutoAdjustElements)
              FinalizeVisualization(quantitiesVisualizer.VisualizerProps, true);

            // Cleanup
            RemoveQuantitiesVisualizer();
          }
        }
        finally
        {
          if (disbl2)
            document.EnableAllViewMans(true);
        }
      }
    }

    /// <summary>
    /// Handles every child of each selected foil. A type on the invisible list is removed from the
    /// view managers and not inserted again. Any other construction element is removed, given
    /// transparency according to the transparent list, and inserted again. In reset mode both lists
    /// are empty, so every construction element is reinserted with transparency off.
    /// </summary>
    private void FinalizeVisualization(QuantitiesVisualizerProperties visz, bool resetMode)
    {
      BaseObjectCollList objects = visz.GetSelectedWallAssociateObject();
      TypeList transTypes = resetMode ? new TypeList() : visz.GetTransparentTypeList();
      TypeList viewmanTypes = resetMode ? new TypeList() : visz.GetInvisibleTypeList();

      foreach (IBaseObject baseObject in objects)
      {
        BFoil foil = baseObject as BFoil;

        if (foil != null)
        {
          foreach (IBaseObject childObject in foil.BaseObjectList)
          {
            Type childType = childObject.GetType();
            if (viewmanTypes.Contains(childType))
            {
              document.ViewManRemove(childObject as BaseObject, false);
            }
            else
            {
              BConstructionalElement cel = childObject as BConstructionalElement;
              if (cel != null)
              {
                document.ViewManRemove(childObject as BaseObject, false);
                if (transTypes.Contains(childType))
                  cel.TransparentVisualization = true;
                else
                  cel.TransparentVisualization = false;

                document.ViewManInsert(childObject as BaseObject, false);
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Length, area and volume share FormatValue and differ only in unit type.
    /// </summary>
    private string GetMetricString(double metricValue)
    {
      return FormatValue(UnitType.Metric, metricValue);
    }

    private string GetAreaString(double areaValue)
    {
      return FormatValue(UnitType.Surface, areaValue);
    }
    private string GetVolumeString(double volumeValue)
    {
      return FormatValue(UnitType.Volume, volumeValue);
    }

    /// <summary>
    /// The unit that the application settings hold for this type formats the value. Without one,
    /// the value gets two decimals and a fallback symbol, so 0.5 as a volume gives "0.50 m³".
    /// </summary>
    private static string FormatValue(UnitType metricUnitType, double metricValue)
    {
      Unit unit = Torvolio.CyCore.Application.Settings.Unit.Units[(int)metricUnitType];

      if (unit != null)
        return unit.FormatValue(metricValue, true);

      string fallBackUnit = GetFallbackUnitString(metricUnitType);
      return string.Format("{0:##0.00} {1}", metricValue,fallBackUnit);
    }

    /// <summary>
    /// Unit types other than the three listed fall back to "m".
    /// </summary>
    private static string GetFallbackUnitString(UnitType metricUnitType)
    {
      switch (metricUnitType)
      {
        case UnitType.Metric:
          return "m";
        case UnitType.Surface:
          return "m²";
        case UnitType.Volume:
          return "m³";
      }

      return "m";
    }
    #endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(QuantitiesViewer));
      this.aecModelTree = new AECModelTree();
      this.lblScope = new System.Windows.Forms.Label();
      this.btnSettings = new System.Windows.Forms.Button();
      this.lblChoice = new System.Windows.Forms.Label();
      this.quantitiesVisibilityTree = new Torvolio.PlugIns.Quantities.QuantitiesVisibilityTree();
      this.btnDetails = new System.Windows.Forms.Button();
      this.SuspendLayout();
      // 
      // aecModelTree
      // 
      resources.ApplyResources(this.aecModelTree, "aecModelTree");
      this.aecModelTree.CheckBoxes = true;
      this.aecModelTree.Name = "aecModelTree";
      this.aecModelTree.CheckedItemsChanged += new System.EventHandler(this.aecModelTree_CheckedItemsChanged);
      // 
      // lblScope
      // 
      resources.ApplyResources(this.lblScope, "lblScope");
      this.lblScope.Name = "lblScope";
      // 
      // btnSettings
      // 
      resources.ApplyResources(this.btnSettings, "btnSettings");
      this.btnSettings.Name = "btnSettings";
      this.btnSettings.UseVisualStyleBackColor = true;
      this.btnSettings.Click += new System.EventHandler(this.btnShowSettingsDialog_Click);
      // 
      // lblChoice
      // 
      resources.ApplyResources(this.lblChoice, "lblChoice");
      this.lblChoice.Name = "lblChoice";
      // 
      // quantitiesVisibilityTree
      // 
      resources.ApplyResources(this.quantitiesVisibilityTree, "quantitiesVisibilityTree");
      this.quantitiesVisibilityTree.CheckBoxes = true;
      this.quantitiesVisibilityTree.Name = "quantitiesVisibilityTree";
      this.quantitiesVisibilityTree.VisibilitiesChanged += new System.EventHandler(this.quantitiesVisibilityTree_VisibilitiesChanged);
      // 
      // btnDetails
      // 
      resources.ApplyResources(this.btnDetails, "btnDetails");
      this.btnDetails.Name = "btnDetails";
      this.btnDetails.UseVisualStyleBackColor = true;
      this.btnDetails.Click += new System.EventHandler(this.btnDetails_Click);
      // 
      // QuantitiesViewer
      // 
      this.Controls.Add(this.btnDetails);
      this.Controls.Add(this.quantitiesVisibilityTree);
      this.Controls.Add(this.lblChoice);
      this.Controls.Add(this.btnSettings);
      this.Controls.Add(this.lblScope);
      this.Controls.Add(this.aecModelTree);
      this.Name = "QuantitiesViewer";
      resources.ApplyResources(this, "$this");
      this.ResumeLayout(false);
      this.PerformLayout();

    }
    #endregion


	}
}
