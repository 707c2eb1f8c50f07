/*
 * Holds two plain data holders: one groups a roof section with its crease and surface, plus solids
 * and holes left for callers to fill, and one wraps a list of roof styles.
 */
using System.Collections.Generic;
using Torvolio.CyMath.Collections;
using Torvolio.CySolid.Collections;
using Torvolio.CyRoof;

namespace FenviVan.MelvaTix.RoofSupport {
   class RoofSectionContext {
      public CyRoofSection section;

      public CyRoofSurface surface;
      public CyRoofCreaseBase crease;
      public SolidCollList diffSolids;
      public Poly3List holes;

      /// <summary>
      /// diffSolids and holes are not set here and start as null.
      /// </summary>
      public RoofSectionContext(CyRoofSection sec, CyRoofCreaseBase cr, CyRoofSurface sur) {
         section = sec;
         crease = cr;
         surface = sur;
      }
   }
   class RoofStyleList {
      internal List<CyRoofStyle> styles;

      public RoofStyleList(List<CyRoofStyle> list) {
         // Stores the caller's list itself, so later changes to it show here.
         styles = list;
      }
   }
}
