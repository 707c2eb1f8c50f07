/*
 * Keeps a roof's section and crease settings in step with the purlin beams placed in it, and asks
 * the roof through AEC events about timber detail restrictions. Each purlin is identified by its
 * "Purlin" type attribute and its "TempIndex" attribute, and FindPurlins uses both to find the
 * beams that share a slot. The insert handler uses up the matching setting: it clears a ridge
 * flag, takes a crease template into the beam's Tag, or zeroes an inferior size. The delete
 * handler gives the setting back when a purlin goes away.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof;

namespace FenviVan.MelvaTix.Elements.Common
{
    public class RoofUtils
    {
        /// <summary>
        /// Collects the purlins among children whose "Purlin" attribute matches typeOfPurlin,
        /// ignoring case, and whose "TempIndex" attribute is present and equals purlinIndex. Each
        /// child is cast to BeamPurlin, so any other child type throws, and the catch then returns
        /// null in place of a list.
        /// </summary>
        static List<BeamPurlin> FindPurlins(string typeOfPurlin, int purlinIndex, BaseObjectCollList children)
        {
            try
            {
                List<BeamPurlin> lstPurlins = new List<BeamPurlin>();
                // Reused for each child; GetValue fills it only when the attribute exists.
                int tIndex = -1;
                foreach (var child in children)
                {
                    BeamPurlin purlin = (BeamPurlin)child;
                    NcAttribute tAttr = purlin.Bough.Attributes.Find("Purlin");
                    if (tAttr != null && string.Compare(typeOfPurlin, tAttr.mVal, true) == 0 &&
                         purlin.Bough.Attributes.GetValue("TempIndex", ref tIndex) && tIndex == purlinIndex)
                        lstPurlins.Add(purlin);
                }
                return lstPurlins;
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }

        /// <summary>
        /// Returns true if roof was created with the carpentry plug-in.
        /// </summary>
        /// <param name="roof">Roof to test.</param>
        /// <returns>True if was created with the carpentry plug-in.</returns>
        public static bool TestExistCarpentryPlugin(BaseRoofShape roof)
        {
            if (roof != null)
            {
                // A null sender with the timber-details description; whatever handles the event
                // puts its answer in returnedData.
                AECEventArgs args = new AECEventArgs(null, eAECEventArgsDescription.eGetTimberDetailsRestrict);
                AECEvents.FireOnInsertBaseObject(roof, args);
                // Any bool answer, true or false, counts as carpentry being present; a null answer
                // or one of another type gives false.
                if (args.returnedData is bool)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Returns true if is allowed to ask for timber details restrictions.
        /// </summary>
        /// <param name="roof">Roof Shape relatad to this timber item.</param>
        /// <returns>True if it needs.</returns>
        public static bool AskTimberDetailsRestrict (BaseRoofShape roof)
        {
            if (roof != null)
            {
                // Same query as TestExistCarpentryPlugin, but here the value of the answer
                // matters.
                AECEventArgs args = new AECEventArgs(null, eAECEventArgsDescription.eGetTimberDetailsRestrict);
	            AECEvents.FireOnInsertBaseObject (roof, args);
	            // True only when the answer is the bool false; a null answer gives false, and a
	            // non-null answer that is not a bool fails the cast.
	            return (args.returnedData != null && (bool)args.returnedData == false);
            }
	        return false;
        }

        /// <summary>
        /// Undoes what the insert handler consumed when a purlin inside a roof crease is deleted.
        /// It returns early if the purlin has no "Purlin" attribute, and does nothing for purlins
        /// outside a crease.
        /// </summary>
        static void MyOndeleteAECBasicElement(AECElement element)
        {
            try
            {
                BeamPurlin purlin = element as BeamPurlin;
                if (purlin != null)
                {
                    BaseRoofCrease crease = purlin.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
                    if (crease != null)
                    {
                        string val = "";
                        if (!purlin.Bough.Attributes.GetValue("Purlin", ref val))
                            return;

                        // Stays -1 when the attribute is missing, so no sibling can match it in
                        // FindPurlins.
                        int tIndex = -1;
                        purlin.Bough.Attributes.GetValue("TempIndex", ref tIndex);

                        RoofSection rSect = null;
                        BaseRoofSection section = crease.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
                        if (section != null)
                            rSect = section.SectionProperties.Data;

                        // This comparison is exact, while FindPurlins ignores case, so a
                        // differently cased type value restores nothing here.
                        switch (val)
                        {
                            case "TypRidgePurlin":
                                // Marks the section's ridge purlin to be created again.
                                if (rSect != null)
                                    rSect.RidgePurlin.ToCreate = true;
                                break;
                            case "TypPurlin":
                                // The template was stored in Tag by the insert handler; a purlin
                                // without one restores nothing.
                                TemplatePurlin existTPurlin = purlin.Tag as TemplatePurlin;
                                if (existTPurlin != null)
                                {
                                    BaseObjectCollList children = crease.FindChildren(typeof(BeamPurlin), false);
                                    // For example, deleting the purlin at TempIndex 2 while the
                                    // crease still holds another TypPurlin at index 2 gives a
                                    // count of 1, so no template is added back.
                                    if (FindPurlins(val, tIndex, children).Count < 1)
                                    {
                                        // The copy is appended at the end of the crease list, not
                                        // reinserted at tIndex.
                                        TemplatePurlin add = new TemplatePurlin();
                                        add.CopyValuesFrom(existTPurlin);
                                        crease.CreaseProperties.Data.Purlins.Add(add);
                                    }
                                }
                                break;
                            case "TypInfPurlin":
                                // Hands the deleted beam's width back to the section's inferior
                                // purlin size.
                                if (rSect != null)
                                    rSect.InferiorPurlin.Size.x = purlin.BeamProperties.Width;
                                break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
            }
        }

        /// <summary>
        /// Runs when a purlin is inserted under a roof crease and claims the matching setting so
        /// that it is not built twice. A missing "Purlin" attribute leaves the type empty.
        /// </summary>
        static void MyOninsertAECBasicElement(AECElement element)
        {
            try
            {
                BeamPurlin purlin = element as BeamPurlin;
                if (purlin != null)
                {
                    BaseRoofCrease crease = purlin.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
                    if (crease != null)
                    {
                        BaseObjectCollList children = crease.FindChildren(typeof(BeamPurlin), false);
                        string val = "";
                        NcAttribute ncAttrib = purlin.Bough.Attributes.Find("Purlin");
                        if (ncAttrib != null)
                            val = ncAttrib.mVal;
                        // Defaults to 0, but FindPurlins only matches beams that carry TempIndex.
                        int tIndex = 0;
                        purlin.Bough.Attributes.GetValue("TempIndex", ref tIndex);
                        List<BeamPurlin> lstPurlins = FindPurlins(val, tIndex, children);
                        // Exactly one match means this purlin alone holds the slot; with no match
                        // nothing changes.
                        if (lstPurlins.Count == 1)
                        {
                            RoofSection section = null;
                            BaseRoofSection sectionRoof = crease.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
                            if (sectionRoof != null)
                                section = sectionRoof.SectionProperties.Data;

                            NcAttribute nAttr = purlin.Bough.Attributes.Find("Purlin");
                            if (nAttr != null)
                            {
                                switch (nAttr.mVal)
                                {
                                    case "TypRidgePurlin":
                                        if (section != null)
                                            section.RidgePurlin.ToCreate = false;
                                        break;
                                    case "TypPurlin":
                                        // Only the pass where i equals tIndex acts, so a TempIndex
                                        // outside 0 to Count-1 removes no template and sets no
                                        // Tag.
                                        for (int i = 0; i < crease.CreaseProperties.Data.Purlins.Count; i++)
                                        {
                                            if (i == tIndex)
                                            {
                                                // Keeps the template on the beam so the delete
                                                // handler can restore it.
                                                purlin.Tag = crease.CreaseProperties.Data.Purlins[tIndex];
                                                // Removing shifts later templates down by one, so
                                                // index 4 becomes 3; the stored TempIndex values
                                                // of the other purlins above it follow them.
                                                crease.CreaseProperties.Data.Purlins.RemoveAt(tIndex);
                                                foreach (BeamPurlin other in children)
                                                {
                                                    string oVal = "";
                                                    int oIndex = -1;
                                                    if (other != purlin && other.Bough.Attributes.GetValue("Purlin", ref oVal) && oVal == "TypPurlin"
                                                        && other.Bough.Attributes.GetValue("TempIndex", ref oIndex) && oIndex > tIndex)
                                                        other.Bough.Attributes.Set(new NcAttribute("TempIndex", (oIndex - 1).ToString(), false));
                                                }
                                                // The loop goes on over the shortened list, but i
                                                // never equals tIndex again, so only one template is
                                                // removed.
                                                continue;
                                            }
                                        }
                                        break;
                                    case "TypInfPurlin":
                                        if (section != null)
                                            section.InferiorPurlin.Size.x = 0;
                                        break;
                                }
                            }
                        }
                        else if (lstPurlins.Count > 1)
                        {
                            // Several beams share one type and index, so none takes the slot; each
                            // is flagged as geometrically manual instead.
                            foreach (var p in lstPurlins)
                                p.SetManuel(ComponentManuelFlags.geometrical);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
            }
        }
    }
}
