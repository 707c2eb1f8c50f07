/*
 * A narrower form of the excavation dialog data. It collects only what buildings and solid
 * subtraction bodies cut out of the first terrain's volume solid, shows two dialog pages and draws
 * one 3D preview. SetExcavationelements must run before CreatePreviewObject, which also needs
 * Preview3D to be set. Here the terrain solid is cut in place, so later bodies are measured
 * against ground that earlier bodies have already reduced.
 */
using System;
using System.Collections.Generic;
using System.Linq;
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
  public class TerrainElementsProperties : CyDialogData, ICyDialogPageProvider, ICyDialogDefaultsProvider
  {
    /// <summary>
    /// Rebuilt by SetExcavationelements and drawn by CreatePreviewObject.
    /// </summary>
    List<ExcavationItem> excavationelements;

    /// <summary>
    /// Must be set through Preview3D before CreatePreviewObject runs.
    /// </summary>
    internal TorvolioPreview preview3d;
    /// <summary>
    /// Unlike ExcavationProperties, this starts as the terrain's own solid, not a copy, so the
    /// subtractions below change that solid until a repaired copy replaces it.
    /// </summary>
    internal Solid TerrainSolid
    {
      get;
      set;
    }
    /// <summary>
    /// Its first child is the terrain node that PreviewNode returns.
    /// </summary>
    ISceneNode previewnode;

    internal List<ExcavationItem> Excavationelements
    {
      get { return excavationelements; }
      set { excavationelements = value; }

    }

    /// <summary>
    /// Leaves the list, preview and TerrainSolid null.
    /// </summary>
    public TerrainElementsProperties()
      : base()
    {
    }
    /// <summary>
    /// Kopierkonstruktor
    /// </summary>
    public TerrainElementsProperties(TerrainElementsProperties source)
      : base(source)
    {
      // Checked after the base copy constructor has run; the list, preview and TerrainSolid are
      // not carried over.
      if (source == null)
      {
        throw new BaseArgumentNullException("source");
      }
    }
    protected TerrainElementsProperties(SerializationInfo info, StreamingContext context)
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
      // The clone comes from the copy constructor, so it has no element list or TerrainSolid.
      return new TerrainElementsProperties(this);
    }
    #region ICyDialogPageProvider implementation
    /// <summary>
    /// Adds the terrain elements page and then the volumes page, both bound to this object. Each
    /// goes under ParentPageNode when given and otherwise at the container root. Returns false only
    /// for null args.
    /// </summary>
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      // check arguments
      if (args == null)
      {
        return false;
      }

      TerrainElementsPropertiesPage terrainElementsPropertiesPage = new TerrainElementsPropertiesPage();
      terrainElementsPropertiesPage.SetDataReference(this);
      terrainElementsPropertiesPage.ListImage = Torvolio.Plugins.Terrain.ResourceHelper.LoadBitmap("imgDigger_32");


      // page node auf page setzen
      if (args.ParentPageNode != null)
      {
        args.ParentPageNode.PageNodes.Add(terrainElementsPropertiesPage);
      }
      else
      {
        args.PageContainer.PageNodes.Add(terrainElementsPropertiesPage);
      }
      ExcavationVolumesPage excavationPage = new ExcavationVolumesPage();
      excavationPage.SetDataReference(this);
      excavationPage.ListImage = Torvolio.Plugins.Terrain.ResourceHelper.LoadBitmap("imgSum32");

      if (args.ParentPageNode != null)
      {
        args.ParentPageNode.PageNodes.Add(excavationPage);
      }
      else
      {
        args.PageContainer.PageNodes.Add(excavationPage);
      }
      return true;
    }
    #endregion

    #region ICyDialogDefaultsProvider implementation
    /// <summary>
    /// Both defaults methods always return false.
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
    /// Clears the scene and then adds one group: the terrain in light blue at transparency 0.6, and
    /// for each item its main solid plus an opaque red intersection solid. The nodes are written
    /// back into the items.
    /// </summary>
    public void CreatePreviewObject()
    {
      previewnode = SceneManager.CreateGroupNode();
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

    /// <summary>
    /// Always null.
    /// </summary>
    public Object PreviewObject
    {
      get
      {
        return null;
      }
    }
    /// <summary>
    /// Replaces the list on each call and uses only the first BaseTerrain in the foil shell.
    /// Nothing is collected when that terrain has no volume result.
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
        // The same object as terrainvolume.Solid, so copies of terrainvolume.Solid taken later
        // already miss the bodies cut so far.
        TerrainSolid = terrainvolume.Solid;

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
            // Copied before outlinesolid is trimmed, so the whole building is removed from the
            // terrain.
            Solid intersection2 = new Solid(outlinesolid);

            // outlinesolid becomes the building part outside the terrain before the terrain itself
            // is cut.
            outlinesolid.SubtractSolid(TerrainSolid);
            TerrainSolid.SubtractSolid(intersection2);
            intersection.Intersection(ss);
            // Volumes up to 0.00001 are ignored. Building items get area 0 here.
            if (intersection.Volume() > 0.00001d)
            {
              Excavationelements.Add(new ExcavationItem(s.ObjectGuid, intersection, typeof(BBuilding), outlinesolid,
                s.Props.ObjectName, 0));
            }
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

            // Reflects the terrain after the buildings' cuts, because the subtractions changed the
            // shared solid.
            Solid intersection = new Solid(terrainvolume.Solid);
            intersection.Optimize();
            Solid intersection2 = new Solid(outline);
            intersection2.Intersection(intersection);


            outline.SubtractSolid(TerrainSolid);
            // Snapshot before this cut, the base of the repaired terrain.
            Solid outline2 = new Solid(TerrainSolid);
            TerrainSolid.SubtractSolid(solidsub.GetSubtractionSolid());
            // When integrity fails, a body scaled up by 0.1% is subtracted from outline2, which
            // then replaces the terrain solid.
            if (!TerrainSolid.IntegrityTest || !intersection.IntegrityTest)
            {
              Solid scaled = solidsub.GetSubtractionSolid();
              scaled.Scale(1.001);
              outline2.SubtractSolid(scaled);
              // After this, TerrainSolid no longer refers to the terrain's own volume solid.
              TerrainSolid = outline2;
            }
            outline.SubtractSolid(intersection2);
            if (intersection2.Volume() > 0.00001d)
            {
              // The name has no space before the 1-based index, and the area is 0.
              Excavationelements.Add(new ExcavationItem(solidsub.FoilGuid, intersection2, typeof(BaseSolidSubtraction), outline, Strings.strSubstaction +
                  (j + 1).ToString(), 0));
            }

          }

        }
        #endregion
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

  }
}
