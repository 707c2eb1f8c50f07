/*
 * Turns roofs and loose timbers into a list of stories, parts, materials and beams with position
 * numbers. GetWoodenPartList builds one NcTree per roof and one per rest material, and builds
 * solids for each. CreateWoodList then turns the timber parts into beams grouped by material,
 * sorts them by name and numbers them. Each part is filed under a story matched by name without
 * regard to case, and material totals are summed last. The numbers are also added to the elements
 * as a "TLIST_POS" attribute, so building the list changes the elements.
 */
using System;
using System.Collections.Generic;
using System.Collections;

using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Export;
using Torvolio.PrilaZo;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.PartsList;

using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.IxreTia;
using Torvolio.CyCore;

namespace FenviVan.MelvaTix.IxreTia
{
    /// <summary>
    /// manages all the wood that is in roofs or rests and creates a list 
    /// </summary>
    public class WoodenPartListInfo
    {
        /// <summary>
        /// Node type given to panel elements when withPanels is set.
        /// </summary>
        private const int PanelElementType = 10001;

        private bool withPanels = false;
        private BaseObjectCollList roofCollection = new BaseObjectCollList();
        private BaseObjectCollList restCollection = new BaseObjectCollList();

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="withPanels">if set to true the nc solids will be panels</param>
        /// <param name="roofColl">roofs whose timbers are listed</param>
        /// <param name="restColl">timbers outside of roofs</param>
        public WoodenPartListInfo(bool withPanels, BaseObjectCollList roofColl, BaseObjectCollList restColl)
        {
            this.roofCollection = roofColl;
            this.restCollection = restColl;
            this.withPanels = withPanels;
        }

        /// <summary>
		/// Retrieves the parts list
		/// </summary>
        public List<WoodenListStory> GetWoodenPartList(List<AECNcNodeElement> selectedTimbers)
        {
            // Any exception, including a failed cast when a collection holds an unexpected type,
            // is logged and makes the whole result null.
            try
            {
                ArrayList helper = new ArrayList();
                List<WoodenListStory> stories = new List<WoodenListStory>();
                List<WoodenListPart> roofParts = new List<WoodenListPart>();
                
                foreach (IBaseObject obj in roofCollection)
                {                    
                    BaseRoofShape roof = (BaseRoofShape)obj;                    
                    NcTree roofTree = CreateTreeRestsAndRoof(roof, selectedTimbers);

                    // The label number is the roof's 1-based index in the collection; for example,
                    // the third roof gets " 3" after the resource text.
                    int num = roofCollection.IndexOf(roof) + 1;
                    WoodenListPart part = new WoodenListPart(ResourceHelper.GetString("strWoodenPartListRoof") + " " + num.ToString(), roof.ParentStory.DialogTitle);
                    // A roof whose tree yields no solids is left out, and no story is created for
                    // it.
                    if (roofTree.CreateSolids(null) != null)
                    {
                        CreateWoodList(roofTree, part);
                        PutIntoStories(stories, part, part.story);                        
                    }
                }

                // Distinct rest materials, keyed by Tag.ToString(), in the order they first
                // appear; each one becomes its own tree and part.
                ArrayList materials = new ArrayList();
                foreach (IBaseObject obj in restCollection)
                {
                    AECNcNodeElement restElem = (AECNcNodeElement)obj;                    
                    if (materials.IndexOf(restElem.Tag.ToString()) < 0)
                        materials.Add(restElem.Tag.ToString());
                }

                foreach (string material in materials)
                {
                    NcTree restTree = new NcTree();
                    foreach (IBaseObject obj in restCollection)
                    {
                        AECNcNodeElement restElem = (AECNcNodeElement)obj;
                        if (restElem.Tag.ToString() == material)
                            CreateTreeRestsAndRoof(restTree, restElem, selectedTimbers);
                    }

                    // A tree that received no nodes is dropped; this happens when all its elements
                    // sit inside roofs or dormers or none were selected.
                    if (restTree.Root.Clients.Count < 1)
                        restTree = null;

                    if (restTree != null)
                    {
                        string name = ResourceHelper.GetString("strWoodenPartListRest");
                        restTree.Root.Name = name;
                        WoodenListPart restPart = new WoodenListPart(name, material);
                        if (restTree.CreateSolids(null) != null)
                        {
                            CreateWoodList(restTree, restPart);
                            // Rest parts are filed under a story named after the material key. A
                            // key that matches a roof's story title, ignoring case, therefore
                            // shares that story with the roof parts.
                            PutIntoStories(stories, restPart, material);
                        }
                    }
                }

                CalculateWoodenTotals(stories);
                return stories;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.ToString(), LoggingType.Error);
                return null;
            }
        }

        /// <summary>
        /// Adds each beam's totalLen, surface and volume onto its material's sums, which are added
        /// to and never reset. An error is only logged and can leave the sums partly added.
        /// </summary>
        private void CalculateWoodenTotals(List<WoodenListStory> stories)
        {
            try
            {
                foreach (WoodenListStory story in stories)
                {
                    foreach (WoodenListPart part in story.parts)
                    {
                        foreach (WoodenListMaterial mat in part.materials)
                        {
                            foreach (WoodenListBeam beam in mat.beams)
                            {
                                mat.sumLen += beam.totalLen;
                                mat.sumSur += beam.surface;
                                mat.sumVol += beam.volume;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        private void CreateWoodList(NcTree tree, WoodenListPart part)
        {
            try
            {
                // Asks event listeners for the current position number. Only an Int32 reply is
                // used, and anything else starts numbering at 1. Every call starts from this
                // value, so numbering is not carried over from the previous part in this class.
                AECEventArgs args = new AECEventArgs(null, eAECEventArgsDescription.eGetCurrentPositionNumber);
                AECEvents.FireOnSelectChangeBaseObject(this, args);

                int startPositionNumber = 1;
                if (args.returnedData != null && args.returnedData.GetType() == typeof(Int32))
                {
                    startPositionNumber = (int)args.returnedData;
                }

                TimberPartCollection parts = (new TimberList(tree)).Create();

                if (parts != null)
                {
                    int actPosNumber = startPositionNumber;

                    foreach (TimberPart part2 in parts)
                    {
                        WoodenListBeam beam = new WoodenListBeam(part2.NodeRef.Name);
                        beam.part = part2;
                        // 0.005 is added to every length before the totals are worked out; for
                        // example, Size.x 3.0 with Cnt 4 gives length 3.005 and totalLen 12.02.
                        double length = part2.Size.x + 0.005;
                        double totalLen = length * part2.Cnt;

                        // Width and thickness are scaled by 100, while volume uses the unscaled
                        // sizes. For example, y 0.08, z 0.2 and totalLen 12.02 give width 8,
                        // thickness 20 and a volume of about 0.192.
                        beam.width = part2.Size.y * 100;
                        beam.thickness = part2.Size.z * 100;
                        beam.length = length;
                        beam.totalLen = totalLen;
                        beam.surface = part2.SurfaceValue * part2.Cnt;
                        beam.volume = part2.Size.y * part2.Size.z * totalLen;
                        beam.count = part2.Cnt;
                        beam.position = actPosNumber;
                        part2.PosNumber = actPosNumber;

                        //Bemerkung
                        string comment = "";
                        bool attributeFound = false;
                        part2.NodeRef.Attributes.GetValue("WoodListComment", ref comment, ref attributeFound);
                        if(attributeFound) beam.comment = comment;

                        //put it in the right list
                        string material = "";
                        // A part with no "Material" attribute is not added to any material. It is
                        // left out of the list, even though it used up a number in this first
                        // pass.
                        if(part2.NodeRef.Attributes.GetValue("Material", ref material))
                            PutIntoMaterial(part.materials, beam, material);

                        actPosNumber++;
                    }

                    // Sorting by name inside each material makes the first numbers provisional;
                    // they are reassigned below.
                    part.SortWooden();

                    //now write the new calculated pos. number into the nc objects
                    int currentPositioNumber = startPositionNumber;
                    foreach (WoodenListMaterial mat in part.materials)
                    {
                        foreach (WoodenListBeam beam in mat.beams)
                        {
                            beam.position = currentPositioNumber;
                            beam.part.PosNumber = currentPositioNumber;
                            foreach (NcNode node in beam.part.NodeRefList)
                            {
                                // CreateNode set node.Tag to the element; a node without such a
                                // tag gets no TLIST_POS attribute.
                                AECNcNodeElement elem = node.Tag as AECNcNodeElement;                                
                                if (elem != null)
                                {
                                    elem.Bough.Attributes.Add(new NcAttribute("TLIST_POS", beam.position.ToString(), false));
                                }
                            }
                            currentPositioNumber++;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors are only logged; the part keeps whatever beams and numbers were set
                // before the failure.
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Matches the story name without regard to case. If none matches, a new story is appended
        /// at the end, so stories keep the order in which they were first seen.
        /// </summary>
        private void PutIntoStories(List<WoodenListStory> stories, WoodenListPart part, string story)
        {
            foreach (WoodenListStory s in stories)
            {
                if (String.Compare(s.name, story, true) == 0)
                {
                    s.parts.Add(part);                    
                    return;
                }
            }

            WoodenListStory newLS = new WoodenListStory(story);
            newLS.parts.Add(part);
            stories.Add(newLS);
        }

        /// <summary>
        /// Works like PutIntoStories but is keyed by the material name, which arrives in the
        /// parameter named story.
        /// </summary>
        private void PutIntoMaterial(List<WoodenListMaterial> materials, WoodenListBeam beam, string story)
        {
            foreach (WoodenListMaterial m in materials)
            {
                if (String.Compare(m.name, story, true) == 0)
                {
                    m.beams.Add(beam);
                    return;
                }
            }

            WoodenListMaterial newLS = new WoodenListMaterial(story);
            newLS.beams.Add(beam);
            materials.Add(newLS);
        }

        /// <summary>
        /// Collects every descendant AECNcNodeElement of the roof. A null selectedTimbers means all
        /// elements are taken, and an empty list means none are.
        /// </summary>
        private NcTree CreateTreeRestsAndRoof(BaseRoofShape roof, List<AECNcNodeElement> selectedTimbers)
        {
            NcTree roofTree = new NcTree();

            foreach (IBaseObject obj in roof.FindChildren(null, true))
            {
                AECNcNodeElement element = obj as AECNcNodeElement;
                if (element != null)
                {
                    if (selectedTimbers == null || selectedTimbers.IndexOf(element) >= 0)
                    {
                        CreateNode(roofTree, element);
                    }
                }
            }

            return roofTree;
        }

        private void CreateTreeRestsAndRoof(NcTree restTree, AECNcNodeElement restElem, List<AECNcNodeElement> selectedTimbers)
        {
            // Elements whose roof or dormer parent is an AECRoofElement belong to the roof lists
            // and are skipped here.
            if (restElem.FindParent(typeof(BaseRoofShape)) is Torvolio.CaltaRa.Elements.Roof.AECRoofElement)
                return;

            if (restElem.FindParent(typeof(BaseDormerShape)) is Torvolio.CaltaRa.Elements.Roof.AECRoofElement)
                return;            

            if (selectedTimbers == null || selectedTimbers.IndexOf(restElem) >= 0)
            {
                CreateNode(restTree, restElem);
            }
        }

        /// <summary>
        /// The Tag links the node back to its element so that CreateWoodList can write the position
        /// number onto it.
        /// </summary>
        private NcNode CreateNode(NcTree Tree, AECNcNodeElement elem)
        {
            NcNode node = Tree.Root.InsertBough(elem.Bough);
            node.Attributes.SetValue("Material", elem.Material.Name, true);
            if (withPanels && elem.IsPanel)
            {
                node.Typ = PanelElementType;
            }
            node.Tag = elem;
            return node;
        }
    }
}
