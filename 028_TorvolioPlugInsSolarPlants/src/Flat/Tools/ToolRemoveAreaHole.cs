/*
 * Removes an inner contour, a hole, from a solar area when the user clicks it in a 2D view. On
 * creation the tool copies every hole of every solar area on the document's foils into lists keyed
 * by the area's Guid. CurrentPoly holds the chosen hole, and a per-view cache records what each
 * view shows for it. TransferPoint maps the chosen polygon back to its area and contour index and
 * deletes that contour inside an update bracket.
 */
using System;
using System.Collections.Generic;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Flat.Cursors;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.Flat.Tools
{
    public class ToolRemoveAreaHole : ToolOnePoint, IChooseAreaHoleTool
    {
        /// <summary>
        /// Contour 0 of an area is its outer boundary, so each list holds contours 1 onward. Areas
        /// without holes get no entry, and the lists are built once when the tool is created.
        /// </summary>
        private Dictionary<Guid, Poly3List> areaHoles;
        private Poly3 currentPoly;
        private readonly IDictionary<IViewMapGeo, Poly3> viewMapPolys = new Dictionary<IViewMapGeo, Poly3>();
        
        public ToolRemoveAreaHole(Document doc, BFoil foil) : base(doc, foil, null, null, ExclusiveMode.DoNotKillFormerTool)
        {
            restrictToWorkingPlane = false;
            initializeAreaHoles();
            currentPoly = null;
            ToolConstraintStack.Push(new ToolConstraintAreaHole());
            cursor = new CursorChooseAreaHole(this);
        }

        internal Poly3 CurrentPoly
        {
            get => currentPoly;
            // Assigning a different polygon empties the per-view cache, so each view is filled
            // again through ModifyCursorOnReplace.
            set
            {
                if (currentPoly == value)
                    return;

                currentPoly = value;
                viewMapPolys.Clear();
            }
        }

        internal Dictionary<Guid, Poly3List> AreaHoles => areaHoles;

        public IDictionary<IViewMapGeo, Poly3> ViewMapPolys => viewMapPolys;

        /// <summary>
        /// A view's cache entry is computed only once per chosen polygon. The entry is the polygon
        /// for a 2D view and null otherwise.
        /// </summary>
        public override void ModifyCursorOnReplace(IViewMapGeo viewMap)
        {
            if (!viewMapPolys.ContainsKey(viewMap)) 
                cursorModifyViewMapPolys(viewMap);
        }

        public override void SetStatusbarText()
        {
            Application.StatusbarText = Strings.strStatusToolChoosePoly2D;
        }

        protected override Result TransferPoint(Vector3 point)
        {
            base.TransferPoint(point);

            if (!(currentViewMap is ViewMap2D) || currentPoly == null)
                return Result.Idle;

            // Guid.Empty marks that no owning area was found, and the method then ends with Idle.
            var key = Guid.Empty;
            foreach (var entry in areaHoles)
                if (entry.Value.IndexOf(currentPoly) >= 0)
                {
                    key = entry.Key;
                    break;
                }

            BaseSolarArea area = null;
            if (key != Guid.Empty)
                area = document.FindBaseObjectByGuid(key) as BaseSolarArea;

            if (area == null)
                return Result.Idle;

            var contourIndex = -1;
            // Starts at 1 to skip the outer boundary. The hole is matched by comparing points,
            // since the lists hold copies of the contours.
            for (var n = 1; n < area.Props.Contour.ContourCount; n++)
                if (area.Props.Contour[n].AllPointsEqual(currentPoly, true))
                {
                    contourIndex = n;
                    break;
                }

            if (contourIndex < 0)
                return Result.Idle;

            // The flag from InitializeUpdate is passed back to FinalizeUpdate, which runs even if
            // the removal or rebuild throws.
            var wasInitialized = area.InitializeUpdate();
            try
            {
                area.Props.Contour.Contours.RemoveAt(contourIndex);
                area.Rebuild(true);

                return Result.DataReceived;
            }
            finally
            {
                area.FinalizeUpdate(wasInitialized);
            }
        }

        private void initializeAreaHoles()
        {
            if (areaHoles == null)
                areaHoles = new Dictionary<Guid, Poly3List>();
            else
                areaHoles.Clear();

            if (document == null)
                return;

            foreach (var areaFoil in document.DocumentGroup.BaseObjectList)
                if (areaFoil is BFoil areaFoilSpec)
                    foreach (var obj in areaFoilSpec.BaseObjectList)
                        if (obj is BaseSolarArea area && area.Props.Contour.ContourCount > 1)
                        {
                            var holeList = new Poly3List(area.Props.Contour.ContourCount - 1);
                            for (var n = 1; n < area.Props.Contour.ContourCount; n++) 
                                holeList.Add(new Poly3(area.Props.Contour[n]));
                            areaHoles.Add(area.ObjectGuid, holeList);
                        }
        }

        private void cursorModifyViewMapPolys(IViewMapGeo viewMap)
        {
            var viewMap2D = viewMap as ViewMap2D;
            var viewMan2D = viewMap.ViewMan as ViewMan2D;
            var hasView = viewMap2D != null && viewMan2D != null;

            if (currentPoly != null && hasView)
            {
                viewMapPolys.Add(viewMap, currentPoly);
                return;
            }

            viewMapPolys.Add(viewMap, null);
        }
    }
}
