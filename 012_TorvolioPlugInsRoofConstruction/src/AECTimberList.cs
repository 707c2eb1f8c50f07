using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Export;
using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.PlugIns.RoofConstruction;
using Torvolio.PlugIns.RoofConstruction.Resources;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Pnp;
using Torvolio.CyNcStruct.PartsList;
using FenviVan.MelvaTix.Integration;
using FenviVan.MelvaTix.Elements.Common;
using System.Collections.Generic;
using System.Linq;
using System;

namespace Torvolio.PlugIns.RoofConstruction {

	/// <summary>
	/// One storey in the list, holding the parts found for it. Storeys are matched by name without
	/// regard to case.
	/// </summary>
	public class WoodenListStory {
		public string name = "";
		public List<WoodenListPart> parts = new List<WoodenListPart>();
	    public WoodenListStory(string name) {
			this.name = name;
		}
	}

	/// <summary>
	/// One part of the list (a roof, or the group of separate beams), split by material. The story
	/// field holds the storey name that the part was filed under.
	/// </summary>
	public class WoodenListPart {
		public string name = "";
		public string story = "";
		public List<WoodenListMaterial> materials = new List<WoodenListMaterial>();
	    public WoodenListPart(string name, string story) {
			this.name = name;
			this.story = story;
		}
		/// <summary>
		/// Sorts the beams of every material by name. Positions read from list order are only right
		/// after this call.
		/// </summary>
		public void SortWooden() {
			foreach(WoodenListMaterial m in this.materials) {
				m.SortWooden();
			}
		}
	}

	/// <summary>
	/// One material inside a part. The sum fields stay zero until FinalTimberListEvaluation adds up
	/// the beams.
	/// </summary>
	public class WoodenListMaterial {
		public string name = "";
		public double sumLen;
		public double sumSur;
		public double sumVol;
		public List<WoodenListBeam> beams = new List<WoodenListBeam>();
	    public WoodenListMaterial(string name) {
			this.name = name;
		}
		public void SortWooden () {
			TimberExport.BeamNameComparer bc = new TimberExport.BeamNameComparer();
			this.beams.Sort(bc);
		}
	}

	/// <summary>
	/// One row of the list. Width and thickness are the model size times 100, while length stays in
	/// model units. Surface and volume are already totals over count.
	/// </summary>
	public class WoodenListBeam {
		public int position;
		public int count;
		public string name = "";
		public double width;
		public double thickness;
		public double length;
		public double totalLen;
		public double surface;
		public double volume;
	    public WoodenListBeam(string name) {
			this.name = name;
		}
	}
}

namespace TimberExport {

	/// <summary>
	/// Orders beams by name without regard to case, so the row order does not depend on how the
	/// beams were collected.
	/// </summary>
	class BeamNameComparer:IComparer<WoodenListBeam> {
		public int Compare(WoodenListBeam x,WoodenListBeam y) {
			return(string.Compare(x.name, y.name, true));
		}
	}
	class TimberListWriter:Torvolio.CaltaRa.AECReportWriter {
	
		public TimberListWriter(ReportData reportProps, bool oldVersion)
			: base(reportProps, oldVersion) {
		}
	
		#region Methods

		// Export specific data given a certain type of export.
		public override ExportError Write(ExportMode exportMode) {
			TimberListData data = Props as TimberListData;
			if(data == null) {
				return ExportError.Internal;
			}
			// The list is rebuilt before the file check, so the preview also shows current data.
			// GetTimberList returns null when anything throws.
			List<WoodenListStory> timberList = GetTimberList(data);
			if(timberList == null) {
				return ExportError.Internal;
			}
			genericExportList = timberList;
			// Do not open file stream dialog when just updating the preview.
			if(exportMode == ExportMode.Normal && !GetExportFile()) {
				return ExportError.Cancel;
			}
			return base.Write(exportMode);
		}

		//retrieves the collection of timber parts for a given list of roofs
		public List<WoodenListStory> GetTimberList(TimberListData exportData) {
			try {
				List<WoodenListStory> woodenStories = new List<WoodenListStory>();
				// RoofCollection entries are cast straight to BaseRoofShape, so any other object
				// type throws here. The whole list then comes back as null.
				foreach(IBaseObject tempRoof in exportData.RoofCollection) {
					BaseRoofShape roof = (BaseRoofShape)tempRoof;
					//get the TimberList for a single roof
					NcTree roofStructureTree = roof.CreateRoofStructureTree();
					// The roof number comes from IndexOf, so it is 1-based. If the same roof
					// appears twice, both copies get the number of the first match.
					int roofNr = exportData.RoofCollection.IndexOf((IBaseObject)roof) + 1;
					WoodenListPart woodenPart = new WoodenListPart(
						ResourceHelper.GetString("strWoodenPartListRoof") + " " + roofNr.ToString(),
						roof.ParentStory.DialogTitle
					);
					// A roof is listed only when its structure tree produces solids, so a roof
					// with no solids adds no part.
					if(roofStructureTree.CreateSolids(null) != null) {
						StoreSingleTimberList(roof, roofStructureTree, woodenPart);
						AddWoodenPartToList(woodenStories, woodenPart, woodenPart.story);
					}
				}
				// All separate beams go into one shared part, filed under the common storey name.
				// This happens only if at least one beam list is not empty.
				if(exportData.BeamPurlins.Count > 0
					|| exportData.BeamTiePieces.Count > 0
					|| exportData.BeamRafters.Count > 0
					|| exportData.BeamAngleValleys.Count > 0
				) {
					WoodenListPart woodenPart = new WoodenListPart(
						Torvolio.PlugIns.RoofConstruction.Resources.Strings.strMiscellaneousWoodBeams,
						Torvolio.PlugIns.RoofConstruction.Resources.Strings.strCommon
					);
					//create a list of timber beams for a custom beam
					StoreSingleTimberList(woodenPart, exportData);
					AddWoodenPartToList(
						woodenStories, woodenPart,
						Torvolio.PlugIns.RoofConstruction.Resources.Strings.strCommon
					);
				}
				// The sums are added once, after every part is filed. Calling this again would
				// count the beams twice.
				FinalTimberListEvaluation(woodenStories);
				return woodenStories;
			} catch(Exception e) {
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// Merges the four kinds of separate beam into a single part. Within a material, beams that
		/// match by name, length, width and thickness add to one row. An exception stops the rest
		/// of the beams without any sign to the caller beyond the log.
		/// </summary>
		private void StoreSingleTimberList(WoodenListPart woodenPart, TimberListData exportData) {
			try {
				//beam purlins
				if(exportData.BeamPurlins.Count > 0) {
					//collect the material names in which the various beams are stored in
					//store beams with same name/geometry
					int count = 1;
					foreach(BeamPurlin tempObj in exportData.BeamPurlins) {
						WoodenListBeam woodenBeam = new WoodenListBeam(tempObj.DialogTitle);
						// Each beam must carry BaseNcBeamProperties, or First throws and the rest
						// are skipped.
						BaseNcBeamProperties props = tempObj.Properties.OfType<BaseNcBeamProperties>().First();
						// Adds a fixed 1/200 to every length. For example, 4.0 becomes 4.005.
						woodenBeam.length = props.Length+(1/200.0);
						woodenBeam.width = props.Width*100.0;
						woodenBeam.thickness = props.Height*100.0;
						woodenBeam.totalLen = woodenBeam.length;
						// This is the full surface of a box: 2 × (w·h + w·l + h·l). For 0.1 × 0.2
						// × 4.005 it gives 2 × (0.02 + 0.4005 + 0.801) = 2.443.
						woodenBeam.surface = 2*(props.Width*props.Height + props.Width*woodenBeam.length + props.Height*woodenBeam.length);
						woodenBeam.volume = props.Width*props.Height*woodenBeam.length;
						woodenBeam.count = 1;
						woodenBeam.position = count;
						MergeWoodenBeamIntoMaterial(woodenPart.materials, woodenBeam, props.Material.Name);
						count++;
					}
					//sort the list of beams in the various materials 
					woodenPart.SortWooden();
					//go over the all materials to set the beam position/index
					foreach(WoodenListMaterial mat in woodenPart.materials) {
						foreach(WoodenListBeam beam in mat.beams) {
							beam.position = mat.beams.IndexOf(beam) + 1;
						}
					}
				}
				//beam rafters
				if(exportData.BeamRafters.Count > 0) {
					int count = 1;
					//collect the material names in which the various beams are stored in
					//store beams with same name/geometry
					foreach(BeamRafter tempObj in exportData.BeamRafters) {
						WoodenListBeam woodenBeam = new WoodenListBeam(tempObj.DialogTitle);
						BaseNcBeamProperties props = tempObj.Properties.OfType<BaseNcBeamProperties>().First();
						woodenBeam.length = props.Length+(1/200.0);
						woodenBeam.width = props.Width*100.0;
						woodenBeam.thickness = props.Height*100.0;
						woodenBeam.totalLen = woodenBeam.length;
						woodenBeam.surface = 2*(props.Width*props.Height + props.Width*woodenBeam.length + props.Height*woodenBeam.length);
						woodenBeam.volume = props.Width*props.Height*woodenBeam.length;
						woodenBeam.count = 1;
						woodenBeam.position = count;
						MergeWoodenBeamIntoMaterial(woodenPart.materials, woodenBeam, props.Material.Name);
						count++;
					}
					//sort the list of beams in the various materials 
					woodenPart.SortWooden();
					//go over the all materials to set the beam position/index
					foreach(WoodenListMaterial mat in woodenPart.materials) {
						foreach(WoodenListBeam beam in mat.beams) {
							beam.position = mat.beams.IndexOf(beam) + 1;
						}
					}
				}
				//Beam Tie Pieces
				if(exportData.BeamTiePieces.Count > 0) {
					int count = 1;
					//collect the material names in which the various beams are stored in
					//store beams with same name/geometry
					foreach(BeamTiePiece tempObj in exportData.BeamTiePieces) {
						WoodenListBeam woodenBeam = new WoodenListBeam(tempObj.DialogTitle);
						BaseNcBeamProperties props = tempObj.Properties.OfType<BaseNcBeamProperties>().First();
						woodenBeam.length = props.Length+(1/200.0);
						woodenBeam.width = props.Width*100.0;
						woodenBeam.thickness = props.Height*100.0;
						woodenBeam.totalLen = woodenBeam.length;
						woodenBeam.surface = 2*(props.Width*props.Height + props.Width*woodenBeam.length + props.Height*woodenBeam.length);
						woodenBeam.volume = props.Width*props.Height*woodenBeam.length;
						woodenBeam.count = 1;
						woodenBeam.position = count;
						MergeWoodenBeamIntoMaterial(woodenPart.materials, woodenBeam, props.Material.Name);
						count++;
					}
					//sort the list of beams in the various materials 
					woodenPart.SortWooden();
					//go over the all materials to set the beam position/index
					foreach(WoodenListMaterial mat in woodenPart.materials) {
						foreach(WoodenListBeam beam in mat.beams) {
							beam.position = mat.beams.IndexOf(beam) + 1;
						}
					}
				}
				//Beam Valleys
				if(exportData.BeamAngleValleys.Count > 0) {
					int count = 1;
					//collect the material names in which the various beams are stored in
					//store beams with same name/geometry
					foreach(BeamAngleValley tempObj in exportData.BeamAngleValleys) {
						// Uses the first BeamAngleProperties if there is one, otherwise the valley
						// properties cast to it. Valleys that have neither are skipped.
						BeamAngleProperties props = (tempObj.Properties.OfType<BeamAngleProperties>().FirstOrDefault()
							?? tempObj.Properties.OfType<BeamAngleValleyProperties>().FirstOrDefault() as BeamAngleProperties);
						if(props == null) {
							continue;
						}
						//else
						WoodenListBeam woodenBeam = new WoodenListBeam(tempObj.DialogTitle);
						woodenBeam.length = props.Length + (1 / 200.0);
						woodenBeam.width = props.Width * 100.0;
						woodenBeam.thickness = props.Height * 100.0;
						woodenBeam.totalLen = woodenBeam.length;
						woodenBeam.surface = 2 * (props.Width * props.Height + props.Width * woodenBeam.length + props.Height * woodenBeam.length);
						woodenBeam.volume = props.Width * props.Height * woodenBeam.length;
						woodenBeam.count = 1;
						woodenBeam.position = count;
						MergeWoodenBeamIntoMaterial(woodenPart.materials, woodenBeam, props.Material.Name);
						count++;
					}
					//sort the list of beams in the various materials 
					woodenPart.SortWooden();
					//go over the all materials to set the beam position/index
					foreach(WoodenListMaterial mat in woodenPart.materials) {
						foreach(WoodenListBeam beam in mat.beams) {
							beam.position = mat.beams.IndexOf(beam) + 1;
						}
					}
				}
			} catch(Exception e) {
				Logging.Log(this, e.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
		/// Adds up the length, surface and volume of every beam for each material. The values are
		/// added onto the existing sums, which start at zero.
		/// </summary>
		private void FinalTimberListEvaluation(List<WoodenListStory> stories) {
			try {
				//we have to make summs of the values for each story
				foreach(WoodenListStory story in stories) {
					//summ of the beams
					foreach(WoodenListPart part in story.parts) {
						foreach(WoodenListMaterial mat in part.materials) {
							foreach(WoodenListBeam beam in mat.beams) {
								mat.sumLen += beam.totalLen;
								mat.sumSur += beam.surface;
								mat.sumVol += beam.volume;
							}
						}
					}
				}
			} catch(Exception e) {
				Logging.Log(this, e.StackTrace, LoggingType.Error);
			}
		}

		private void StoreSingleTimberList(BaseRoofShape singleRoof, NcTree roofTree, WoodenListPart woodenPart) {
			try {
				// Roof parts are added as they come from TimberList without any merging. Each part
				// already carries its own count.
				TimberPartCollection TimberParts = new TimberList(roofTree).Create();
				if(TimberParts != null) {
					int count = 1;
					foreach(TimberPart timber in TimberParts) {
						WoodenListBeam woodenBeam = new WoodenListBeam(timber.NodeRef.Name);
						//value computations
						double length = timber.Size.x + (1/200.0);
						// Total length is the padded length times the count. For example, 3.005 ×
						// 4 = 12.02.
						double totalLength = length * timber.Cnt;
						woodenBeam.width = (timber.Size.y) * 100.0; //b
						woodenBeam.thickness = (timber.Size.z) * 100.0;
						woodenBeam.length = length;
						woodenBeam.totalLen = totalLength;
						// Uses the surface value from the timber part here, not the box formula
						// used for separate beams.
						woodenBeam.surface = timber.SurfaceValue * timber.Cnt;
						// The volume uses the unscaled model size, so it matches the units of
						// totalLen.
						woodenBeam.volume = timber.Size.y * timber.Size.z * totalLength;
						woodenBeam.count = timber.Cnt;
						woodenBeam.position = count;
						AddWoodenBeamToMaterial(woodenPart.materials, woodenBeam, timber.MatID);
						count++;
					}
					//sort the list of beams in the various materials 
					woodenPart.SortWooden();
					//go over the all materials to set the beam position/index
					foreach(WoodenListMaterial mat in woodenPart.materials) {
						foreach(WoodenListBeam beam in mat.beams) {
							beam.position = mat.beams.IndexOf(beam) + 1;
						}
					}
				}
			} catch(Exception e) {
				Logging.Log(this, e.StackTrace, LoggingType.Error);
			}
		}

		/// <summary>
		/// Adds the part to the first storey whose name matches without regard to case. If none
		/// matches, a new storey is appended, which keeps the storeys in first-seen order.
		/// </summary>
		private void AddWoodenPartToList(List<WoodenListStory> woodenStories, WoodenListPart woodenPart, string story) {
			foreach(WoodenListStory woodenStory in woodenStories) {
				if(String.Compare(woodenStory.name, story, true) == 0) {
					woodenStory.parts.Add(woodenPart);
					return;
				}
			}
			{
				//no story with the same name
				WoodenListStory woodenStory = new WoodenListStory(story);
				woodenStory.parts.Add(woodenPart);
				woodenStories.Add(woodenStory);
			}
		}

		/// <summary>
		/// Adds the beam to a material matched by name without regard to case. If none matches, it
		/// creates the material. Duplicate beams are not merged.
		/// </summary>
		private void AddWoodenBeamToMaterial(List<WoodenListMaterial> woodenMaterials, WoodenListBeam woodenBeam, string matName) {
			//for all materials in our current wooden part
			foreach(WoodenListMaterial woodenMat in woodenMaterials) {
				if(String.Compare(woodenMat.name, matName, true) == 0) {
					//found the material
					woodenMat.beams.Add(woodenBeam);
					return;
				}
			}
			//else if no material with the same name exists - create one
			{
				WoodenListMaterial newWoodenMat = new WoodenListMaterial(matName);
				newWoodenMat.beams.Add(woodenBeam);
				woodenMaterials.Add(newWoodenMat);
			}
		}

		/// <summary>
		/// Looks for the material first. A new material takes the beam as is, with count 1.
		/// </summary>
		private void MergeWoodenBeamIntoMaterial(List<WoodenListMaterial> woodenMaterials, WoodenListBeam woodenBeam, string matName) {
			WoodenListMaterial woodenMat = woodenMaterials.FirstOrDefault(n => String.Compare(n.name, matName, true) == 0);
			if(woodenMat == null) {
				WoodenListMaterial tempWoodenMat = new WoodenListMaterial(matName);
				tempWoodenMat.beams.Add(woodenBeam);
				woodenMaterials.Add(tempWoodenMat);
				return;
			}
			//else if a material with the same name exists
			bool found = false;
			foreach(WoodenListBeam tempBeam in woodenMat.beams) {
				// Two beams are the same when their names match without regard to case and length,
				// width and thickness all differ by less than 1e-5. Width and thickness are
				// compared in the ×100 scale.
				if((String.Compare(tempBeam.name, woodenBeam.name, true) == 0) &&
					(Math.Abs(tempBeam.length - woodenBeam.length) < 0.00001) &&
					(Math.Abs(tempBeam.width - woodenBeam.width) < 0.00001) &&
					(Math.Abs(tempBeam.thickness - woodenBeam.thickness) < 0.00001)
				) {
					//we have a beam with the same identifieres
					//increment the number and summation values of this beam
					tempBeam.count++;
					tempBeam.totalLen += woodenBeam.length;
					// Divides width and thickness by 100 to undo the ×100 scaling, so the added
					// surface and volume use the same formula and units as the first beam.
					tempBeam.surface += (2 * (((woodenBeam.width / 100) * (woodenBeam.thickness / 100)) + ((woodenBeam.width / 100) * woodenBeam.length) + ((woodenBeam.thickness / 100) * woodenBeam.length)));
					tempBeam.volume += (woodenBeam.width / 100) * (woodenBeam.thickness / 100) * woodenBeam.length;
					found = true;
				}
			}
			// If none of the existing rows match, the beam starts a new row with count 1.
			if(!found) {
				woodenMat.beams.Add(woodenBeam);
			}
		} 
		#endregion
	}
}
