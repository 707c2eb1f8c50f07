/*
 * Names the events DortaRo can report: nothing, or finishedCutNcElements.
 */
using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.AECPlus.Elements.Common;

namespace DortaRo {
    public enum DortaRoEventDescription
    {
        nothing,
        finishedCutNcElements,
    }

}
