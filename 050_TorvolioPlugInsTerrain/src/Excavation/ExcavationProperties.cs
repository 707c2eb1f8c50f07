/*
 * Collects what each building, foundation, strip foundation and solid subtraction body cuts out of
 * the first terrain's volume solid, and feeds the results to the excavation dialog pages and two
 * 3D previews. SetExcavationelements builds Excavationelements and leaves TerrainSolid as the
 * terrain with every found body removed. CreatePreviewObject then draws that list into Preview3D.
 * SetExcavationelements2 gathers terrain elements that report their own area and volume, and
 * DoElementPre draws them into Preview3DElements over the same TerrainSolid. Both drawing methods
 * therefore need SetExcavationelements, their list's fill method and the matching preview to be
 * set first.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Runtime.Serialization;
using System.Drawing;

using Torvolio.CyCore;
using Torvolio.CyCore.Quantities;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Model;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu.Collections;

using Torvolio.CySolid;
using Torvolio.Preview;
using Torvolio.CaltaRa.Elements.Terrain;

using Torvolio.Plugins.Terrain;
using Torvolio.PlugIns.Terrain.Resources;

namespace Torvolio.PlugIns.Terrain.Excavation
{
  /// <summary>
  /// Objekt für die Übergabe aller Steuerungsparameter an den Plugin Funktionsklasse
  /// </summary>
  [Serializable]
  public class ExcavationProperties : CyDialogData, ICyDialogPageProvider, ICyDialogDefaultsProvider
  {
    /// <summary>
    /// Rebuilt by SetExcavationelements and drawn by CreatePreviewObject; each item stores the
    /// scene nodes made for it.
    /// </summary>
    List<ExcavationItem> excavationelements;
    /// <summary>
    /// Filled by SetExcavationelements2 and drawn by DoElementPre into preview3d2.
    /// </summary>
    List<ExcavationItem> excavationelements2;
    /// <summary>
    /// Set through Preview3D; CreatePreviewObject clears its scene, so this preview shows only this
    /// object's nodes.
    /// </summary>
    internal TorvolioPreview preview3d;
    internal TorvolioPreview preview3d2;
    /// <summary>
    /// Root group of the last CreatePreviewObject call; its first child is always the terrain node
    /// that PreviewNode returns.
    /// </summary>
    ISceneNode previewnode;
    ISceneNode previewnode2;
    /// <summary>
    /// Starts as a copy of the terrain volume solid, and each body found by SetExcavationelements
    /// is subtracted from it, so afterwards it is the terrain left after all cuts.
    /// </summary>
    internal Solid TerrainSolid
    {
      get;
      set;
    }


    internal List<ExcavationItem> Excavationelements
    {
      get { return excavationelements; }
      set { excavationelements = value; }
    }
    internal List<ExcavationItem> Excavationelements2
    {
      get { return excavationelements2; }
      set { excavationelements2 = value; }
    }

    /// <summary>
    /// Lists, previews and TerrainSolid stay null until set, so the preview methods cannot run on a
    /// fresh instance.
    /// </summary>
    public ExcavationProperties()
      : base()
    {
    }
    /// <summary>
    /// Kopierkonstruktor
    /// </summary>
    public ExcavationProperties(ExcavationProperties source)
      : base(source)
    {
      // The base copy constructor runs before this check; only base state is carried over, and the
      // lists, previews and TerrainSolid start null.
      if (source == null)
      {
        throw new BaseArgumentNullException("source");
      }
    }
    protected ExcavationProperties(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
    }
    /// <summary>
    /// Überschriebene (Pseudo-)Methode. Sollte alle internen Datenfelder in das destination-Objekt aktualisieren.
    /// </summary>
    /// <param name="destination">Ziel der Datenübertragung</param>
    public override void CopyValuesTo(CyDialogData destination)
    {
    }
    /// <summary>
    /// Erstellt einen Klon von diesem Objekt.
    /// </summary>
    /// <returns>Ein Klon von diesem Objekt.</returns>
    public override object Clone()
    {
      // Goes through the copy constructor, so the clone has no element lists, previews or
      // TerrainSolid.
      return new ExcavationProperties(this);
    }
    #region ICyDialogPageProvider implementation
    /// <summary>
    /// Adds three pages, all bound to this object, in the order excavation, terrain elements and
    /// volumes. Each goes under ParentPageNode when one is given and otherwise at the container
    /// root. Returns false only for null args.
    /// </summary>
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      // check arguments
      if (args == null)
      {
        return false;
      }

      args.PageDialog.Text = Strings.strExcavation;
      ExcavationPropertiesPage excavationPage = new ExcavationPropertiesPage();
      excavationPage.SetDataReference(this);
      excavationPage.ListImage = Torvolio.Plugins.Terrain.ResourceHelper.LoadBitmap("imgDigger_32");

      // page node auf page setzen
      if (args.ParentPageNode != null)
      {
        args.ParentPageNode.PageNodes.Add(excavationPage);
      }
      else
      {
        args.PageContainer.PageNodes.Add(excavationPage);
      }

      TerrainElementsPropertiesPage terrainElementsPage = new TerrainElementsPropertiesPage();
      terrainElementsPage.SetDataReference(this);
      terrainElementsPage.ListImage = Torvolio.Plugins.Terrain.ResourceHelper.LoadBitmap("imgRoad32");

      // page node auf page setzen
      if (args.ParentPageNode != null)
      {
        args.ParentPageNode.PageNodes.Add(terrainElementsPage);
      }
      else
      {
        args.PageContainer.PageNodes.Add(terrainElementsPage);
      }

      ExcavationVolumesPage excavationPage2 = new ExcavationVolumesPage();
      excavationPage2.SetDataReference(this);
      excavationPage2.ListImage = Torvolio.Plugins.Terrain.ResourceHelper.LoadBitmap("imgSum32");

      if (args.ParentPageNode != null)
      {
        args.ParentPageNode.PageNodes.Add(excavationPage2);
      }
      else
      {
        args.PageContainer.PageNodes.Add(excavationPage2);
      }

      return true;
    }
    #endregion

    #region ICyDialogDefaultsProvider implementation
    /// <summary>
    /// No defaults are stored: both methods always return false.
    /// </summary>
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      return (false);
    }

    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      return (false);
    }
    #endregion

    #region preview3D

    /// <summary>
    /// Clearing the scene first means repeated calls replace the old preview instead of stacking on
    /// it. Each item gets two nodes: its main solid at transparency 0.5 and its intersection solid
    /// opaque red. The nodes are written back into the item so that other code can find them later.
    /// </summary>
    public void CreatePreviewObject()
    {
      previewnode = SceneManager.CreateGroupNode();
      // Added as the first child so that PreviewNode finds the terrain.
      ISceneNode terrainnodes = TerrainSolid.VisualizationObject(null);
      previewnode.AddChild(terrainnodes);
      terrainnodes.Material.BaseColor = new Color4(System.Drawing.Color.LightBlue);
      terrainnodes.Material.Transparency = 0.6;
      preview3d.Scene.ClearScene();
      foreach (var spezial in excavationelements)
      {
        ISceneNode thisnode = spezial.MainSolid.VisualizationObject(null);
        thisnode.Material.Transparency = 0.5;
        previewnode.AddChild(thisnode);
        spezial.MainNode = thisnode;
        thisnode = spezial.IntersectionSolid.VisualizationObject(null);
        thisnode.Material.Transparency = 0;
        thisnode.Material.BaseColor = new Color4(System.Drawing.Color.Red);
        previewnode.AddChild(thisnode);
        spezial.Node = thisnode;
      }
      preview3d.Scene.AddObject(previewnode);
      preview3d.ShowAll();
    }

    /// <summary>
    /// we don't need this here
    /// </summary>
    /// <param name="eventArgs"></param>
    public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
    {

    }
    #endregion

    public TorvolioPreview Preview3D
    {
      get { return preview3d; }
      set { preview3d = value; }
    }

    public TorvolioPreview Preview3DElements
    {
      get { return preview3d2; }
      set { preview3d2 = value; }
    }

    /// <summary>
    /// Replaces the list on each call. Only the first BaseTerrain in the foil shell is used, even
    /// when its volume result is null; with no terrain or no volume, the list stays empty and
    /// TerrainSolid keeps its old value.
    /// </summary>
    internal void SetExcavationelements()
    {
      BaseTerrain terrain = null;
      VolumeResult terrainvolume = null;
      Excavationelements = new List<ExcavationItem>();


      foreach (var elem in Application.ActiveDocument.FoilShell.BaseObjectList)
      {
        terrain = elem as BaseTerrain;
        if (terrain != null)
        {
          terrainvolume = terrain.GetVolumeResult(false);
          break;
        }
      }

      if (terrain != null && terrainvolume != null)
      {
        // A copy, so terrainvolume.Solid stays the uncut terrain. Every section below intersects
        // its bodies with that original, while cutting them out of TerrainSolid. Bodies that
        // overlap each report their full share of the original ground.
        TerrainSolid = new Solid(terrainvolume.Solid);

        #region Buildings
        foreach (var s in AECManager.GetEnvironment(Torvolio.CyCore.Application.ActiveDocument).Buildings)
        {
          Solid ss = s.GetOutlineSolid();
          Solid outlinesolid = s.GetOutlineSolid();

          if (outlinesolid != null)
          {
            if (outlinesolid != null && !outlinesolid.IsEmpty)
              ss += outlinesolid;

            // calc volume for this Building solid
            Solid intersection = new Solid(terrainvolume.Solid);
            // Copied before the next line trims outlinesolid, so the whole building is removed
            // from TerrainSolid.
            Solid intersection2 = new Solid(outlinesolid);

            // Order matters: outlinesolid loses the current terrain before the building leaves
            // TerrainSolid, so what remains is the part outside the ground.
            outlinesolid.SubtractSolid(TerrainSolid);
            TerrainSolid.SubtractSolid(intersection2);
            intersection.Intersection(ss);
            // Volumes up to 0.00001 are ignored, so a building that only touches the terrain adds
            // no item.
            if (intersection.Volume() > 0.00001d)
            {
              double AreaForBuilding = s.GetArea(null);
              
              Excavationelements.Add(new ExcavationItem(s.ObjectGuid, intersection, typeof(BBuilding), outlinesolid,
                s.Props.ObjectName, AreaForBuilding));
            }
          }
        }
        #endregion
        #region ElementFoundations

        var elementfoundations = Application.ActiveDocument.FindBaseObjectsByType<BaseFoundation>();

        for (int j = 0; j < elementfoundations.Count; j++)
        {
          var f = elementfoundations[j];

          // Foundations without solids are skipped, but they still take up an index j, which
          // shifts the numbers in later names.
          if (f.Solids.Count != 0)
          {

            // All solids of one foundation are united into a single body before any cut.
            Solid outline = new Solid(f.Solids[0]);

            for (int i = 1; i < f.Solids.Count; i++)
            {
              outline.Union(f.Solids[i]);
            }
            Solid outline2 = new Solid(outline);

            // outline2 is the part of the foundation outside the uncut terrain.
            outline2.Difference(new Solid(terrainvolume.Solid));

            Solid finaltoremove = new Solid(outline);
            TerrainSolid.SubtractSolid(outline);


            Solid intersect = Solid.Intersection(terrainvolume.Solid, finaltoremove);
            // The name is the type name plus a 1-based index, e.g. the third foundation in the
            // list gets " 3".
            string name = f.FoundationProps.GetTypeName() + " " + (j + 1).ToString();
            BStory story = AECManager.GetStoryFromFoil(f.Document, f.Foil);

            if (intersect.Volume() > 0.00001d)
            {
              // The item is keyed by the building of the story that owns the foundation's foil,
              // not by the foundation itself.
              ExcavationItem element = new ExcavationItem(story.Building.ObjectGuid, intersect, typeof(BaseFoundation), outline2,
                name, f.GetArea(null));
              element.IsBasePlate = f.FoundationProps.FoundationType == Torvolio.CaltaRa.Elements.Foundation.FoundationType.BasePlate;
              Excavationelements.Add(element);
              
            }
            // Only these two temporary solids are disposed; intersect and outline2 live on in the
            // item.
            outline.Dispose();
            finaltoremove.Dispose();

          }

        }
        #endregion

        #region ElementStripFoundations
        var stripfoundations = Application.ActiveDocument.FindBaseObjectsByType<BaseStripFoundation>();

        for (int j = 0; j < stripfoundations.Count; j++)
        {
          var f = stripfoundations[j];
          // With no solids, result stays this new empty solid.
          Solid result = new Solid();

          for (int i = 0; i < f.Solids.Count; i++)
          {
            if (i == 0)
            {
              result = new Solid(f.Solids[0]);
            }
            else
            {
              Solid second = f.Solids[i];
              result = Solid.Union(result, second);
            }
          }
          Solid inter = new Solid(terrainvolume.Solid);
          Solid outline2 = new Solid(result);
          // Taken before the cut on the next line, so outline2 is the strip foundation's part
          // outside the remaining terrain.
          outline2.SubtractSolid(TerrainSolid);

          TerrainSolid.SubtractSolid(result);
          // result is reused as the excavated volume: the strip foundation inside the original
          // terrain.
          result.Intersection(inter);
          if (result.Volume() > 0.00001d)
          {
            BStory story = AECManager.GetStoryFromFoil(f.Document, f.Foil);
            // Named from a library resource string plus a 1-based index.
            Excavationelements.Add(new ExcavationItem(story.Building.ObjectGuid, result, typeof(BaseStripFoundation), outline2,
            Torvolio.CaltaRa.ResourceHelper.GetString("strStripFoundationSingular") + " " + (j + 1).ToString(), f.GetArea()));
                        
          }


        }
        #endregion

        #region ElementSolidSubtraction

        var solidsubstractionelements = Application.ActiveDocument.FindBaseObjectsByType<BaseSolidSubtraction>();

        for (int j = 0; j < solidsubstractionelements.Count; j++)
        {
          var solidsub = solidsubstractionelements[j];
          // Only subtraction bodies whose element foils include the terrain's foil are taken.
          if (solidsub.SolidProps.ElementFoils.Contains(terrain.Foil))
          {
            Solid outline = solidsub.GetSubtractionSolid();
            
            Solid intersection = new Solid(terrainvolume.Solid);
            intersection.Optimize();
            Solid intersection2 = new Solid(outline);
            // intersection2 is the body inside the original terrain, the volume that is excavated.
            intersection2.Intersection(intersection);


            outline.SubtractSolid(TerrainSolid);
            // A snapshot of the terrain before this cut, used as the base of the repaired terrain
            // below.
            Solid outline2 = new Solid(TerrainSolid);
            TerrainSolid.SubtractSolid(solidsub.GetSubtractionSolid());
            // When a subtraction breaks a solid's integrity test, the body is scaled up by 0.1%
            // (factor 1.001) and subtracted from outline2, which then replaces the terrain solid.
            if (!TerrainSolid.IntegrityTest || !intersection.IntegrityTest)
            {
              Solid scaled = solidsub.GetSubtractionSolid();
              scaled.Scale(1.001);
              outline2.SubtractSolid(scaled);
              TerrainSolid = outline2;
            }
            // outline ends up as the body minus both the current terrain and the excavated part.
            outline.SubtractSolid(intersection2);
            if (intersection2.Volume() > 0.00001d)
            {
              // The area is passed as 0, and there is no space before the index, e.g. the first
              // body in the list gets Strings.strSubstaction + "1".
              Excavationelements.Add(new ExcavationItem(solidsub.FoilGuid, intersection2,typeof(BaseSolidSubtraction), outline, Strings.strSubstaction +
                (j + 1).ToString(), 0));
            }

          }

        }
        #endregion
      }
    }

    /// <summary>
    /// Reuses the list by clearing it, and returns with it empty when no document is active.
    /// </summary>
    internal void SetExcavationelements2()
    {
      if (Excavationelements2 == null)
        Excavationelements2 = new List<ExcavationItem>();
      else
        Excavationelements2.Clear();


      Document doc = Application.ActiveDocument;
      if (doc == null) return;

      BEnvironment environment = AECManager.GetEnvironment(doc);


      List<BaseTerrain> terrains = doc.FindBaseObjectsByType<BaseTerrain>();

      for (int j = 0; j < environment.Terrain.TerrainElements.Count; j++)
      {
        var f = environment.Terrain.TerrainElements[j];
        var exca = f as ITerrainAreaAndVolumeProvider;
        // Only terrain elements that provide their own area and excavation solid are listed.
        if (exca != null)
        {
          Solid result = null;
          result = new Solid();
          for (int i = 0; i < f.Solids.Count; i++)
          {
            // Unites all solids of the element, starting from an empty solid.
            result = Solid.Union(f.Solids[i], result);
          }

          BaseProperties bp = f.Properties.GetTypedObject(typeof(AECProperties), true) as BaseProperties;
          double area = exca.Area;

          // The excavation solid comes from the provider and may be null; DoElementPre allows for
          // that. The name is the AEC object name, and the type is recorded as
          // BaseSolidSubtraction.
          Excavationelements2.Add(new ExcavationItem(f.FoilGuid, exca.ExcavationSolid, typeof(BaseSolidSubtraction),
            result,
                            bp.ObjectName, area));
          
        }
      }

    }


    /// <summary>
    /// Null until CreatePreviewObject has built a group with at least one child.
    /// </summary>
    internal ISceneNode PreviewNode
    {
      get
      {
        if (previewnode != null && previewnode.ChildCount > 0)
        {
          return previewnode.GetChild(0);
        }
        return null;
      }
    }
    internal ISceneNode PreviewNode2
    {
      get
      {
        if (previewnode2 != null && previewnode2.ChildCount > 0)
        {
          return previewnode2.GetChild(0);
        }
        return null;
      }
    }

    /// <summary>
    /// Works like CreatePreviewObject but for Excavationelements2 and preview3d2. It reads the
    /// TerrainSolid left by SetExcavationelements. When an item has no intersection solid, only its
    /// main node is drawn and its Node is left as it was.
    /// </summary>
    internal void DoElementPre()
    {
      previewnode2 = SceneManager.CreateGroupNode();
      ISceneNode terrainnodes = TerrainSolid.VisualizationObject(null);
      previewnode2.AddChild(terrainnodes);
      terrainnodes.Material.BaseColor = new Color4(System.Drawing.Color.LightBlue);
      terrainnodes.Material.Transparency = 0.6;
      preview3d2.Scene.ClearScene();
      foreach (var spezial in Excavationelements2)
      {
        ISceneNode thisnode = spezial.MainSolid.VisualizationObject(null);
        thisnode.Material.Transparency = 0.5;
        previewnode2.AddChild(thisnode);
        spezial.MainNode = thisnode;
        if (spezial.IntersectionSolid != null)
        {
          thisnode = spezial.IntersectionSolid.VisualizationObject(null);
          thisnode.Material.Transparency = 0;
          thisnode.Material.BaseColor = new Color4(System.Drawing.Color.Red);
          previewnode2.AddChild(thisnode);
          spezial.Node = thisnode;
        }
      }
      preview3d2.Scene.AddObject(previewnode2);
      preview3d2.ShowAll();
    }
  }
}
