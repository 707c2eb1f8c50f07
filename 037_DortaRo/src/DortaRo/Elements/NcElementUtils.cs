/*
 * Subtracts the solids of other elements, found by guid in the element's document, from an
 * element's own solids. Elements that do not implement INcElement are left untouched.
 */
using System;
using System.Linq;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CySolid;
using Torvolio.CyMath;

namespace DortaRo.Elements
{
    public class NcElementUtils
    {
        internal static void SubtractDiffElements(AECElement element)
        {
            INcElement nc = element as INcElement;
            if (nc == null)
                return;

            if (nc.DiffElementGuids.Count > 0)
            {
                foreach (Guid guid in nc.DiffElementGuids)
                {
                    AECElement aecEle = element.Document.FindBaseObjectByGuid(guid) as AECElement;
                    if (aecEle == null)
                        continue;

                    // A referenced element without solids gets its geometry built here. If it
                    // still has none afterwards, it is skipped.
                    if (aecEle.Solids.Count < 1)
                        aecEle.ConstructSolidGeometry();

                    if (aecEle.Solids.Count >= 1)
                    {
                        // Only the first solid of the referenced element is used, and each own
                        // solid receives its own clone of it.
                        foreach (Solid solid in element.Solids)
                            solid.Difference(aecEle.Solids[0].Clone() as Solid);
                    }
                }
            }
        }
    }
}
