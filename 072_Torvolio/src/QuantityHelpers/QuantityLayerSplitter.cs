/*
 * Cuts a flat row of feature strings into fixed-size groups, one per layer or face, and wraps each
 * group in a typed information object for a sheet. Each method scans for its own marker entry,
 * collects that entry plus the following ones until its group size is reached, adds the result to
 * the caller's list, then waits for the next marker. A row holding exactly eight entries yields
 * nothing in any of the methods.
 */
using Torvolio.PlugIns.QuantitySurvey;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using System.Collections.Generic;
using System.Linq;
using ResourceHelper = Torvolio.PlugIns.QuantitySurvey.ResourceHelper;

namespace QuantityHelpers
{

    /// <summary>
    /// base information informs sheet
    /// </summary>
    internal static class QuantityLayerSplitter
    {
        #region baseInformation

        /// <summary>
        /// inform sheet wall/layer
        /// </summary>
        /// <param name="baseInfWallLayer"></param>
        /// <param name="detInf"></param>
        internal static void SplitWallLayers(List<BaseInformationWallLayer> baseInfWallLayer, AnyBaseInformation detInf)
        {
            // A wall row from WallQuantityElement holds eight base entries followed by the layer
            // entries, so exactly eight means there are no layers to split.
            if (detInf.FeatureList.Count == 8)
                return;

            var isWallLayerInfo = false;
            AnyBaseInformation workAny = new AnyBaseInformation();
            foreach (var each in detInf.FeatureList)
            {
                // A marker met while a group is still open is simply collected as a member of that
                // group, not treated as a new start.
                if (each.Equals("wallLayer"))
                {
                    isWallLayerInfo = true;
                }
                if (isWallLayerInfo == true)
                {
                    workAny.FeatureList.Add(each);
                    // AppendLayerInfo writes eight entries per layer: the marker, layer name,
                    // material, length, height, thickness, area and volume. When the eighth
                    // arrives the group is emitted; an unfinished group at the end of the row is
                    // dropped.
                    if (workAny.FeatureList.Count == 8)
                    {
                        BaseInformationWallLayer bninfo = new BaseInformationWallLayer(workAny);
                        baseInfWallLayer.Add(bninfo);
                        workAny.FeatureList.Clear();
                        isWallLayerInfo = false;
                    }
                }
            }
        }

        /// <summary>
        /// inform sheet room/floor
        /// </summary>
        /// <param name="baseInfRoomFloorLayer"></param>
        /// <param name="detInf"></param>
        internal static void SplitFloorLayers(List<BaseInformationRoomFloorLayer> baseInfRoomFloorLayer, AnyBaseInformation detInf)
        {
            // As in the wall splitter, a row of exactly eight entries returns before any scanning.
            if (detInf.FeatureList.Count == 8)
                return;

            var isFloorInfo = false;
            AnyBaseInformation workAny = new AnyBaseInformation();
            foreach (var each in detInf.FeatureList)
            {
                if (each.Equals("Floor"))
                {
                    isFloorInfo = true;
                }
                if (isFloorInfo == true)
                {
                    workAny.FeatureList.Add(each);
                    // A floor group is the marker plus four entries; e.g. "Floor", a, b, c, d,
                    // "Floor", e, f, g, h produces two objects.
                    if (workAny.FeatureList.Count == 5)
                    {
                        BaseInformationRoomFloorLayer bninfo = new BaseInformationRoomFloorLayer(workAny);
                        baseInfRoomFloorLayer.Add(bninfo);
                        workAny.FeatureList.Clear();
                        isFloorInfo = false;
                    }
                }
            }
        }

        /// <summary>
        /// inform sheet room/wall facades
        /// </summary>
        /// <param name="baseInfRoomWallFaces"></param>
        /// <param name="detInf"></param>
        internal static void SplitWallFaces(List<BaseInformationRoomWallFaces> baseInfRoomWallFaces, AnyBaseInformation detInf)
        {
            if (detInf.FeatureList.Count == 8)
                return;

            var isWallOnlyInfo = false;
            AnyBaseInformation workAny = new AnyBaseInformation();
            foreach (var each in detInf.FeatureList)
            {
                // Matching here is by substring of the localized wall-only text rather than
                // equality, so any entry containing that text starts a group.
                if (each.IndexOf(ResourceHelper.GetString("strWallOnly")) > -1)
                {
                    isWallOnlyInfo = true;
                }
                if (isWallOnlyInfo == true)
                {
                    workAny.FeatureList.Add(each);
                    // Face groups are four entries long, counting the entry that carried the
                    // marker text.
                    if (workAny.FeatureList.Count == 4)
                    {
                        BaseInformationRoomWallFaces bninfo = new BaseInformationRoomWallFaces(workAny);
                        baseInfRoomWallFaces.Add(bninfo);
                        workAny.FeatureList.Clear();
                        isWallOnlyInfo = false;
                    }
                }
            }
        }

        /// <summary>
        /// inform sheet ceiling/layer
        /// </summary>
        /// <param name="baseInfCeilingLayer"></param>
        /// <param name="detInf"></param>
        internal static void SplitCeilingLayers(List<BaseInformationCeilingLayer> baseInfCeilingLayer, AnyBaseInformation detInf)
        {
            if (detInf.FeatureList.Count == 8)
                return;

            var isCeilingInfo = false;
            AnyBaseInformation workAny = new AnyBaseInformation();
            // Null entries are filtered out first, so Equals is never called on null and nulls do
            // not count toward the five-entry group.
            foreach (var each in detInf.FeatureList.Where(f => f != null))
            {
                if (each.Equals("ceilLayer"))
                {
                    isCeilingInfo = true;
                }
                if (isCeilingInfo == true)
                {
                    workAny.FeatureList.Add(each);
                    if (workAny.FeatureList.Count == 5)
                    {
                        BaseInformationCeilingLayer bninfo = new BaseInformationCeilingLayer(workAny);
                        baseInfCeilingLayer.Add(bninfo);
                        workAny.FeatureList.Clear();
                        isCeilingInfo = false;
                    }
                }
            }
        }

        /// <summary>
        /// inform sheet foundation/layer
        /// </summary>
        /// <param name="baseInffoundationLayer"></param>
        /// <param name="detInf"></param>
        internal static void SplitFoundationLayers(List<BaseInformationFoundationLayer> baseInffoundationLayer, AnyBaseInformation detInf)
        {
            if (detInf.FeatureList.Count == 8)
                return;

            var isFoundationInfo = false;
            AnyBaseInformation workAny = new AnyBaseInformation();
            // Nulls are skipped here as well; foundation groups are the marker plus four entries.
            foreach (var each in detInf.FeatureList.Where(f => f != null))
            {
                if (each.Equals("foundationLayer"))
                {
                    isFoundationInfo = true;
                }
                if (isFoundationInfo == true)
                {
                    workAny.FeatureList.Add(each);
                    if (workAny.FeatureList.Count == 5)
                    {
                        BaseInformationFoundationLayer bninfo = new BaseInformationFoundationLayer(workAny);
                        baseInffoundationLayer.Add(bninfo);
                        workAny.FeatureList.Clear();
                        isFoundationInfo = false;
                    }
                }
            }
        }

        /// <summary>
        /// inform sheet stripFoundation/layer
        /// </summary>
        /// <param name="baseInfstripFoundationLayer"></param>
        /// <param name="detInf"></param>
        internal static void SplitStripFoundationLayers(List<BaseInformationStripFoundationLayer> baseInfstripFoundationLayer, AnyBaseInformation detInf)
        {
            if (detInf.FeatureList.Count == 8)
                return;

            bool isStripFoundationInfo = false;
            AnyBaseInformation workAny = new AnyBaseInformation();
            foreach (var each in detInf.FeatureList.Where(f => f != null))
            {
                if (each.Equals("stripFoundationLayer"))
                {
                    isStripFoundationInfo = true;
                }
                if (isStripFoundationInfo == true)
                {
                    workAny.FeatureList.Add(each);
                    // Strip foundation groups are eight entries long, the same size as wall layer
                    // groups.
                    if (workAny.FeatureList.Count == 8)
                    {
                        var bninfo = new BaseInformationStripFoundationLayer(workAny);
                        baseInfstripFoundationLayer.Add(bninfo);
                        workAny.FeatureList.Clear();
                        isStripFoundationInfo = false;
                    }
                }
            }
        }

        #endregion
    }
}
