/*
 * Builds the timber list report as a hierarchy of stories, parts, materials and beams, then hands
 * it to the base report writer. Write obtains the hierarchy from GetTimberList, stores it in the
 * inherited genericExportList field and, only in file mode, requires an export file before
 * delegating. GetTimberList creates one part per roof from its structure tree, grouped by the
 * roof's parent story title. Standalone purlins, rafters, tie pieces and angle valleys go into a
 * single shared part. Roof-tree beams are appended per material without merging, while standalone
 * beams with the same name and dimensions are merged. Per-material totals are summed once at the
 * end.
 */
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.PartsList;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.RoofConstruction;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using Torvolio.PlugIns.RoofConstruction.Resources;
using System.Windows.Forms;

namespace Torvolio.PlugIns.RoofConstruction {
  /// <summary>
  /// Report writer class for generating the timber list report 
  /// </summary>
  class AECTimberReportWriter : AECReportWriter {

    /// <summary>
    /// Report writer class for generating the timber list report
    /// </summary>
    /// <param name="reportProps">ReportData object</param>
    /// <param name="oldVersion">Boolean value for the old output format</param>
    public AECTimberReportWriter(ReportData reportProps, bool oldVersion)
      : base(reportProps, oldVersion) {
    }

    #region Public

    /// <summary>
    /// Write the report.
    /// </summary>
    public override ExportError Write(ExportMode exportMode) {
      // Props must be a TimberListData; any other report data type is rejected before any list is
      // built.
      TimberListData exportData = this.Props as TimberListData;
      if (exportData == null)
        return ExportError.InvalidData;
      // A null result means GetTimberList caught and logged an exception, so nothing is written.
      this.genericExportList = GetTimberList(exportData);
      if (this.genericExportList == null)
        return ExportError.InvalidData;
      // Only file export needs a target file; other modes skip straight to the base writer.
      if (exportMode == ExportMode.File)
        if (this.GetExportFile() == false)
          return ExportError.CannotCreateFile;
      return base.Write(exportMode);
    }

    // list of parts with same attributes
    public List<WoodenListStory> GetTimberList(TimberListData exportData) {
      try {
        List<WoodenListStory> woodenList = new List<WoodenListStory>();

        // Each roof in the collection is cast to BaseRoofShape, so a non-roof entry throws and the
        // catch below turns the whole list into null.
        foreach (IBaseObject baseObject in exportData.RoofCollection) {
          BaseRoofShape roof = (BaseRoofShape)baseObject;
          NcTree tree = roof.CreateRoofStructureTree();
          // The roof number is its 1-based index in the collection, so the second roof is labelled
          // with the resource string followed by " 2".
          int roofNr = exportData.RoofCollection.IndexOf(roof) + 1;
          // The parent story's dialog title becomes the part's story name, which later decides the
          // grouping.
          WoodenListPart roofPart = new WoodenListPart(ResourceHelper.GetString("strWoodenPartListRoof") + " " + roofNr.ToString(), ((BaseObject)roof.ParentStory).DialogTitle);
          // If solids cannot be created, the roof is skipped entirely and its part is never added
          // to any story.
          if (tree.CreateSolids(null) == null)
            continue;

          // list of all wood parts
          addAllWoodPartsOfTreeToList(roof, tree, roofPart);

          // add part to story
          addWoodenListPartToStory(woodenList, roofPart, roofPart.story);
        }

        // extension: add list of miscellaneous wood beams
        if ((exportData.BeamPurlins.Count > 0) || (exportData.BeamTiePieces.Count > 0) || (exportData.BeamRafters.Count > 0) || (exportData.BeamAngleValleys.Count > 0)) {
          // The miscellaneous part uses the common resource string as its story, so it lands in
          // whichever existing story matches that name case-insensitively.
          WoodenListPart listPart = new WoodenListPart(Resources.Strings.strMiscellaneousWoodBeams, Resources.Strings.strCommon);
          addWoodenBeamsOfOtherRoofElementsToList(listPart, exportData);
          addWoodenListPartToStory(woodenList, listPart, Resources.Strings.strCommon);
        }

        // summarize volume, surface and total length of a part
        sumUpPartVolSurLen(woodenList);

        // Totals are already summed at this point, so callers receive a complete list.
        return woodenList;
      } catch (Exception ex) {
        // Only the stack trace is logged, and the method falls through to return null.
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
      return null;
    }

    /// <summary>
    /// Handles the four standalone beam kinds in turn, all into the same part. Because materials
    /// are shared across kinds, each block re-sorts and renumbers the whole part, not just the
    /// beams it added.
    /// </summary>
    private void addWoodenBeamsOfOtherRoofElementsToList(WoodenListPart listPart, TimberListData exportData) {
      try {
        // purlins
        if (exportData.BeamPurlins.Count > 0) {
          int count = 1;
          foreach (BeamPurlin purlin in exportData.BeamPurlins) {
            WoodenListBeam beam = new WoodenListBeam(purlin.DialogTitle);
            // First() throws when no BaseNcBeamProperties exists. The catch then stops all
            // remaining categories, leaving the part partly filled.
            BaseNcBeamProperties beamProps = purlin.Properties.OfType<BaseNcBeamProperties>().First();
            // Width 0.08, height 0.2, length 4.0 gives length 4.005, width 8, thickness 20,
            // surface 2*(0.016+0.3204+0.801)=2.2748 and volume 0.06408. Width and thickness are
            // stored scaled by 100, while surface and volume use the unscaled values and the
            // extended length.
            beam.length = beamProps.Length + 0.005;
            beam.width = beamProps.Width * 100;
            beam.thickness = beamProps.Height * 100;
            beam.totalLen = beam.length;
            beam.surface = 2 * (beamProps.Width * beamProps.Height + beamProps.Width * beam.length + beamProps.Height * beam.length);
            beam.volume = beamProps.Width * beamProps.Height * beam.length;
            beam.count = 1;
            // This provisional position is overwritten by the renumbering after sorting.
            beam.position = count;
            // check if same bean exists in list
            addWoodenBeamToList(listPart.materials, beam, beamProps.Material.Name);
            count++;
          }
          // sorting
          listPart.SortWooden();
          // update numbers
          foreach (WoodenListMaterial material in listPart.materials) {
            foreach (WoodenListBeam beam in material.beams) {
              // Beams are distinct objects, so IndexOf yields each beam's own index. Numbering
              // restarts at 1 within every material.
              beam.position = material.beams.IndexOf(beam) + 1;
            }
          }
        }
        // rafters
        if (exportData.BeamRafters.Count > 0) {
          int count = 1;
          foreach (BeamRafter rafter in exportData.BeamRafters) {
            WoodenListBeam beam = new WoodenListBeam(rafter.DialogTitle);
            BaseNcBeamProperties beamProps = rafter.Properties.OfType<BaseNcBeamProperties>().First();
            beam.length = beamProps.Length + 0.005;
            beam.width = beamProps.Width * 100;
            beam.thickness = beamProps.Height * 100;
            beam.totalLen = beam.length;
            beam.surface = 2 * (beamProps.Width * beamProps.Height + beamProps.Width * beam.length + beamProps.Height * beam.length);
            beam.volume = beamProps.Width * beamProps.Height * beam.length;
            beam.count = 1;
            beam.position = count;
            // check if same bean exists
            addWoodenBeamToList(listPart.materials, beam, beamProps.Material.Name);
            count++;
          }
          // sorting
          listPart.SortWooden();
          // update numbers
          foreach (WoodenListMaterial material in listPart.materials) {
            foreach (WoodenListBeam beam in material.beams) {
              beam.position = material.beams.IndexOf(beam) + 1;
            }
          }
        }
        // tie pieces
        if (exportData.BeamTiePieces.Count > 0) {
          int count = 1;
          foreach (BeamTiePiece tiePiece in exportData.BeamTiePieces) {
            WoodenListBeam beam = new WoodenListBeam(tiePiece.DialogTitle);
            BaseNcBeamProperties beamProps = tiePiece.Properties.OfType<BaseNcBeamProperties>().First();
            beam.length = beamProps.Length + 0.005;
            beam.width = beamProps.Width * 100;
            beam.thickness = beamProps.Height * 100;
            beam.totalLen = beam.length;
            beam.surface = 2 * (beamProps.Width * beamProps.Height + beamProps.Width * beam.length + beamProps.Height * beam.length);
            beam.volume = beamProps.Width * beamProps.Height * beam.length;
            beam.count = 1;
            beam.position = count;
            // check if same bean exists
            addWoodenBeamToList(listPart.materials, beam, beamProps.Material.Name);
            count++;
          }
          // sorting
          listPart.SortWooden();
          // update numbers
          foreach (WoodenListMaterial material in listPart.materials) {
            foreach (WoodenListBeam beam in material.beams) {
              beam.position = material.beams.IndexOf(beam) + 1;
            }
          }
        }
        // angle valleys
        if (exportData.BeamAngleValleys.Count > 0) {
          int count = 1;
          foreach (BeamAngleValley angleValley in exportData.BeamAngleValleys) {
            // Angle properties are taken first; otherwise valley properties are tried through an
            // as-cast. A valley matching neither is skipped without advancing count.
            BeamAngleProperties beamProps = angleValley.Properties.OfType<BeamAngleProperties>().FirstOrDefault() ?? angleValley.Properties.OfType<BeamAngleValleyProperties>().FirstOrDefault() as BeamAngleProperties;
            if (beamProps != null) {
              WoodenListBeam beam = new WoodenListBeam(angleValley.DialogTitle);
              beam.length = beamProps.Length + 0.005;
              beam.width = beamProps.Width * 100;
              beam.thickness = beamProps.Height * 100;
              beam.totalLen = beam.length;
              beam.surface = 2 * (beamProps.Width * beamProps.Height + beamProps.Width * beam.length + beamProps.Height * beam.length);
              beam.volume = beamProps.Width * beamProps.Height * beam.length;
              beam.count = 1;
              beam.position = count;
              // check if same bean exists
              addWoodenBeamToList(listPart.materials, beam, beamProps.Material.Name);
              count++;
            }
          }
          // sorting
          listPart.SortWooden();
          // update numbers
          foreach (WoodenListMaterial material in listPart.materials) {
            foreach (WoodenListBeam beam in material.beams) {
              beam.position = material.beams.IndexOf(beam) + 1;
            }
          }
        }
      } catch (Exception ex) {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Totals accumulate with +=, so this must run once on freshly created materials; a second call
    /// would double them.
    /// </summary>
    private void sumUpPartVolSurLen(List<WoodenListStory> woodenList) {
      try {
        foreach (WoodenListStory story in woodenList) {
          foreach (WoodenListPart part in story.parts) {
            foreach (WoodenListMaterial material in part.materials) {
              foreach (WoodenListBeam beam in material.beams) {
                material.sumLen += beam.totalLen;
                material.sumSur += beam.surface;
                material.sumVol += beam.volume;
              }
            }
          }
        }
      } catch (Exception ex) {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Converts the parts list of one roof tree into beams, with Size.x as length, y as width and z
    /// as thickness. Cnt multiplies the totals: Size.x 3.0 with Cnt 4 gives length 3.005 and total
    /// length 12.02.
    /// </summary>
    private void addAllWoodPartsOfTreeToList(BaseRoofShape roof, NcTree tree, WoodenListPart roofPart) {
      try {
        Torvolio.CyNcStruct.PartsList.TimberList timberList = new Torvolio.CyNcStruct.PartsList.TimberList(tree);
        Torvolio.CyNcStruct.PartsList.TimberPartCollection timberCollection = timberList.Create();
        if (timberCollection != null) {
          int count = 1;
          foreach (Torvolio.CyNcStruct.PartsList.TimberPart beam in timberCollection) {
            WoodenListBeam listBeam = new WoodenListBeam(beam.NodeRef.Name);
            double length = beam.Size.x + 0.005;
            double totalLength = length * beam.Cnt;
            listBeam.width = beam.Size.y * 100;
            listBeam.thickness = beam.Size.z * 100;
            listBeam.length = length;
            listBeam.totalLen = totalLength;
            // The part's surface value is scaled by the count, rather than recomputed from the
            // size as for standalone beams.
            listBeam.surface = beam.SurfaceValue * beam.Cnt;
            listBeam.volume = beam.Size.y * beam.Size.z * totalLength;
            listBeam.count = beam.Cnt;
            listBeam.position = count;
            // add beam to its material in list
            addWoodenBeamToMaterial(roofPart.materials, listBeam, beam.MatID);
            count++;
          }
          // sorting
          roofPart.SortWooden();
          // update numbers
          foreach (WoodenListMaterial material in roofPart.materials) {
            foreach (WoodenListBeam beam in material.beams) {
              beam.position = material.beams.IndexOf(beam) + 1;
            }
          }
        }
      } catch (Exception ex) {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
      }
    }

    /// <summary>
    /// Stories are matched case-insensitively, and the first match receives the part.
    /// </summary>
    private void addWoodenListPartToStory(List<WoodenListStory> stories, WoodenListPart part, string story) {
      foreach (WoodenListStory st in stories) {
        if (string.Compare(st.name, story, true) == 0) { // story exists already
          st.parts.Add(part);
          return;
        }
      }
      // story does not exists yet, add it
      WoodenListStory ws = new WoodenListStory(story);
      ws.parts.Add(part);
      stories.Add(ws);
    }

    /// <summary>
    /// Groups a beam under a case-insensitively matching material, creating the material on first
    /// use; beams are only appended.
    /// </summary>
    private void addWoodenBeamToMaterial(List<WoodenListMaterial> materials, WoodenListBeam beam, string matName) {
      foreach (WoodenListMaterial material in materials) {
        if (string.Compare(material.name, matName, true) == 0) { // material exists already
          material.beams.Add(beam);
          return;
        }
      }
      // material does not exists yet, add it
      WoodenListMaterial newMaterial = new WoodenListMaterial(matName);
      newMaterial.beams.Add(beam);
      materials.Add(newMaterial);
    }


    /// <summary>
    /// adds beams to existing material in a part
    /// </summary>
    /// <param name="materials">existing material in a part</param>
    /// <param name="beam">beam to add</param>
    /// <param name="matName">material of beam</param>
    private void addWoodenBeamToList(List<WoodenListMaterial> materials, WoodenListBeam beam, string matName) {
      // look for existing material in list
      WoodenListMaterial materialEntry = materials.FirstOrDefault(m => string.Compare(m.name, matName, true) == 0);

      // create new material if neccessary
      if (materialEntry == null) {
        // A beam that starts a new material is added as is, with count 1.
        WoodenListMaterial newMaterial = new WoodenListMaterial(matName);
        newMaterial.beams.Add(beam);
        materials.Add(newMaterial);
        return;
      }

      // look if same beam type already exists
      bool beamExists = false;
      foreach (WoodenListBeam existingBeam in materialEntry.beams) {
        // A beam counts as identical when names match ignoring case and length, scaled width and
        // scaled thickness each differ by less than 1e-5.
        if (string.Compare(existingBeam.name, beam.name, true) == 0 && Math.Abs(existingBeam.length - beam.length) < 1.0e-5 && Math.Abs(existingBeam.width - beam.width) < 1.0e-5 && Math.Abs(existingBeam.thickness - beam.thickness) < 1.0e-5) { // beam exists already
          existingBeam.count++;
          existingBeam.totalLen += beam.length;
          // The merged surface is rebuilt by dividing the stored scaled width and thickness by
          // 100. This reproduces the per-beam formula used by the callers, so the totals equal
          // those of separate rows.
          existingBeam.surface += 2 * (beam.width / 100 * beam.thickness / 100 + beam.width / 100 * beam.length + beam.thickness / 100 * beam.length);
          existingBeam.volume += beam.width / 100 * beam.thickness / 100 * beam.length;
          beamExists = true;
        }
      }
      // add data to existing beam 
      if (!beamExists) {
        // Only a beam without a match keeps its own row; a merged beam is discarded after its
        // values are folded in.
        materialEntry.beams.Add(beam);
      }
    }

    #endregion
  }
}
