/*
 * Typed list of section pairs built on CollectionBase, with an Add overload that builds an
 * ExtendedSectionPair from two sections and a lookup for a pair touching given sections.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyVisu;
using Torvolio.CyGUI;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyNcStruct;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyRoof;
using FenviVan.MelvaTix.IxreTia.SectionPair;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.IxreTia;

namespace ab
{
    internal class SectionPairCollection : System.Collections.CollectionBase
    {
        public int Add(SectionPair p)
        {
            return List.Add(p);
        }
        public int Add(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection s1, FenviVan.MelvaTix.Elements.Roof.BaseRoofSection s2)
        {
            // Equal sections give -1 instead of an index, and nothing is added.
            if (s1.Equals(s2))
                return -1;
            return List.Add(new ExtendedSectionPair(s1, s2));
        }
        public SectionPair IsExistObjWithSameSection(FenviVan.MelvaTix.Elements.Roof.BaseRoofSection s1, FenviVan.MelvaTix.Elements.Roof.BaseRoofSection s2)
        {
            foreach (var j in List)
            {
                SectionPair p = j as SectionPair;
                // Returns the first pair sharing either section with either argument, not a pair
                // matching both; mSec2 may be null, but mSec1 must be set on every stored pair.
                if (p.mSec1.Equals(s1) || p.mSec1.Equals(s2))
                    return p;
                if (p.mSec2 != null)
                {
                    if (p.mSec2.Equals(s1) || p.mSec2.Equals(s2))
                        return p;
                }
            }
            return null;
        }
        public SectionPair this[int i]
        {
            get
            {
                return (SectionPair)List[i];
            }
            set
            {
                List[i] = value;
            }
        }
    }
}
