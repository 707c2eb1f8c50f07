/*
 * Keeps a named list of the solar plants and solar areas in the active document, builds their
 * parts lists, and caches mounting and module article catalogues read from CSV files. Document
 * manager events set the active document and rebuild the list. Modification events add or remove
 * entries and attach rebuild handlers. Changes to chimneys, roof windows or dormers re-run updates
 * on plants that may overlap them. Parts list updates raise PartsListRebuilded and reopen the
 * docked parts list pane if it is closed. After a rebuild, entry 0 is a summary entry with an
 * empty Guid, which BuildPartsList turns into a total over all other entries.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;

using Infragistics.Win.UltraWinDock;

using FenviVan.MelvaTix.Elements.Roof;

using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CyCore.Serialization;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

using Torvolio.PlugIns.SolarPlants.Flat;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.PartsList;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
  /// <summary>
  /// One instance listens to document events and holds the plant list; the article catalogues are
  /// static and shared by every instance.
  /// </summary>
  public class PartsListHandler
  {
    #region Events

    /// <summary>
    /// Raised after the list is rebuilt and after an item is inserted into a plant's or area's
    /// parts list.
    /// </summary>
    internal event EventHandler OrderChanged;

    /// <summary>
    /// Raised with null sender and null arguments after a parts list is regenerated or an entry is
    /// removed.
    /// </summary>
    internal event EventHandler PartsListRebuilded;

    /// <summary>
    /// Raised with the selected solar plant as sender; other selected objects are not forwarded.
    /// </summary>
    internal event EventHandler SelectionChanged;
    #endregion

    #region Member

    /// <summary>
    /// Loops that start at index 1 skip the summary entry that RebuildPlantList puts at index 0.
    /// </summary>
    private readonly List<PlantListItem> plantItems;

    private static List<MountingArticle> assemblySystemArticles;

    private static List<ModuleArticle> panels;

    private Document activeDocument;

    /// <summary>
    /// Numbers default names for new objects. A rebuild resets it to 1 and adds one per plant or
    /// area found, so with 2 plants and 1 area the next new object is named with 4.
    /// </summary>
    private Int32 plantCounter = 1;
    #endregion

    #region Eigenschaften
    internal List<PlantListItem> PlantList { get { return plantItems; } }

    internal static List<ModuleArticle> Panels
    {
      get
      {
        // A catalogue that loaded empty, for example because the file is missing, is read again on
        // the next access.
        if (panels == null || panels.Count == 0)
        {
          panels = new List<ModuleArticle>();
          LoadModuleArticles(panels, Strings.filModuleArticles);
        }
        return panels;
      }
    }

    public static List<MountingArticle> AssemblySystemArticles
    {
      get
      {
        if (assemblySystemArticles == null || assemblySystemArticles.Count == 0)
        {
          assemblySystemArticles = new List<MountingArticle>();
          LoadMountingArticles(assemblySystemArticles, Strings.filArticles);
        }
        return assemblySystemArticles;
      }
    }
    #endregion

    
    /// <summary>
    /// Subscribes to document manager events and to the static Document.ChangedObjects event, which
    /// reports changes from every document.
    /// </summary>
    internal PartsListHandler()
    {
      Application.DocManager.DocumentLoaded += OnDocumentLoaded;
      Application.DocManager.ActiveDocumentChanged += OnActiveDocumentChanged;
      Application.DocManager.DocumentClosed += OnDocumentClosed;
      Application.DocManager.DocumentCreated += OnDocumentCreated;
      Document.ChangedObjects += OnObjectsChanged;
      plantItems = new List<PlantListItem>();
    }

    /// <summary>
    /// Looks the object up in the active document, which must be set. For a plant, the item goes
    /// into its roof properties' parts list. For an area, it goes into its
    /// SolarPlantPartsListProperties list. OrderChanged fires for either type, even if those
    /// properties are absent.
    /// </summary>
    internal void AddPartsListItem(PlantPartsListItem item, Guid objectGuid)
    {
      if (activeDocument.FindBaseObjectByGuid(objectGuid) is BaseSolarPlant plant)
      {
        if (plant.ExtendedProps is BaseRoofSolarPlantProperties baseRoofSolarPlantProps)
        {
          baseRoofSolarPlantProps.PartsList.InsertPartsListData(item);
        }
        OrderChanged?.Invoke(this, null);
      }
      else if (activeDocument.FindBaseObjectByGuid(objectGuid) is BaseSolarArea baseSolarArea)
      {
        if (baseSolarArea.Properties.GetTypedObject(typeof(SolarPlantPartsListProperties)) is SolarPlantPartsListProperties listProperties)
        {
          listProperties.PartsList.InsertPartsListData(item);
        }
        OrderChanged?.Invoke(this, null);
      }
    }

    /// <summary>
    /// Returns the first catalogue article with a matching number, or null if there is none.
    /// </summary>
    internal static MountingArticle FindAssemblyArticle(String articleNumber)
    {
      return AssemblySystemArticles.Find(article => article.ArticleNumber == articleNumber);
    }

    /// <summary>
    /// Passing true to the rebuild attaches AppliedToObject and AreaRebuilded handlers to every
    /// plant and area in the loaded document.
    /// </summary>
    private void OnDocumentLoaded(DocumentEventArgs e)
    {
      e.Document.DocumentBaseObjectModified += OnBaseObjectModified;
      activeDocument = e.Document;
      RebuildPlantList(true);
    }

    /// <summary>
    /// Rebuilds without subscribing; handlers attached at load or creation are not attached again.
    /// </summary>
    private void OnActiveDocumentChanged(DocumentEventArgs e)
    {
      activeDocument = e.Document;
      RebuildPlantList(false);
    }

    /// <summary>
    /// A new document has no plants, so the list is not rebuilt here. This also hooks selection,
    /// which OnDocumentLoaded does not do.
    /// </summary>
    private void OnDocumentCreated(DocumentEventArgs e)
    {
      e.Document.DocumentBaseObjectModified += OnBaseObjectModified;
      e.Document.SelectingBaseObject += OnSelectingBaseObject;
      activeDocument = e.Document;
    }

    /// <summary>
    /// The event is static, so changes from inactive documents are ignored.
    /// </summary>
    private void OnObjectsChanged(object sender, ChangeObjectsEventArgs e)
    {
      if (sender != activeDocument)
        return;

      foreach (IBaseObject item in e.Objects)
      {
        if (item is BaseRoofShapeEx baseRoofShapeEx)
          SolarPlants.UpdateRoofSolarPlants(item.Document, baseRoofShapeEx);

        if ((item is BaseChimney) || (item is BaseRoofWindow))
          UpdatePlantsAffectedBy(item);

        if (item is BaseSolarPlant plant)
        {
          // Removing the handler before adding it keeps one subscription per plant however often
          // the plant is reported as changed.
          plant.PlantProps.AppliedToObject -= OnPlantUpdated;
          plant.PlantProps.AppliedToObject += OnPlantUpdated;
        }
      }
    }

    /// <summary>
    /// Runs two passes over the listed plants. The first runs only for a chimney and updates plants
    /// on the same roof that either have invalid indices or overlap the chimney. The second updates
    /// plants in the same roof section as a roof window or dormer; for a chimney its condition is
    /// false.
    /// </summary>
    private void UpdatePlantsAffectedBy(IBaseObject changedObject)
    {
      BaseChimney baseChimney = changedObject as BaseChimney;
      BaseRoofWindow baseRoofWindow;
      BaseDormerShape baseDormerShape;
      if (baseChimney != null)
      {
        foreach (PlantListItem item in plantItems)
        {
          Boolean flag = false;
          if (changedObject.Document.FindBaseObjectByGuid(item.Guid) is BaseSolarPlant solarPlant)
          {
            if (solarPlant.ParentRoofCrease.ParentRoof == baseChimney.ParentRoof)
            {
              // A plant that already has invalid indices is updated without the overlap test, so
              // it can recheck whether the obstacle still blocks it.
              if (solarPlant.ExtendedProps is BaseRoofSolarPlantProperties roofSolarPlantProps && roofSolarPlantProps.InvalidIndizies.Count > 0)
                flag = true;
              else
              {
                // Turns both world bounds into axis-aligned rectangles in XY, ignoring height, and
                // treats the plant as affected if any corner of one lies inside the other.
                IBounds worldBounds = baseChimney.GetVisualizationObject().WorldBounds;
                IBounds worldBounds2 = solarPlant.GetVisualizationObject().WorldBounds;
                Poly2 p = new Poly2();
                p.Points.Add(new Vector2(worldBounds.BoxMin.x, worldBounds.BoxMin.y));
                p.Points.Add(new Vector2(worldBounds.BoxMax.x, worldBounds.BoxMin.y));
                p.Points.Add(new Vector2(worldBounds.BoxMax.x, worldBounds.BoxMax.y));
                p.Points.Add(new Vector2(worldBounds.BoxMin.x, worldBounds.BoxMax.y));
                Poly2 other = new Poly2();
                other.Points.Add(new Vector2(worldBounds2.BoxMin.x, worldBounds2.BoxMin.y));
                other.Points.Add(new Vector2(worldBounds2.BoxMax.x, worldBounds2.BoxMin.y));
                other.Points.Add(new Vector2(worldBounds2.BoxMax.x, worldBounds2.BoxMax.y));
                other.Points.Add(new Vector2(worldBounds2.BoxMin.x, worldBounds2.BoxMax.y));
                if (other.IsAnyPointInside(p))
                  flag = true;
              }
            }
            if (flag)
            {
              // FinalizeUpdate gets the value InitializeUpdate returned and is in a finally block,
              // so it runs even if UpdateSolarPlant throws.
              Boolean con = solarPlant.InitializeUpdate();
              try
              {
                solarPlant.UpdateSolarPlant(false, false, true, false);
              }
              finally
              {
                solarPlant.FinalizeUpdate(con);
              }
            }
          }
        }
      }

      baseRoofWindow = changedObject as BaseRoofWindow;
      baseDormerShape = changedObject as BaseDormerShape;
      foreach (PlantListItem item2 in plantItems)
      {
        if (changedObject.Document.FindBaseObjectByGuid(item2.Guid) is BaseSolarPlant plant)
        {
          // A roof window's section is taken from its roof crease, while a dormer gives its
          // section directly.
          if ((baseDormerShape != null || baseRoofWindow != null)
              && plant.ParentRoofCrease.ParentSection == ((baseRoofWindow != null) ? baseRoofWindow.ParentRoofCrease.ParentSection : baseDormerShape.ParentSection))
          {
            Boolean flag2 = plant.InitializeUpdate();
            try
            {
              plant.UpdateSolarPlant(false, false, true, false);
            }
            finally
            {
              plant.FinalizeUpdate(flag2);
            }
          }
        }
      }
    }

    /// <summary>
    /// Clears the whole list, including the summary entry, whichever document was closed.
    /// </summary>
    private void OnDocumentClosed(DocumentEventArgs e)
    {
      e.Document.SelectingBaseObject -= OnSelectingBaseObject;
      e.Document.DocumentBaseObjectModified -= OnBaseObjectModified;
      plantItems.Clear();
    }

    /// <summary>
    /// Rebuilds the list from the active document: summary entry first, then every plant, then
    /// every area. The subscribe flag controls whether handlers are attached, so repeated rebuilds
    /// of the same document do not stack handlers.
    /// </summary>
    private void RebuildPlantList(Boolean subscribe)
    {
      plantCounter = 1;
      Boolean flag = false;
      plantItems.Clear();
      plantItems.Add(new PlantListItem(Guid.Empty, Strings.strAllPlants));
      BEnvironment environment = AECManager.GetEnvironment(activeDocument);
      foreach (IBaseObject item in environment.GetObjects(ObjectSearchScope.ActiveDocument, null, typeof(BaseSolarPlant)))
      {
        BaseSolarPlant baseSolarPlant = (BaseSolarPlant)item;
        flag = true;
        // If the plant's own name is empty, the name stored in its roof properties is used
        // instead.
        var str = baseSolarPlant.PlantProps.ObjectName;
        if (String.IsNullOrEmpty(str))
        {
          if (baseSolarPlant.ExtendedProps is BaseRoofSolarPlantProperties roofSolarPlantProps)
          {
            str = roofSolarPlantProps.ObjectName;
          }
        }
        plantItems.Add(new PlantListItem(baseSolarPlant.ObjectGuid, str));
        plantCounter++;
        if (subscribe)
          baseSolarPlant.PlantProps.AppliedToObject += OnPlantUpdated;
      }

      foreach (IBaseObject item2 in environment.GetObjects(ObjectSearchScope.ActiveDocument, null, typeof(BaseSolarArea)))
      {
        BaseSolarArea baseSolarArea = (BaseSolarArea)item2;
        flag = true;
        var str = baseSolarArea.Props.ObjectName;
        plantItems.Add(new PlantListItem(baseSolarArea.ObjectGuid, str));
        plantCounter++;
        if (subscribe)
          baseSolarArea.AreaRebuilded += OnPlantUpdated;
      }
      // Raised even when the document holds no plants or areas, so listeners see the reduced list.
      if (OrderChanged != null)
      {
        OrderChanged(this, null);
      }
      // The pane is reopened only when at least one plant or area was found.
      if (flag)
      {
        DockableWindow dockableWindow = SolarPlants.partsListHandlingControl.Parent as DockableWindow;
        if (dockableWindow != null && dockableWindow.Pane.Closed)
        {
          dockableWindow.Pane.Show();
        }
      }
    }

    /// <summary>
    /// Refills the list from a CSV file in the culture folder; a missing file leaves it empty. Rows
    /// with an empty second column are skipped. A row whose sixth column matches the ArticleNumber
    /// of an article already loaded is skipped, so the first row for a number wins.
    /// </summary>
    private static void LoadMountingArticles(List<MountingArticle> articles, String fileName)
    {
      articles.Clear();
      String text = Path.Combine(GlobalConfig.AppCulturePath, fileName);
      if (!File.Exists(text))
      {
        return;
      }
      DataTable dataTable = new CsvFileLoader(text).Load();
      for (Int32 i = 0; i < dataTable.Rows.Count; i++)
      {
        if ((String)dataTable.Rows[i][1] == String.Empty)
          continue;
        String id = dataTable.Rows[i][5].ToString();
        if (articles.Find(x => x.ArticleNumber == id) == null)
        {
          MountingArticle item = new MountingArticle(dataTable.Rows[i]);
          articles.Add(item);
        }
      }
    }

    /// <summary>
    /// Unlike mounting articles, module rows are not checked for duplicates; only rows with an
    /// empty first column are skipped.
    /// </summary>
    private static void LoadModuleArticles(List<ModuleArticle> articles, String fileName)
    {
      articles.Clear();
      String text = Path.Combine(GlobalConfig.AppCulturePath, fileName);
      if (!File.Exists(text))
      {
        return;
      }
      DataTable dataTable = new CsvFileLoader(text).Load();
      for (Int32 i = 0; i < dataTable.Rows.Count; i++)
      {
        if (!String.IsNullOrEmpty(dataTable.Rows[i][0].ToString()))
        {
          ModuleArticle item = new ModuleArticle(dataTable.Rows[i]);
          articles.Add(item);
        }
      }
    }

    /// <summary>
    /// Merges every entry's parts list, except entry 0, through InsertPartsListData. It then rounds
    /// each amount up to whole units: AmountNet 23 with UnitAmount 10 gives Amount 3.
    /// </summary>
    internal PlantPartsList BuildSummaryPartsList()
    {
      PlantPartsList plantPartsList = new PlantPartsList();
      plantPartsList.Name = Torvolio.CyCore.ResourceHelper.GetString("strSumPartsList");
      plantPartsList.ID = Guid.Empty.ToString();
      for (Int32 i = 1; i < plantItems.Count; i++)
      {
        foreach (PlantPartsListItem item in BuildPartsList(plantItems[i].Guid).ItemList)
        {
          plantPartsList.InsertPartsListData(item);
        }
      }
      foreach (PartsListItem item2 in plantPartsList.ItemList)
      {
        item2.Amount = Math.Ceiling(item2.AmountNet / item2.UnitAmount);
      }
      return plantPartsList;
    }

    /// <summary>
    /// An empty Guid returns the summary. A plant with roof properties returns the list held in its
    /// PartsListProps and regenerates its profile plan first. An unknown Guid returns a new empty
    /// list.
    /// </summary>
    internal PlantPartsList BuildPartsList(Guid objectGuid)
    {
      if (objectGuid == Guid.Empty)
      {
        return BuildSummaryPartsList();
      }
      PlantPartsList plantPartsList = new PlantPartsList();
      IBaseObject baseObject = activeDocument.FindBaseObjectByGuid(objectGuid);
      if (baseObject is BaseSolarPlant)
      {
        BaseSolarPlant baseSolarPlant = (BaseSolarPlant)baseObject;
        BaseRoofSolarPlantProperties baseRoofSolarPlantProps = baseSolarPlant.ExtendedProps as BaseRoofSolarPlantProperties;
        if (baseRoofSolarPlantProps != null)
        {
          plantPartsList = (PlantPartsList)baseSolarPlant.PartsListProps.PartsList;
          baseRoofSolarPlantProps.CreateProfilePlan();
        }
        plantPartsList.Name = baseSolarPlant.PlantProps.ObjectName;
        plantPartsList.ID = baseSolarPlant.ObjectGuid.ToString();
      }
      else if (baseObject is BaseSolarArea)
      {
        BaseSolarArea baseSolarArea = (BaseSolarArea)baseObject;
        // Casts without a null check, so the area must already carry
        // SolarPlantPartsListProperties. Unlike the plant branch, the ID is not set here.
        plantPartsList = ((SolarPlantPartsListProperties)baseSolarArea.Properties.GetTypedObject(typeof(SolarPlantPartsListProperties))).PartsList;
        plantPartsList.Name = baseSolarArea.Props.ObjectName;
      }
      return plantPartsList;
    }

    /// <summary>
    /// Only plants whose extended properties are RoofMountingProfileSystemProperties are
    /// recalculated. Errors from PartsListCreator are logged, and name and ID are still set.
    /// Passing false suppresses the event, but the pane is still reopened.
    /// </summary>
    internal void UpdatePartsList(BaseSolarPlant plant, Boolean raiseRebuilded = true)
    {
      if (plant.ExtendedProps is RoofMountingProfileSystemProperties properties)
      {
        try
        {
          SolarPlantPartsListProperties listProperties = plant.Properties.GetTypedObject(typeof(SolarPlantPartsListProperties)) as SolarPlantPartsListProperties;
          PartsListCreator.UpdatePartsList(plant.PlantProps, properties, listProperties);
        }
        catch (Exception ex)
        {
          Logging.Log(this, ex);
        }
        properties.PartsList.Name = properties.ObjectName;
        if (properties.Parent is BaseSolarPlant baseSolarPlant)
        {
          properties.PartsList.ID = baseSolarPlant.ObjectGuid.ToString();
        }
      }
      if (PartsListRebuilded != null && raiseRebuilded)
      {
        PartsListRebuilded(null, null);
      }
      DockableWindow dockableWindow = SolarPlants.partsListHandlingControl.Parent as DockableWindow;
      if (dockableWindow != null && dockableWindow.Pane.Closed)
      {
        dockableWindow.Pane.Show();
      }
    }

    private void OnSelectingBaseObject(object sender, SelectObjectEventArgs e)
    {
      if (e.BaseObject is BaseSolarPlant && SelectionChanged != null)
      {
        SelectionChanged(e.BaseObject, e);
      }
    }

    private void OnBaseObjectModified(Document document, BaseObjectEventArgs e)
    {
      if (document != activeDocument)
        return;

      // Obstacle changes only trigger plant updates and never reach the add or remove handling
      // below.
      if (e.Sender is BaseRoofWindow || e.Sender is BaseChimney || e.Sender is BaseDormerShape)
      {
        UpdatePlantsAffectedBy(e.Sender);
        return;
      }

      if (!(e.Sender is BaseSolarPlant) && !(e.Sender is BaseSolarArea))
        return;

      switch (e.Description)
      {
        case BaseObjectEventDescription.Append:
        case BaseObjectEventDescription.AddObject:
          // The counter is read and then incremented. The generated name is also written into the
          // object's properties, which later renames and rebuilds read back.
          plantItems.Add(new PlantListItem(e.Sender.ObjectGuid, String.Format(Strings.strSolarPlantCounter, plantCounter++)));
          if (e.Sender is BaseSolarPlant plant1)
          {
            plant1.PlantProps.AppliedToObject += OnPlantUpdated;
            plant1.PlantProps.ObjectName = plantItems[plantItems.Count - 1].Name;
            UpdatePartsList(plant1);
          }
          else if (e.Sender is BaseSolarArea area1)
          {
            area1.AreaRebuilded += OnPlantUpdated;
            // Each row element is hooked as well, so rebuilding a single row also refreshes the
            // area's parts list.
            foreach (IAECElement child in area1.Children)
            {
              if (child is SolarModulRowElement rowElement)
              {
                rowElement.RowRebuilded += OnPlantUpdated;
              }
            }
            area1.Props.ObjectName = plantItems[plantItems.Count - 1].Name;
            UpdatePartsList(area1);
          }
          break;
        case BaseObjectEventDescription.Remove:
        case BaseObjectEventDescription.DeleteObject:
          // If no entry has this Guid, Find returns null and Remove does nothing.
          plantItems.Remove(plantItems.Find(entry => entry.Guid == e.Sender.ObjectGuid));
          PartsListRebuilded?.Invoke(null, null);
          break;
      }
    }

    /// <summary>
    /// Attaches a new SolarPlantPartsListProperties to the area if it has none, then regenerates
    /// the list. Errors are logged, and the name, ID, event and pane handling still run.
    /// </summary>
    private void UpdatePartsList(BaseSolarArea area)
    {
      if (area.Properties.GetTypedObject(typeof(SolarPlantPartsListProperties)) is not SolarPlantPartsListProperties solarPlantPartsListProperties)
      {
        solarPlantPartsListProperties = new SolarPlantPartsListProperties(typeof(BaseSolarArea), 0);
        area.Properties.Add(solarPlantPartsListProperties);
      }
      try
      {
        PartsListCreator.CreatePartsListFromArea(area, solarPlantPartsListProperties);
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex);
      }
      solarPlantPartsListProperties.PartsList.Name = solarPlantPartsListProperties.ObjectName;
      if (solarPlantPartsListProperties.Parent is BaseSolarArea baseSolarArea)
      {
        solarPlantPartsListProperties.PartsList.ID = baseSolarArea.ObjectGuid.ToString();
      }
      if (PartsListRebuilded != null)
      {
        PartsListRebuilded(null, null);
      }
      DockableWindow dockableWindow = SolarPlants.partsListHandlingControl.Parent as DockableWindow;
      if (dockableWindow != null && dockableWindow.Pane.Closed)
      {
        dockableWindow.Pane.Show();
      }
    }

    /// <summary>
    /// Handles plant, area and row rebuild events. Every listed plant has its name and parts list
    /// refreshed whatever the sender was. For non-plant entries, the area is taken from the sender
    /// and refreshed.
    /// </summary>
    private void OnPlantUpdated(object sender, object e)
    {
      for (Int32 i = 1; i < PlantList.Count; i++)
      {
        PlantListItem plantListItem = PlantList[i];
        if (activeDocument.FindBaseObjectByGuid(plantListItem.Guid) is BaseSolarPlant plant)
        {
          PlantListItem item = PlantList.Find(entry => entry.Guid == plant.ObjectGuid);
          if (item != null)
            item.Name = plant.PlantProps.ObjectName;

          UpdatePartsList(plant);
          continue;
        }

        // The sender is the area for AreaRebuilded, or a row element for RowRebuilded, which is
        // mapped to its parent area.
        BaseSolarArea area = sender as BaseSolarArea;
        if (area == null)
        {
          SolarModulRowElement solarModulRowElem = sender as SolarModulRowElement;
          if (solarModulRowElem != null)
          {
            area = solarModulRowElem.ParentAreaElement;
          }
        }
        if (area != null)
        {
          PlantListItem plantListItem2 = PlantList.Find(entry => entry.Guid == area.ObjectGuid);
          if (plantListItem2 != null)
          {
            plantListItem2.Name = area.Props.ObjectName;
          }

          UpdatePartsList(area);
          foreach (IAECElement child in area.Children)
          {
            // Rows created by the area's rebuild have no handler yet; hooking only those keeps one
            // subscription per row.
            if (child is SolarModulRowElement rowElement
                && rowElement.RowRebuilded == null)
            {
              rowElement.RowRebuilded += OnPlantUpdated;
            }
          }
        }
      }
    }
  }
}
