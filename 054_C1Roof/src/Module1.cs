/*
 * Helpers over RoofCalc pointers. Several methods take raw native storage from @new, construct an
 * object in it in place, optionally fill it by copy, and then return it, store it or hand it to a
 * roof. A finally block frees the raw block only when construction throws. Other methods forward
 * to engine routines with fixed tolerances, modes or flags, translate edge types to and from small
 * integer codes, and walk area lists until a lookup returns null. Plain-double geometry helpers
 * write their results through pointers. Two lazily computed constants are cached in static flag
 * and value pairs shared by all callers.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

internal partial class Module1
{
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged|MethodImplOptions.PreserveSig)]
    internal static extern unsafe void delete(void* p0, ulong p1);
    
    /// <summary>
    /// Raw native allocation of p0 bytes; every caller here treats a null return as allocation
    /// failure and skips construction in that case.
    /// </summary>
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged|MethodImplOptions.PreserveSig)]
    internal static extern unsafe void* @new(ulong p0);
    
    /// <summary>
    /// C runtime free from msvcrt.dll using the cdecl calling convention; FreeSbTree uses it, so
    /// tree nodes passed there must come from the matching C allocator.
    /// </summary>
    [DllImport("msvcrt.dll", EntryPoint="free", SetLastError=true, CallingConvention=CallingConvention.Cdecl)]
    [SuppressUnmanagedCodeSecurity]
    [MethodImpl(MethodImplOptions.Unmanaged)]
    internal static extern unsafe void free(void* p0);
    
    internal static unsafe bool IsRoofSectionEmpty(RoofCalc.CRoofSection* section)
    {
        return false;
    }
    
    internal static unsafe int GetRoofSectionCount(RoofCalc.CRoofSection* section)
    {
        return 0;
    }
    
    internal static unsafe bool TransformSegment(RoofCalc.CRoofSection* section, RoofCalc.RoofMath.CMatrix43* M, int lSeg)
    {
        return fte(section, M);
    }
    
    internal static unsafe bool MoveSection(RoofCalc.CRoofSection* section, RoofCalc.RoofMath.CXYZ* vec)
    {
        return false;
    }
    
    /// <summary>
    /// True when either eci or ecm reports true for the point; eci is tried first, and ecm runs
    /// only when eci returns false.
    /// </summary>
    internal static unsafe bool PointInsidePolygonOrEdge(RoofCalc.RoofMath.CPolygon* polygon, RoofCalc.RoofMath.CXY* Point, double dTol)
    {
        return (eci(polygon, Point, dTol)) ? true : ((ecm(polygon, Point, dTol)) ? true : false);
    }
    
    /// <summary>
    /// Differs from PointInsidePolygonOrEdge only when eci reports true: that case is accepted
    /// there and rejected here, so the result is true just when eci is false and ecm is true.
    /// </summary>
    internal static unsafe bool PointStrictlyInsidePolygon(RoofCalc.RoofMath.CPolygon* polygon, RoofCalc.RoofMath.CXY* Point, double dTol)
    {
        return (eci(polygon, Point, dTol)) ? false : ((ecm(polygon, Point, dTol)) ? true : false);
    }
    
    internal static unsafe bool IsPolygonClosed(RoofCalc.RoofMath.CPolygon* polygon, double dTol)
    {
        return edo(polygon, 1, dTol, 0.0);
    }
    
    internal static unsafe void WriteDebugCaption(RoofCalc.RoofMath.CPolygon* polygon, sbyte* Caption)
    {}
    
    internal static unsafe void WriteDebugFile(RoofCalc.RoofMath.CPolygon* polygon, sbyte* FileName, int Flag)
    {}
    
    internal static unsafe void WriteDebugPolygons(sbyte* FName, int Flag, std.WideHandle74* PV)
    {}
    
    /// <summary>
    /// Runs ekl once with the catch radius, then tries passes 0 through 99 with ekh and returns the
    /// first pass for which ekh reports false. If all 100 passes report true, the result is 0, the
    /// same value as success on the first pass, so the return value alone cannot tell the two
    /// apart.
    /// </summary>
    internal static unsafe int FindContourStart(RoofCalc.CKontur* kontur, double dCatchRadius)
    {
        int pass = 0;
        ekl(kontur, dCatchRadius);
        do
        {
            if (!ekh(kontur, dCatchRadius, pass))
            {
                return pass;
            }
            pass += 1;
        }
        while (pass < 100);
        return 0;
    }
    
    /// <summary>
    /// Same pass loop as FindContourStart, with lStartEndFlag forwarded to eki on each pass; it
    /// also returns 0 after 100 passes that all report true.
    /// </summary>
    internal static unsafe int FindContourStartFlagged(RoofCalc.CKontur* kontur, double dCatchRadius, int lStartEndFlag)
    {
        int pass = 0;
        ekl(kontur, dCatchRadius);
        do
        {
            if (!eki(kontur, dCatchRadius, pass, lStartEndFlag))
            {
                return pass;
            }
            pass += 1;
        }
        while (pass < 100);
        return 0;
    }
    
    internal static unsafe void WriteMatrixText(RoofCalc.RoofMath.CMatrix43* matrix, sbyte* Text)
    {}
    
    /// <summary>
    /// Euclidean distance in the plane; for (0,0) to (3,4) it gives sqrt(16 + 9) = 5.
    /// </summary>
    internal static double Distance2D(double x1, double y1, double x2, double y2)
    {
        double dx = x2 - x1;
        double dy = y2 - y1;
        return System.Math.Sqrt(dy * dy + dx * dx);
    }
    
    /// <summary>
    /// Returns an int flag rather than a bool: 1 only for values strictly above 1.0, so 1.0 itself
    /// and NaN give 0.
    /// </summary>
    internal static int IsGreaterThanOne(double x)
    {
        return (x > 1.0) ? 1 : 0;
    }
    
    /// <summary>
    /// Finds the spacing of doubles at 1.0 by halving until adding it to 1.0 no longer changes 1.0,
    /// then doubling back one step. With IEEE doubles the loop stops at 2^-53 and the result is
    /// 2^-52. The value is cached in awl with awk as the computed flag, so later calls return it
    /// without looping.
    /// </summary>
    internal static double mach_eps()
    {
        if (!awk)
        {
            awl = 1.0;
            while ((awl + 1.0) > 1.0)
            {
                awl = awl * 0.5;
            }
            awl = awl * 2.0;
            awk = true;
        }
        return (double) awl;
    }
    
    internal static double Square(double x)
    {
        return (double) (x * x);
    }
    
    /// <summary>
    /// Computes 2^511 by square-and-multiply over the bits of the exponent and caches it in awi,
    /// with awj as the flag; its square, 2^1022, is still a finite double.
    /// </summary>
    internal static double maxroot()
    {
        if (!awj)
        {
            awi = (double) 1.0;
            double factor = (double) 2.0;
            uint exponent = (uint) 511;
            // Trace for 511 (nine one bits): each pass multiplies awi by the current power and
            // squares the factor. When the exponent reaches 1, awi = 2^255 and factor = 2^256; the
            // loop exits there, and the final multiply supplies the top bit.
            do
            {
                if ((exponent & 0x1) != 0)
                {
                    awi = awi * factor;
                }
                exponent = exponent >> 1;
                factor = factor * factor;
            }
            while (exponent > ((uint) 1));
            awi = awi * factor;
            awj = true;
        }
        return (double) awi;
    }
    
    internal static unsafe bool bPolygoneAddierenAllg(std.WideHandle74* PolyListe, std.WideHandle74* PolyListeOut, double dTolTest, double dTolPointsTogether)
    {
        bool result;
        result = ecy(PolyListe, PolyListeOut);
        return result;
    }
    
    /// <summary>
    /// Validity is always judged with the fixed tolerances 1.1E-3 and 1.0E-4 passed to edi; callers
    /// cannot supply their own.
    /// </summary>
    internal static unsafe bool IsPolygonValid(RoofCalc.RoofMath.CPolygon* polygon)
    {
        return edi(polygon, 1.1E-3, 1.0E-4);
    }
    
    /// <summary>
    /// Deep-copies Section into newly allocated native storage and adds the copy to the roof,
    /// returning ery's result. The constructed flag is set on both branches, so the finally block
    /// frees the raw 632 bytes only if dud throws. After a successful construction, the copy is not
    /// freed here but handed to ery.
    /// </summary>
    internal static unsafe int AddRoofSection(RoofCalc.CRoof* roof, RoofCalc.CRoofSection* Section)
    {
        RoofCalc.CRoofSection* copy = null;
        RoofCalc.CRoofSection* memory;
        memory = (RoofCalc.CRoofSection*) @new(((ulong) 632));
        bool constructed = false;
        try
        {
            if (memory != null)
            {
                copy = dud(memory);
                constructed = true;
            }
            else
            {
                copy = null;
                constructed = true;
            }
        }
        finally
        {
            if (false == constructed)
            {
                delete(memory, ((ulong) 632));
            }
        }
        // Order matters: construct with dud, fill from Section with fsz, then pass the copy to the
        // roof; the caller keeps its own Section pointer.
        fsz(copy, Section);
        return ery(roof, copy);
    }
    
    /// <summary>
    /// Same allocate, construct and copy sequence as AddRoofSection, but the copy is attached
    /// through esa under the parent section item lParentSectionItem.
    /// </summary>
    internal static unsafe int AddCreaseSection(RoofCalc.CRoof* roof, int lParentSectionItem, RoofCalc.CRoofSection* CreaseSection)
    {
        RoofCalc.CRoofSection* copy = null;
        RoofCalc.CRoofSection* memory;
        memory = (RoofCalc.CRoofSection*) @new(((ulong) 632));
        bool constructed = false;
        try
        {
            if (memory != null)
            {
                copy = dud(memory);
                constructed = true;
            }
            else
            {
                copy = null;
                constructed = true;
            }
        }
        finally
        {
            if (false == constructed)
            {
                delete(memory, ((ulong) 632));
            }
        }
        fsz(copy, CreaseSection);
        return esa(roof, lParentSectionItem, copy);
    }
    
    internal static unsafe bool SetSectionWidths(RoofCalc.CRoof* roof, bool bSetTheSectionWidths)
    {
        return esi(roof, bSetTheSectionWidths, true, true);
    }
    
    /// <summary>
    /// Looks up the area by item number, takes its section and applies the hole list through ess.
    /// Returns false when either lookup yields null; once both succeed, it returns true whatever
    /// ess does.
    /// </summary>
    internal static unsafe bool SetAreaHoles(RoofCalc.CRoof* roof, int itemArea, std.WideHandle74* Holes)
    {
        RoofCalc.CRoofSection* section = null;
        RoofCalc.CRoofArea* area;
        area = erx(roof, itemArea);
        if (area == null)
        {
            return false;
        }
        section = fgn(area);
        if (section == null)
        {
            return false;
        }
        ess(roof, section, Holes);
        return true;
    }
    
    internal static unsafe bool PolygonsOverlap(RoofCalc.RoofMath.CPolygon* pFlaeche1, RoofCalc.RoofMath.CPolygon* pFlaeche2, double dTol)
    {
        return (esu(pFlaeche1, pFlaeche2, dTol)) ? true : false;
    }
    
    internal static unsafe bool IsPolygonInRoof(RoofCalc.CRoof* roof, RoofCalc.RoofMath.CPolygon* Poly)
    {
        return false;
    }
    
    /// <summary>
    /// Every call runs eti in the PreCheck mode of eCheckTyp.
    /// </summary>
    internal static unsafe bool ClipRoofAreas(RoofCalc.CRoof* roof, int ItemActArea, int ItemActAreaFromClippingPlane, std.WideHandle74* NewAreas)
    {
        return eti(roof, ItemActArea, ItemActAreaFromClippingPlane, NewAreas, RoofCalc.CRoof.eCheckTyp.PreCheck);
    }
    
    /// <summary>
    /// True when etv reports any clipping level type other than None for the descriptor;
    /// HasClippingLevelAlt computes exactly the same result.
    /// </summary>
    internal static unsafe bool HasClippingLevel(RoofCalc.CRoof* roof, RoofCalc.CRoofClippDes* Des)
    {
        return (etv(roof, Des) != RoofCalc.ClippLevelTypes.None) ? true : false;
    }
    
    internal static unsafe bool HasClippingLevelAlt(RoofCalc.CRoof* roof, RoofCalc.CRoofClippDes* Des)
    {
        return (etv(roof, Des) != RoofCalc.ClippLevelTypes.None) ? true : false;
    }
    
    /// <summary>
    /// Maps the engine edge enum to integer codes: Hip 1, Ridge 2, Valley 3, eaves 4, Side 5, the
    /// two arc valleys 6 and 7, the three TransRoofTop kinds 8 to 10, and Position 11. Any other
    /// enum value falls through to 0. ApiValueToEdgeType is the inverse, so Ridge gives 2 and 2
    /// gives Ridge back.
    /// </summary>
    internal static int EdgeTypeToApiValue(RoofCalc.CRoofEdge.eRoofEdgeTyp eTyp)
    {
        int apiValue = 0;
        switch (eTyp)
        {
        case RoofCalc.CRoofEdge.eRoofEdgeTyp.Ridge:
        {
            apiValue = 2;
            break;
        }
        case RoofCalc.CRoofEdge.eRoofEdgeTyp.EravesEdge:
        {
            apiValue = 4;
            break;
        }
        case RoofCalc.CRoofEdge.eRoofEdgeTyp.Valley:
        {
            apiValue = 3;
            break;
        }
        case RoofCalc.CRoofEdge.eRoofEdgeTyp.Hip:
        {
            apiValue = 1;
            break;
        }
        case RoofCalc.CRoofEdge.eRoofEdgeTyp.Side:
        {
            apiValue = 5;
            break;
        }
        case RoofCalc.CRoofEdge.eRoofEdgeTyp.ArcValleyLeft:
        {
            apiValue = 6;
            break;
        }
        case RoofCalc.CRoofEdge.eRoofEdgeTyp.ArcValleyRight:
        {
            apiValue = 7;
            break;
        }
        case RoofCalc.CRoofEdge.eRoofEdgeTyp.TransRoofTopOpen:
        {
            apiValue = 8;
            break;
        }
        case RoofCalc.CRoofEdge.eRoofEdgeTyp.TransRoofTopOutline:
        {
            apiValue = 9;
            break;
        }
        case RoofCalc.CRoofEdge.eRoofEdgeTyp.TransRoofTopArcOutline:
        {
            apiValue = 10;
            break;
        }
        case RoofCalc.CRoofEdge.eRoofEdgeTyp.Position:
        {
            apiValue = 11;
            break;
        }
        }
        return apiValue;
    }
    
    /// <summary>
    /// Inverse of EdgeTypeToApiValue for codes 1 to 11; any other code, such as 0 or 12, returns
    /// default(eRoofEdgeTyp), the enum's zero value.
    /// </summary>
    internal static RoofCalc.CRoofEdge.eRoofEdgeTyp ApiValueToEdgeType(int lTypApi)
    {
        RoofCalc.CRoofEdge.eRoofEdgeTyp edgeType = default(RoofCalc.CRoofEdge.eRoofEdgeTyp);
        switch (lTypApi)
        {
        case 1:
        {
            edgeType = RoofCalc.CRoofEdge.eRoofEdgeTyp.Hip;
            break;
        }
        case 2:
        {
            edgeType = RoofCalc.CRoofEdge.eRoofEdgeTyp.Ridge;
            break;
        }
        case 3:
        {
            edgeType = RoofCalc.CRoofEdge.eRoofEdgeTyp.Valley;
            break;
        }
        case 4:
        {
            edgeType = RoofCalc.CRoofEdge.eRoofEdgeTyp.EravesEdge;
            break;
        }
        case 5:
        {
            edgeType = RoofCalc.CRoofEdge.eRoofEdgeTyp.Side;
            break;
        }
        case 6:
        {
            edgeType = RoofCalc.CRoofEdge.eRoofEdgeTyp.ArcValleyLeft;
            break;
        }
        case 7:
        {
            edgeType = RoofCalc.CRoofEdge.eRoofEdgeTyp.ArcValleyRight;
            break;
        }
        case 8:
        {
            edgeType = RoofCalc.CRoofEdge.eRoofEdgeTyp.TransRoofTopOpen;
            break;
        }
        case 9:
        {
            edgeType = RoofCalc.CRoofEdge.eRoofEdgeTyp.TransRoofTopOutline;
            break;
        }
        case 10:
        {
            edgeType = RoofCalc.CRoofEdge.eRoofEdgeTyp.TransRoofTopArcOutline;
            break;
        }
        case 11:
        {
            edgeType = RoofCalc.CRoofEdge.eRoofEdgeTyp.Position;
            break;
        }
        }
        return edgeType;
    }
    
    /// <summary>
    /// Walks the areas by index through erx(roof, true, index), starting at 0, and calls fht with
    /// each area and its index. The walk stops at the first index for which erx returns null.
    /// </summary>
    internal static unsafe void RefreshRoofAreas(RoofCalc.CRoof* roof)
    {
        RoofCalc.CRoofArea* area = null;
        int index = 0;
        area = erx(roof, true, 0);
        if (area != null)
        {
            do
            {
                fht(area, index);
                index = index + 1;
                area = erx(roof, true, index);
            }
            while (area != null);
        }
    }
    
    /// <summary>
    /// Calls fgl(area, false) first, then adds one entry per polygon vertex through fge, passing
    /// the values ebb, ebc and ffv read for that index. The count ebm is read again on each pass,
    /// and an empty polygon skips the loop entirely.
    /// </summary>
    internal static unsafe void SetAreaPolygon(RoofCalc.CRoofArea* area, RoofCalc.RoofMath.CPolygon* Poly)
    {
        fgl(area, false);
        int index = 0;
        if (0 < ebm(Poly))
        {
            do
            {
                fge(area, ebb(Poly, index), ebc(Poly, index), ffv(Poly, index));
                index = index + 1;
            }
            while (index < ebm(Poly));
        }
    }
    
    internal static unsafe bool AreaContainsPolygon(RoofCalc.CRoofArea* area, RoofCalc.RoofMath.CPolygon* Test)
    {
        return false;
    }
    
    /// <summary>
    /// Two areas count as equal exactly when fie returns the same value for both; nothing else is
    /// compared.
    /// </summary>
    internal static unsafe bool AreasEqual(RoofCalc.CRoofArea* area, RoofCalc.CRoofArea* Area)
    {
        return (fie(area) == fie(Area)) ? true : false;
    }
    
    /// <summary>
    /// The caller's cross-clipping choice and catch radius sit among fixed arguments 0.0, 50.0 and
    /// 1.0 and fixed flags true and false.
    /// </summary>
    internal static unsafe bool ClipRoof(RoofCalc.CRoof* roof, bool bWithCrossClipping, double dCatchRadius)
    {
        return fkw(roof, bWithCrossClipping, 0.0, 50.0, 1.0, dCatchRadius, true, false);
    }
    
    /// <summary>
    /// Always clips with the Hips type of eTypeTyp; the extensions flag and catch radius come from
    /// the caller.
    /// </summary>
    internal static unsafe bool ClipWithHelpWallSides(RoofCalc.CRoof* roof, RoofCalc.CHelpWallSide* pHlps, bool bExtentions, double dCatchRadius)
    {
        return flj(roof, pHlps, bExtentions, RoofCalc.CRoofClippDes.eTypeTyp.Hips, dCatchRadius);
    }
    
    internal static unsafe bool IsOppositeSide(RoofCalc.CRoof* roof, bool bOpposide)
    {
        return true;
    }
    
    /// <summary>
    /// Runs eru and then err on the roof, in that order, and reports true regardless of their
    /// outcome.
    /// </summary>
    internal static unsafe bool FinalizeRoof(RoofCalc.CRoof* roof)
    {
        eru(roof);
        err(roof);
        return true;
    }
    
    internal static unsafe RoofCalc.CRoofNet* CreateRoofNet(RoofCalc.CRoofNet* roofNet)
    {
        RoofCalc.CRoof* roof = null;
        RoofCalc.CRoof* memory;
        memory = (RoofCalc.CRoof*) @new(((ulong) 272));
        bool constructed = false;
        try
        {
            if (memory != null)
            {
                roof = erh(memory);
                constructed = true;
            }
            else
            {
                roof = null;
                constructed = true;
            }
        }
        finally
        {
            if (false == constructed)
            {
                delete(memory, ((ulong) 272));
            }
        }
        *(RoofCalc.CRoof**) roofNet = roof;
        return roofNet;
    }
    
    /// <summary>
    /// Reads the roof pointer from the first slot of roofNet and calls erj on it when it is
    /// non-null; the slot is not cleared here.
    /// </summary>
    internal static unsafe void DestroyRoofNetHandle(RoofCalc.CRoofNet* roofNet)
    {
        RoofCalc.CRoof* roof = *(RoofCalc.CRoof**) roofNet;
        if (roof != null)
        {
            erj(roof);
        }
    }
    
    internal static unsafe void ReleaseProfile(WAPI_PROFILE* pProfile)
    {
        ern(pProfile);
    }
    
    /// <summary>
    /// Each eaves test reads the first int of the point as a type code; this one is true only for
    /// code 1.
    /// </summary>
    internal static unsafe bool IsEavesTypeOne(RoofCalc.CEavesPoint* point)
    {
        return (*(int*) point == 1) ? true : false;
    }
    
    internal static unsafe bool IsEavesTypeTwo(RoofCalc.CEavesPoint* point)
    {
        return (*(int*) point == 2) ? true : false;
    }
    
    internal static unsafe bool IsEavesTypeThree(RoofCalc.CEavesPoint* point)
    {
        return (*(int*) point == 3) ? true : false;
    }
    
    internal static unsafe bool IsEavesTypeFour(RoofCalc.CEavesPoint* point)
    {
        return (*(int*) point == 4) ? true : false;
    }
    
    /// <summary>
    /// True for any code outside 1 to 4, including 0 and negatives, so exactly one of the five
    /// eaves tests is true for any point.
    /// </summary>
    internal static unsafe bool IsEavesTypeOther(RoofCalc.CEavesPoint* point)
    {
        int type = *(int*) point;
        return ((type != 1) && (type != 2) && (type != 3) && (type != 4)) ? true : false;
    }
    
    internal static unsafe void UpdateSection(RoofCalc.CRoofSection* section)
    {
    }
    
    /// <summary>
    /// Inclusive range test: IsInRange(1, 3, 3) and IsInRange(1, 3, 1) are true, while IsInRange(1,
    /// 3, 3.1) is false. When xLeft exceeds xRight no value passes, and a NaN position compares
    /// false both ways and returns true.
    /// </summary>
    internal static bool IsInRange(double xLeft, double xRight, double xPos)
    {
        return (xPos < xLeft) ? false : ((xPos > xRight) ? false : true);
    }
    
    internal static unsafe bool CheckAreaItems(RoofCalc.CRoofSection* section, std.WideHandle79* AreaItems)
    {
        return fuc(section, AreaItems, true);
    }
    
    /// <summary>
    /// After the separate eaves overhang, dHelpOverhang is passed for each of fud's last three
    /// overhang arguments.
    /// </summary>
    internal static unsafe bool CheckSectionOverhang(RoofCalc.CRoofSection* section, RoofCalc.RoofMath.CPolygon* Poly, double dEavesOverhang, double dHelpOverhang)
    {
        return fud(section, Poly, dEavesOverhang, dHelpOverhang, dHelpOverhang, dHelpOverhang);
    }
    
    internal static unsafe bool IsSectionValid(RoofCalc.CRoofSection* section)
    {
        return fvi(section, false);
    }
    
    /// <summary>
    /// Allocates 632 bytes, constructs the object with dud, fills it from section with fsz and
    /// returns the copy, which this method does not release. The raw block is freed here only if
    /// dud throws.
    /// </summary>
    internal static unsafe RoofCalc.CRoofSection* CloneRoofSection(RoofCalc.CRoofSection* section)
    {
        RoofCalc.CRoofSection* copy = null;
        RoofCalc.CRoofSection* memory;
        memory = (RoofCalc.CRoofSection*) @new(((ulong) 632));
        bool constructed = false;
        try
        {
            if (memory != null)
            {
                copy = dud(memory);
                constructed = true;
            }
            else
            {
                copy = null;
                constructed = true;
            }
        }
        finally
        {
            if (false == constructed)
            {
                delete(memory, ((ulong) 632));
            }
        }
        fsz(copy, section);
        return copy;
    }
    
    internal static unsafe bool TransformRung(RoofCalc.CRoofSection* section, int lRung, RoofCalc.RoofMath.CMatrix43* M)
    {
        return ftf(section, M);
    }
    
    internal static unsafe bool ArcIntersectsPlane(RoofCalc.CRoofSectionArc* section, RoofCalc.RoofMath.CXYZ* N, double* d)
    {
        return false;
    }
    
    /// <summary>
    /// Same clone pattern for the arc variant: 768 bytes constructed with ggm, filled by ggp, and
    /// returned through a base CRoofSection pointer.
    /// </summary>
    internal static unsafe RoofCalc.CRoofSection* CloneArcSection(RoofCalc.CRoofSectionArc* section)
    {
        RoofCalc.CRoofSectionArc* copy = null;
        RoofCalc.CRoofSectionArc* memory;
        memory = (RoofCalc.CRoofSectionArc*) @new(((ulong) 768));
        bool constructed = false;
        try
        {
            if (memory != null)
            {
                copy = ggm(memory);
                constructed = true;
            }
            else
            {
                copy = null;
                constructed = true;
            }
        }
        finally
        {
            if (false == constructed)
            {
                delete(memory, ((ulong) 768));
            }
        }
        ggp(copy, section);
        return (RoofCalc.CRoofSection*) copy;
    }
    
    /// <summary>
    /// Half the chord length at distance x from the center, sqrt(r*r - x*x); r = 5 and x = 3 give
    /// 4. Radicands below 1.0E-6, which covers |x| &gt;= r and near-tangent cases, return 0.0
    /// instead of a square root of a negative or tiny value.
    /// </summary>
    internal static double ComputeCircleHalfChord(double r, double x)
    {
        double radicand = (double) (r * r - x * x);
        if (radicand < 1.0E-6)
        {
            return 0.0;
        }
        return System.Math.Sqrt(radicand);
    }
    
    /// <summary>
    /// Same computation as ComputeCircleHalfChord, with the coordinate named y.
    /// </summary>
    internal static double ComputeCircleHalfChordY(double r, double y)
    {
        double radicand = (double) (r * r - y * y);
        if (radicand < 1.0E-6)
        {
            return 0.0;
        }
        return System.Math.Sqrt(radicand);
    }
    
    internal static unsafe bool BatIntersectsPlane(RoofCalc.CRoofSectionBat* section, RoofCalc.RoofMath.CXYZ* N, double* d)
    {
        return false;
    }
    
    internal static unsafe bool IsBatValid(RoofCalc.CRoofSectionBat* section)
    {
        return true;
    }
    
    /// <summary>
    /// Clone pattern for the bat variant: 808 bytes constructed with gjm, filled by gjp, and
    /// returned as a base section pointer.
    /// </summary>
    internal static unsafe RoofCalc.CRoofSection* CloneBatSection(RoofCalc.CRoofSectionBat* section)
    {
        RoofCalc.CRoofSectionBat* copy = null;
        RoofCalc.CRoofSectionBat* memory;
        memory = (RoofCalc.CRoofSectionBat*) @new(((ulong) 808));
        bool constructed = false;
        try
        {
            if (memory != null)
            {
                copy = gjm(memory);
                constructed = true;
            }
            else
            {
                copy = null;
                constructed = true;
            }
        }
        finally
        {
            if (false == constructed)
            {
                delete(memory, ((ulong) 808));
            }
        }
        gjp(copy, section);
        return (RoofCalc.CRoofSection*) copy;
    }
    
    /// <summary>
    /// Evaluates 10*((a3-a2)*rec2^3 - (a2-a1)*rec1^3) + 4*(rec1^2*b1 - 1.5*(rec2^2-rec1^2)*b2 -
    /// rec2^2*b3). Example: rec1 = rec2 = 1, a = (0, 0, 1) and all b zero give 10*(1 - 0) + 0 = 10.
    /// </summary>
    internal static double ComputeCubicWeight(double a1, double a2, double a3, double b1, double b2, double b3, double rec1, double rec2)
    {
        double rec1Squared = rec1 * rec1;
        double rec2Squared = rec2 * rec2;
        return ((a3 - a2) * rec2 * rec2Squared - (a2 - a1) * rec1 * rec1Squared) * 10.0 + (rec1Squared * b1 - (rec2Squared - rec1Squared) * 1.5 * b2 - rec2Squared * b3) * 4.0;
    }
    
    /// <summary>
    /// Frees a binary tree in post-order. The child links sit at byte offsets 8 and 16 of each
    /// node; both subtrees are released first, then the node goes to C free and the caller's slot
    /// is set to null. Recursion depth equals the tree height, and an empty slot returns at once.
    /// </summary>
    internal static unsafe void FreeSbTree(RoofCalc.RoofMath.tSBT** sbtree)
    {
        RoofCalc.RoofMath.tSBT* node = *sbtree;
        if (node != null)
        {
            FreeSbTree((RoofCalc.RoofMath.tSBT**) ((byte*) node + 8));
            FreeSbTree((RoofCalc.RoofMath.tSBT**) ((byte*) *sbtree + 16));
            node = *sbtree;
            if (node != null)
            {
                free(node);
                *sbtree = null;
            }
        }
    }

    internal static unsafe void spo_read_polygon(_iobuf* fp, int read_hole_flags, RoofCalc.RoofMath.spo_polygon* p)
    {
    }
    
    internal static unsafe void spo_write_polygon(_iobuf* fp, int write_hole_flags, RoofCalc.RoofMath.spo_polygon* p)
    {
    }
    
    /// <summary>
    /// Rejects the point first if it lies outside the segment's bounding box widened by tol on
    /// every side, then requires the magnitude of gpo for the segment and point to be at most tol.
    /// Example: segment (0,0)-(10,0) with tol 0.1 rejects (10.2, 0) at the box test, before gpo is
    /// called.
    /// </summary>
    internal static bool PointOnSegment(double xp, double yp, double x1, double y1, double x2, double y2, double tol)
    {
        double maxY;
        double minY;
        double maxX;
        double minX;
        if (x1 < x2)
        {
            minX = x1;
        }
        else
        {
            minX = x2;
        }
        if (xp < (minX - tol))
        {
            return false;
        }
        if (x1 > x2)
        {
            maxX = x1;
        }
        else
        {
            maxX = x2;
        }
        if (xp > (maxX + tol))
        {
            return false;
        }
        if (y1 < y2)
        {
            minY = y1;
        }
        else
        {
            minY = y2;
        }
        if (yp < (minY - tol))
        {
            return false;
        }
        if (y1 > y2)
        {
            maxY = y1;
        }
        else
        {
            maxY = y2;
        }
        if (yp > (maxY + tol))
        {
            return false;
        }
        if (System.Math.Abs(gpo(x1, y1, x2, y2, xp, yp)) > tol)
        {
            return false;
        }
        return true;
    }
    
    /// <summary>
    /// Intersects the two infinite lines through the segment pairs, not the bounded segments, using
    /// slope-intercept form; a run within dTol marks a line as vertical with slope 1.0E+10 and a
    /// zeroed run. Example: (0,0)-(2,2) has slope 1 and intercept 0, and (0,2)-(2,0) has slope -1
    /// and intercept 2, so slopeDiff = -2, xs = (0 - 2) / -2 = 1 and ys = 1.
    /// </summary>
    internal static unsafe bool IntersectLines(double x1, double y1, double x2, double y2, double x3, double y3, double x4, double y4, double* xs, double* ys, double dTol)
    {
        double slope1;
        double slopeDiff;
        double slope2;
        double dx2;
        double dx1;
        dx1 = x2 - x1;
        dx2 = x4 - x3;
        if (System.Math.Abs(dx1) > dTol)
        {
            slope1 = (double) ((y2 - y1) / dx1);
        }
        else
        {
            slope1 = 1.0E+10;
            dx1 = 0.0;
        }
        if (System.Math.Abs(dx2) > dTol)
        {
            slope2 = (double) ((y4 - y3) / dx2);
        }
        else
        {
            slope2 = 1.0E+10;
            dx2 = 0.0;
        }
        // Two near-horizontal lines return false here, before the parallel test, even when their
        // heights differ.
        if ((System.Math.Abs(slope1) < dTol) && (System.Math.Abs(slope2) < dTol))
        {
            return false;
        }
        // Slopes within dTol of each other count as parallel and return false; two vertical lines
        // land here too, since both carry 1.0E+10.
        slopeDiff = (double) (slope2 - slope1);
        if (System.Math.Abs(slopeDiff) < dTol)
        {
            return false;
        }
        // For a vertical first line, xs comes from its own x1 and ys from the second line's
        // equation; the inner branch mirrors this for a vertical second line. Two vertical lines
        // never reach this point because the parallel check already returned.
        if (System.Math.Abs(dx1) < dTol)
        {
            *xs = x1;
            *ys = y3 - slope2 * x3 + slope2 * x1;
        }
        else
        {
            if (System.Math.Abs(dx2) < dTol)
            {
                *xs = x3;
                *ys = y1 - slope1 * x1 + slope1 * x3;
            }
            else
            {
                double intercept1 = (double) (y1 - (slope1 * x1));
                double xIntersect = (double) ((intercept1 - (y3 - (slope2 * x3))) / slopeDiff);
                *xs = xIntersect;
                *ys = (double) (xIntersect * slope1) + intercept1;
            }
        }
        return true;
    }
    
    /// <summary>
    /// Shifts the segment sideways by abstand along the normal (dy, -dx)/length, which points to
    /// the right of the direction from the first point to the second when abstand is positive.
    /// Example: (0,0)-(1,0) with abstand 2 yields (0,-2)-(1,-2). Segments shorter than tol return
    /// false and leave the outputs unwritten.
    /// </summary>
    internal static unsafe bool OffsetSegment(double x1, double y1, double x2, double y2, double abstand, double tol, double* x3, double* y3, double* x4, double* y4)
    {
        double length;
        double offsetX;
        double dx;
        double dy;
        dx = x2 - x1;
        dy = y2 - y1;
        length = System.Math.Sqrt(dy * dy + dx * dx);
        if (length < tol)
        {
            return false;
        }
        offsetX = (double) ((dy / length) * abstand);
        // dy is reused here to hold the y component of the offset; the original dy has already
        // been used for offsetX.
        dy = (double) (-(dx / length) * abstand);
        *x3 = offsetX + x1;
        *y3 = dy + y1;
        *x4 = offsetX + x2;
        *y4 = dy + y2;
        return true;
    }
    
    internal static unsafe void WriteXYZText(RoofCalc.RoofMath.CXYZ* point, sbyte* Text)
    {
    }
    
    /// <summary>
    /// Allocates 56 bytes and constructs a CEdgesXY in them with gqs; returns null when allocation
    /// fails and frees the raw block only if gqs throws.
    /// </summary>
    internal static unsafe RoofCalc.RoofMath.CEdgesXY* CreateEdgesXY()
    {
        RoofCalc.RoofMath.CEdgesXY* edges = null;
        RoofCalc.RoofMath.CEdgesXY* memory;
        memory = (RoofCalc.RoofMath.CEdgesXY*) @new(((ulong) 56));
        bool constructed = false;
        try
        {
            if (memory != null)
            {
                edges = gqs(memory);
                constructed = true;
            }
            else
            {
                edges = null;
                constructed = true;
            }
        }
        finally
        {
            if (false == constructed)
            {
                delete(memory, ((ulong) 56));
            }
        }
        return edges;
    }
    
    /// <summary>
    /// Projects the point onto the line through the segment: t is the projection parameter, and the
    /// foot is start + t*direction. schnitt becomes 1 when t lies strictly within genau of [0, 1],
    /// and abst is the distance from the point to the foot on the unbounded line. Example: segment
    /// (0,0)-(2,0) and point (1,1) give lengthSquared 4, t = 0.5, foot (1,0), schnitt 1 and abst 1.
    /// </summary>
    internal static unsafe void ProjectPointOnSegment(double* xp, double* yp, double* x1, double* y1, double* x2, double* y2, double* genau, double* xlot, double* ylot, double* abst, int* schnitt)
    {
        double startX;
        double dx;
        double dy;
        double startY;
        *schnitt = 0;
        *abst = 0.0;
        startX = *x1;
        dx = (double) (*x2 - startX);
        startY = *y1;
        dy = (double) (*y2 - startY);
        double lengthSquared = (double) (dy * dy + dx * dx);
        // genau is compared against the squared length here but used as a tolerance on t below.
        // For a segment whose squared length is at most genau, the foot is the start point, and
        // abst and schnitt keep their zero defaults.
        if (lengthSquared > *genau)
        {
            double t = (double) (((*xp - startX) * dx + (*yp - startY) * dy) / lengthSquared);
            *xlot = (double) (dx * t + startX);
            *ylot = (double) (dy * t + *y1);
            double tolerance = *genau;
            if ((t > -tolerance) && (t < (double) (tolerance + 1.0)))
            {
                *schnitt = 1;
            }
            dx = (double) (*xlot - *xp);
            dy = (double) (*ylot - *yp);
            *abst = System.Math.Sqrt(dy * dy + dx * dx);
        }
        else
        {
            *xlot = startX;
            *ylot = *y1;
        }
    }
}
