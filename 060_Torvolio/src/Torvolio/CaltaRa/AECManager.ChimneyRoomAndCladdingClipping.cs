/*
 * Clips room volumes and internal claddings against the solids of chimneys, roofs, ceilings and
 * supports, and wraps solid-subtraction mutator changes in document mutation updates. Entry points
 * gather the relevant objects from the environment. The first ClipRoom overload picks the affected
 * rooms through plan-footprint or bounding-box tests, and the second subtracts solids from their
 * volumes. GetInternalCladdings then creates or removes each room's cladding, and
 * ClipInternalCladding cuts the claddings. Most entry points do nothing while the static
 * clippingOn flag is off. Roof and chimney solids gathered for a pass are disposed when that pass
 * ends.
 */
namespace Torvolio.CaltaRa;

using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Resources;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using static Torvolio.CyMath.Util;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

public sealed partial class AECManager
{
  #region Methods

  /// <summary>
  /// Adds to clippedChimney each chimney in scope whose plan footprint hits the contour of a
  /// ceiling. Only ClipObjectType.Ceiling is handled, so any other type, a null parent or a null
  /// result list leaves clippedChimney unchanged.
  /// </summary>
  private static void ClipChimney(BEnvironment environment, ObjectSearchScope scope, BaseObject reference, AECManager.ClipObjectType objectType, BaseObject parentObject, BaseObjectCollList clippedChimney)
  {
    if (parentObject == null || clippedChimney == null)
      return;
    BaseObjectCollList chimneyList = environment.GetObjects(scope, reference, typeof (BaseChimney));
    if (chimneyList.Count == 0)
      return;
    if (objectType == AECManager.ClipObjectType.Ceiling)
    {
      BaseCeiling baseCeiling = parentObject as BaseCeiling;
      // A parent that is not a BaseCeiling ends the method without looking at any chimney.
      if (baseCeiling == null)
        return;
      foreach (BaseChimney baseChimney in chimneyList)
      {
        // The footprint is the chimney's width-by-depth rectangle centred on its local origin. For
        // example, width 0.6 and depth 0.4 give corners (±0.3, ±0.2), which the chimney's
        // transformation matrix then moves into plan position.
        Poly2 poly2 = new Poly2();
        poly2.Points.Add(new Vector2(-baseChimney.Width / 2.0, -baseChimney.Depth / 2.0));
        poly2.Points.Add(new Vector2(baseChimney.Width / 2.0, -baseChimney.Depth / 2.0));
        poly2.Points.Add(new Vector2(baseChimney.Width / 2.0, baseChimney.Depth / 2.0));
        poly2.Points.Add(new Vector2(-baseChimney.Width / 2.0, baseChimney.Depth / 2.0));
        poly2.Transform(((BaseObject) baseChimney).Transformation.Matrix);
        if (baseCeiling.Contour.IsAnyPointInside(poly2))
          AECManager.AddUnique(clippedChimney, baseChimney);
      }
    }
  }

  /// <summary>
  /// Treats the single chimney as the clipping object. It finds the rooms its footprint touches,
  /// refreshes roof, floor and ceiling intersections without forcing an update, and subtracts the
  /// chimney from those rooms and their internal claddings.
  /// </summary>
  private static void ClipChimneyToHoleInRoof(UpdateIntersectionArgs args, BaseChimney chimney)
  {
    if (chimney == null || !clippingOn)
      return;
    BEnvironment environment = args.Environment;
    AECManager.GetStoryFromFoil(((BaseObject) chimney).Document, ((BaseObject) chimney).Foil);
    // A one-element list, so the chimney can be passed where the collection-based clipping methods
    // expect a chimney list.
    BaseObjectCollList parentObject = new BaseObjectCollList();
    parentObject.Add((IBaseObject) chimney);
    BaseObjectCollList roofs = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseRoof), true);
    BaseObjectCollList ceilings = AECManager.PrivGetCeilingsCollList(environment, ObjectSearchScope.Document, null, true);
    BaseObjectCollList floors = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseFloor));
    BaseObjectCollList clippedRooms = new BaseObjectCollList();
    // Affected rooms are found before any intersection is recomputed, and the same list later
    // drives both the room clipping and the cladding lookup.
    AECManager.ClipRoom(environment, ObjectSearchScope.Document, null, AECManager.ClipObjectType.Chimney, parentObject, clippedRooms);
    AECManager.PrivUpdateRoofIntersections(args, roofs, false);
    // Floors go in as the first collection and this chimney in the chimney slot. The other
    // obstacle lists are null, and the trailing flags are false then true.
    AECManager.UpdateCeilingIntersection(args, floors, (BaseObjectCollList) null, parentObject, (BaseObjectCollList) null, (BaseObjectCollList) null, false, true);
    AECManager.PrivUpdateCeilingIntersections(args, ceilings, (BaseObjectCollList) null, (BaseObjectCollList) null, parentObject, false);
    AECManager.ClipRoom(args, clippedRooms, null, null, null, parentObject, false);
    BaseObjectCollList claddings = AECManager.GetInternalCladdings(environment, clippedRooms);
    AECManager.ClipInternalCladding(args, claddings, (BaseObjectCollList) null, (BaseObjectCollList) null, parentObject, (BaseObjectCollList) null, (BaseObjectCollList) null, false);
  }

  /// <summary>
  /// Rebuilds everything that sits on the document's chimneys other than this one, with forceUpdate
  /// set, so room volumes and cladding solids are reconstructed before the subtraction. The chimney
  /// itself is only used to find the rooms its footprint touches.
  /// </summary>
  private static void ClipUponChimney(UpdateIntersectionArgs args, BaseChimney chimney)
  {
    if (chimney == null || !clippingOn)
      return;
    BEnvironment environment = args.Environment;
    BaseObjectCollList objects = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseChimney));
    // The chimney being handled is removed from the obstacle list, so the forced rebuild subtracts
    // only the other chimneys.
    objects.Remove((IBaseObject) chimney);
    BaseObjectCollList baseObjectCollList1 = AECManager.PrivGetCeilingsCollList(environment, ObjectSearchScope.Document, null, true);
    // Only bearers of type UpstandBeam are gathered, and they are passed only to the floor
    // intersection update below.
    BaseObjectCollList baseObjectCollList2 = AECManager.GetBearersOfType(environment, ObjectSearchScope.Document, null, WallType.UpstandBeam);
    BaseObjectCollList objects1 = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseSupport));
    BaseObjectCollList baseObjectCollList3 = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseRoof), true);
    BaseObjectCollList objects2 = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseRoofWindow));
    BaseObjectCollList objects3 = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseFloor));
    BaseObjectCollList parentObject = new BaseObjectCollList();
    parentObject.Add((IBaseObject) chimney);
    BaseObjectCollList clippedRooms = new BaseObjectCollList();
    AECManager.ClipRoom(environment, ObjectSearchScope.Document, null, AECManager.ClipObjectType.Chimney, parentObject, clippedRooms);
    AECManager.PrivUpdateRoofIntersections(args, baseObjectCollList3, false);
    AECManager.UpdateCeilingIntersection(args, objects3, baseObjectCollList2, objects, objects1, baseObjectCollList3, true, true);
    AECManager.PrivUpdateCeilingIntersections(args, baseObjectCollList1, (BaseObjectCollList) null, baseObjectCollList3, objects, true);
    // Rooms are clipped after the roof and ceiling intersections are refreshed, so any ceiling
    // ClipSolid they subtract comes from that refresh.
    AECManager.ClipRoom(args, clippedRooms, baseObjectCollList1, baseObjectCollList3, objects1, objects, true);
    BaseObjectCollList claddings = AECManager.GetInternalCladdings(environment, clippedRooms);
    AECManager.ClipInternalCladding(args, claddings, baseObjectCollList1, objects2, objects, objects1, baseObjectCollList3, true);
  }

  /// <summary>
  /// Runs the forced rebuild against the other chimneys first, then the non-forced clip by this
  /// chimney. Reversing the order would let the forced rebuild of room volumes and claddings
  /// replace this chimney's cut.
  /// </summary>
  private static void ClipOverChimney(UpdateIntersectionArgs args, BaseChimney chimney)
  {
    if (chimney == null || !clippingOn)
      return;
    ClipUponChimney(args, chimney);
    ClipChimneyToHoleInRoof(args, chimney);
  }

  /// <summary>
  /// Fills clippedRooms with the rooms in scope that the given objects affect, and returns it. If
  /// objectList is null or empty the result is null. If no room is found, the empty room list from
  /// the search is returned instead of clippedRooms.
  /// </summary>
  private static BaseObjectCollList ClipRoom(BEnvironment environment, ObjectSearchScope scope, BaseObject reference, AECManager.ClipObjectType objectType, BaseObjectCollList objectList, BaseObjectCollList clippedRooms)
  {
    if (objectList == null || objectList.Count == 0)
      return (BaseObjectCollList) null;
    BaseObjectCollList objects = environment.GetObjects(scope, reference, typeof (BRoom));
    if (objects.Count == 0)
      return objects;
    switch (objectType)
    {
      case AECManager.ClipObjectType.Roof:
        foreach (BRoom baseRoom in objects)
        {
          // A room already flagged as clipped by a roof is taken without testing against the roof
          // solids.
          if (baseRoom.IsClippedByRoof())
          {
            AECManager.AddUnique(clippedRooms, baseRoom);
          }
          else
          {
            foreach (BaseRoof currObject in objectList)
            {
              // Each roof solid is built for this test alone and disposed right after the bounds
              // check. The check compares bounding boxes only, so a room can be taken even if its
              // volume never touches the roof.
              Solid roofSolid = AECManager.PrivGetRoofSolidFromActiveFoil(environment, currObject, eRoofSolidTyp.AboveConstructionLayer, true, false, false);
              if (roofSolid != null)
              {
                // The room's volume solid is created on demand so its bounds can be measured.
                if (baseRoom.VolumeSolid.IsEmpty)
                  baseRoom.CreateVolumeSolid();
                IBounds bounds1 = baseRoom.VolumeSolid.GetBounds();
                IBounds bounds2 = roofSolid.GetBounds();
                if (bounds1.IntersectsBounds(bounds2))
                  AECManager.AddUnique(clippedRooms, baseRoom);
                roofSolid.Dispose();
              }
            }
          }
        }
        break;
      case AECManager.ClipObjectType.Ceiling:
        foreach (BRoom reference1 in objects)
        {
          foreach (BaseCeiling baseCeiling in objectList)
          {
            if (baseCeiling.Contour.IsAnyPointInside(reference1.Contour))
              AECManager.AddUnique(clippedRooms, reference1);
          }
        }
        break;
      case AECManager.ClipObjectType.Chimney:
        foreach (BRoom baseRoom in objects)
        {
          foreach (BaseChimney currObject in objectList)
          {
            // Same footprint rectangle as in ClipChimney: width by depth around the chimney
            // origin, transformed by the chimney matrix.
            Poly2 poly2 = new Poly2();
            poly2.Points.Add(new Vector2(-currObject.Width / 2.0, -currObject.Depth / 2.0));
            poly2.Points.Add(new Vector2(currObject.Width / 2.0, -currObject.Depth / 2.0));
            poly2.Points.Add(new Vector2(currObject.Width / 2.0, currObject.Depth / 2.0));
            poly2.Points.Add(new Vector2(-currObject.Width / 2.0, currObject.Depth / 2.0));
            poly2.Transform(((BaseObject) currObject).Transformation.Matrix);
            if (baseRoom.Contour.IsAnyPointInside(poly2))
              AECManager.AddUnique(clippedRooms, baseRoom);
          }
        }
        break;
      case AECManager.ClipObjectType.Support:
        foreach (BRoom reference2 in objects)
        {
          foreach (BaseSupport currObject in objectList)
          {
            // Supports use the width and depth from SupportProps, cast to double, to build the
            // same kind of centred rectangle.
            Poly2 poly2 = new Poly2();
            poly2.Points.Add(new Vector2((double) -currObject.SupportProps.Width / 2.0, (double) -currObject.SupportProps.Depth / 2.0));
            poly2.Points.Add(new Vector2((double) currObject.SupportProps.Width / 2.0, (double) -currObject.SupportProps.Depth / 2.0));
            poly2.Points.Add(new Vector2((double) currObject.SupportProps.Width / 2.0, (double) currObject.SupportProps.Depth / 2.0));
            poly2.Points.Add(new Vector2((double) -currObject.SupportProps.Width / 2.0, (double) currObject.SupportProps.Depth / 2.0));
            poly2.Transform(((BaseObject) currObject).Transformation.Matrix);
            if (reference2.Contour.IsAnyPointInside(poly2))
              AECManager.AddUnique(clippedRooms, reference2);
          }
        }
        break;
    }
    return clippedRooms;
  }

  /// <summary>
  /// Subtracts obstacle solids from each room's volume and fires a changed event on rooms whose
  /// volume ends up different. Null or empty obstacle lists are skipped. With forceUpdate the
  /// volume is rebuilt first, so earlier subtractions are discarded.
  /// </summary>
  private static void ClipRoom(UpdateIntersectionArgs args, BaseObjectCollList clippedRooms, BaseObjectCollList ceilings, BaseObjectCollList roofs, BaseObjectCollList supports, BaseObjectCollList chimneys, bool forceUpdate)
  {
    if (clippedRooms == null || clippedRooms.Count == 0)
      return;
    args.ProgressNewSequence(ProgressTextType.ClippingElement, Strings.strRoomPlural, clippedRooms.Count);
    SolidCollList solidCollList1 = (SolidCollList) null;
    SolidCollList solidCollList2 = (SolidCollList) null;
    if (roofs != null && roofs.Count > 0)
    {
      // Roof solids and chimney clipping solids share solidCollList2, which is the only list this
      // method disposes at the end. Support solids and ceiling clip solids come from their owners
      // and are left alone.
      solidCollList2 = new SolidCollList(roofs.Count);
      foreach (BaseRoof currObject in roofs)
        solidCollList2.Add(AECManager.PrivGetRoofSolidFromActiveFoil(args.Environment, currObject, eRoofSolidTyp.AboveConstructionLayer, true, false, false));
    }
    if (supports != null && supports.Count > 0)
    {
      solidCollList1 = new SolidCollList(supports.Count);
      foreach (BaseSupport baseSupport in supports)
        solidCollList1.AddRange(baseSupport.Solids);
    }
    if (chimneys != null && chimneys.Count > 0)
    {
      if (solidCollList2 == null)
        solidCollList2 = new SolidCollList(chimneys.Count);
      foreach (IBaseObject baseObject in chimneys)
      {
        Solid solid = ((BaseChimney) baseObject).ClippingSolid;
        // A chimney clipping solid that is not computable is disposed at once and left out of the
        // subtraction.
        if (!solid.IsComputable)
          solid.Dispose();
        else
          solidCollList2.Add(solid);
      }
    }
    foreach (IBaseObject clippedRoom in clippedRooms)
    {
      BRoom room = (BRoom) clippedRoom;
      args.ProgressNextElement();
      // The volume is measured after any rebuild, so the change test compares against the freshly
      // built volume and not the previous clipped one.
      if (forceUpdate)
        room.CreateVolumeSolid();
      double volume = 0.0;
      if (room.VolumeSolid != null)
        volume = room.VolumeSolid.Volume();
      SolidCollList solidCollList3 = (SolidCollList) null;
      if (ceilings != null && ceilings.Count > 0)
      {
        foreach (IBaseObject baseObject in ceilings)
        {
          BaseCeiling baseCeiling = (BaseCeiling) baseObject;
          BStory storyFromFoil = AECManager.GetStoryFromFoil(((BaseObject) baseCeiling).Document, ((BaseObject) baseCeiling).Foil);
          // Only ceilings whose foil resolves to the room's story contribute their clip solid, and
          // only if that solid is non-null.
          if (storyFromFoil == room.Story && baseCeiling.ClipSolid != null)
          {
            if (solidCollList3 == null)
              solidCollList3 = new SolidCollList(ceilings.Count);
            solidCollList3.Add(baseCeiling.ClipSolid);
          }
        }
      }
      // Subtraction order is supports, then roofs and chimneys together, then same-story ceilings.
      if (solidCollList1 != null && room.VolumeSolid != null)
        room.VolumeSolid.SubtractSolids(solidCollList1);
      if (solidCollList2 != null && room.VolumeSolid != null)
        room.VolumeSolid.SubtractSolids(solidCollList2);
      if (solidCollList3 != null && room.VolumeSolid != null)
        room.VolumeSolid.SubtractSolids(solidCollList3);
      if (room.VolumeSolid != null)
      {
        double newVolume = room.VolumeSolid.Volume();
        // The volumes are compared for exact equality. For example, 30.0 before and 29.4 after a
        // chimney subtraction fires the event, while a subtraction that removes nothing leaves the
        // room quiet.
        if (volume != newVolume)
          room.FireChangedEvent(false);
      }
    }
    if (solidCollList2 == null)
      return;
    solidCollList2.ClearAndDispose();
  }

  /// <summary>
  /// Collects each distinct room that a segment of any wall side references. For each such room
  /// that has a floor, it readjusts the floor contour to the openings.
  /// </summary>
  private static void UpdateRoomFloors(BEnvironment environment, BaseObjectCollList walls)
  {
    BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
    foreach (BaseWall baseWall in walls)
    {
      foreach (object wallSide in baseWall.WallSides)
      {
        foreach (WallSegment segment in ((WallSide) wallSide).Segments)
        {
          BRoom reference = segment.Reference as BRoom;
          if (reference != null && !baseObjectCollList.Contains((IBaseObject) reference))
            baseObjectCollList.Add((IBaseObject) reference);
        }
      }
    }
    foreach (IBaseObject baseObject in baseObjectCollList)
    {
      BRoom bRoom = baseObject as BRoom;
      if (bRoom != null && bRoom.Floor != null)
      {
        // The floor is taken out of the view manager before its contour changes and inserted again
        // afterwards, the same bracket used around claddings below.
        environment.Document.ViewManRemove((BaseObject) bRoom.Floor, false);
        bRoom.Floor.AdjustContourToOpenings(true, null);
        environment.Document.ViewManInsert((BaseObject) bRoom.Floor, false);
      }
    }
  }

  /// <summary>
  /// Returns the claddings to clip for the given rooms, and creates or removes claddings as a side
  /// effect. A room gets a cladding only if it is clipped by a roof, has a floor, and that floor's
  /// BuildInternalCladding is set. Any other room loses an existing cladding, which is then not
  /// returned.
  /// </summary>
  private static BaseObjectCollList GetInternalCladdings(BEnvironment environment, BaseObjectCollList clippedRooms)
  {
    BaseObjectCollList baseObjectCollList = new BaseObjectCollList();
    foreach (IBaseObject clippedRoom in clippedRooms)
    {
      BRoom room = (BRoom) clippedRoom;
      if (room.IsClippedByRoof() && room.Floor != null && room.Floor.FloorProps.BuildInternalCladding)
      {
        if (room.Cladding == null)
          room.CreateCladding();
        baseObjectCollList.Add((IBaseObject) room.Cladding);
      }
      else if (room.Cladding != null)
        room.RemoveCladding();
    }
    return baseObjectCollList;
  }

  /// <summary>
  /// Clips each cladding against roof, support, chimney and same-story ceiling solids and cuts out
  /// the given roof windows. Each cladding sits outside the view manager while this runs. A failure
  /// on one cladding is logged and the loop moves on to the next.
  /// </summary>
  private static void ClipInternalCladding(UpdateIntersectionArgs args, BaseObjectCollList claddings, BaseObjectCollList ceilings, BaseObjectCollList windows, BaseObjectCollList chimneys, BaseObjectCollList supports, BaseObjectCollList roofs, bool forceUpdate)
  {
    if (claddings == null || claddings.Count == 0)
      return;
    args.ProgressNewSequence(ProgressTextType.ClippingElement, Strings.strInternalCladding, claddings.Count);
    Torvolio.CySolid.Collections.SolidCollList solidCollList1 = (Torvolio.CySolid.Collections.SolidCollList) null;
    Torvolio.CySolid.Collections.SolidCollList solidCollList2 = (Torvolio.CySolid.Collections.SolidCollList) null;
    Torvolio.CySolid.Collections.SolidCollList solidCollList3 = new Torvolio.CySolid.Collections.SolidCollList();
    if (roofs != null && roofs.Count > 0)
    {
      // Each roof contributes two solids, one above the internal cladding and one below the top
      // side of the cladding layer, hence a capacity of twice the roof count.
      solidCollList2 = new Torvolio.CySolid.Collections.SolidCollList(roofs.Count * 2);
      foreach (IBaseObject currObject in roofs)
      {
        BaseRoof baseRoof = (BaseRoof) currObject;
        Torvolio.CySolid.Solid roofSolid1 = AECManager.PrivGetRoofSolidFromActiveFoil(args.Environment, baseRoof, eRoofSolidTyp.AboveInternalCladding, true, true, true);
        solidCollList2.Add(roofSolid1);
        Torvolio.CySolid.Solid roofSolid2 = AECManager.PrivGetRoofSolidFromActiveFoil(args.Environment, baseRoof, eRoofSolidTyp.BelowTopSideOfIntenalCladdingLayer, true, true, true);
        solidCollList2.Add(roofSolid2);
        Poly3List surfaces = baseRoof.GetSurfaces(RoofStyleBaseProperties.RoofSurfaceFlags.All);
        if (surfaces != null)
        {
          Poly2List poly2List = new Poly2List();
          foreach (Poly3 polygonArray in surfaces)
          {
            // Each roof surface is flattened onto the Z axis. Flattened surfaces with an area of
            // 1E-05 or less, such as vertical faces, are dropped before sweeping.
            Poly2 poly2 = new Poly2(polygonArray, AxisType.Z);
            if (poly2.Area > 1E-05)
              poly2List.Add(poly2);
          }
          foreach (Poly2 polygon in poly2List)
          {
            Torvolio.CySolid.Solid solid = new Torvolio.CySolid.Solid();
            // Each footprint is swept by (0, 0, 100) into a prism. solidCollList3 is then used
            // only to trim copies of the cladding solids, and it is disposed at the end.
            solid.Sweep(new Poly3(polygon), new Vector3(0.0, 0.0, 100.0));
            solidCollList3.Add(solid);
          }
        }
      }
    }
    if (supports != null && supports.Count > 0)
    {
      solidCollList1 = new Torvolio.CySolid.Collections.SolidCollList(supports.Count);
      foreach (BaseSupport baseSupport in supports)
        solidCollList1.AddRange(baseSupport.Solids);
    }
    if (chimneys != null && chimneys.Count > 0)
    {
      if (solidCollList2 == null)
        solidCollList2 = new Torvolio.CySolid.Collections.SolidCollList(chimneys.Count);
      foreach (IBaseObject baseObject in chimneys)
      {
        Torvolio.CySolid.Solid solid = ((BaseChimney) baseObject).ClippingSolid;
        if (!solid.IsComputable)
          solid.Dispose();
        else
          solidCollList2.Add(solid);
      }
    }
    foreach (IBaseObject baseObject in claddings)
    {
      BaseInternalCladding baseInternalCladding = (BaseInternalCladding) baseObject;
      args.ProgressNextElement();
      args.Document.ViewManRemove((BaseObject) baseInternalCladding, false);
      try
      {
        if (forceUpdate)
          baseInternalCladding.ConstructSolidGeometry();
        // Copies are made only when the cladding's room is not inside a roof. For a room inside a
        // roof, solidCollList4 stays null and the footprint step is skipped.
        Torvolio.CySolid.Collections.SolidCollList solidCollList4 = !baseInternalCladding.Room.IsInsideRoof() ? new Torvolio.CySolid.Collections.SolidCollList() : (Torvolio.CySolid.Collections.SolidCollList) null;
        if (solidCollList4 != null && baseInternalCladding.Solids.Count > 0)
        {
          for (int index = 0; index < baseInternalCladding.Solids.Count; ++index)
            solidCollList4.Add(new Torvolio.CySolid.Solid(baseInternalCladding.Solids[index]));
          // Subtraction failures are logged, and the copies are then discarded so that no partly
          // subtracted copy is used.
          try
          {
            // Every roof-footprint prism is subtracted from every copy. What remains of the copies
            // lies outside all roof footprints, and that remainder is what the cladding is later
            // clipped against.
            for (int index = 0; index < solidCollList4.Count; ++index)
            {
              foreach (Torvolio.CySolid.Solid solid in solidCollList3)
                solidCollList4[index].SubtractSolid(solid);
            }
          }
          catch (Exception ex)
          {
            Logging.Log((object) null, ex);
            solidCollList4.ClearAndDispose();
          }
        }
        Torvolio.CySolid.Collections.SolidCollList solidCollList6 = (Torvolio.CySolid.Collections.SolidCollList) null;
        if (ceilings != null && ceilings.Count > 0)
        {
          foreach (IBaseObject ceilingObject in ceilings)
          {
            BaseCeiling baseCeiling = (BaseCeiling) ceilingObject;
            BStory storyFromFoil = AECManager.GetStoryFromFoil(((BaseObject) baseCeiling).Document, ((BaseObject) baseCeiling).Foil);
            // Ceilings count only when their foil resolves to the story of the cladding's room and
            // they have a clip solid.
            if (storyFromFoil == baseInternalCladding.Room.Story && baseCeiling.ClipSolid != null)
            {
              if (solidCollList6 == null)
                solidCollList6 = new Torvolio.CySolid.Collections.SolidCollList(ceilings.Count);
              solidCollList6.Add(baseCeiling.ClipSolid);
            }
          }
        }
        // After a failed subtraction above, this list is empty, so no clip is made with it. It is
        // still disposed in the finally block.
        if (solidCollList4 != null)
        {
          try
          {
            for (int index = 0; index < solidCollList4.Count; ++index)
            {
              if (solidCollList4[index].Area() < 1E-05)
              {
                // The post-decrement takes the current element and then steps the index back, so
                // after the removal the loop's increment revisits the same slot. For example, with
                // [a (area 0), b] at index 0, a is removed and index 0 next holds b.
                Torvolio.CySolid.Solid emptySolid = solidCollList4[index--];
                solidCollList4.Remove(emptySolid);
                emptySolid.Dispose();
              }
            }
            // A failed clip against the footprint remainder is ignored, and the other clipping
            // steps below still run.
            if (solidCollList4.Count > 0)
              baseInternalCladding.ClipAgainstSolids(solidCollList4);
          }
          catch (Exception)
          {
          }
          finally
          {
            solidCollList4.ClearAndDispose();
          }
        }
        // Clipping order is the footprint remainder, then supports, then roofs and chimneys, then
        // ceilings, and finally roof-window openings.
        if (solidCollList1 != null)
          baseInternalCladding.ClipAgainstSolids(solidCollList1);
        if (solidCollList2 != null)
          baseInternalCladding.ClipAgainstSolids(solidCollList2);
        if (solidCollList6 != null)
          baseInternalCladding.ClipAgainstSolids(solidCollList6);
        if (windows != null)
        {
          foreach (IBaseObject windowObject in windows)
          {
            BaseRoofWindow baseRoofWindow = (BaseRoofWindow) windowObject;
            baseInternalCladding.CutOutOpening(baseRoofWindow);
          }
        }
      }
      catch (Exception ex)
      {
        Logging.Log((object) null, ex);
      }
      finally
      {
        // Reinsertion runs in finally, so a cladding is returned to the view manager even when its
        // clipping throws.
        args.Document.ViewManInsert((BaseObject) baseInternalCladding, false);
      }
    }
    if (solidCollList2 != null)
      solidCollList2.ClearAndDispose();
    if (solidCollList3 == null)
      return;
    solidCollList3.ClearAndDispose();
  }

  /// <summary>
  /// Gathers all roofs, internal claddings, ceilings, chimneys, roof windows and rooms in the
  /// document and hands them to UpdateInternalCladdingIntersection. The two roof solid lists, above
  /// and below the cladding layer, are built only when at least one roof exists, and are passed as
  /// null otherwise.
  /// </summary>
  private static void ClipInternalCladding(UpdateIntersectionArgs args)
  {
    Torvolio.CySolid.Collections.SolidCollList solidCollList1 = (Torvolio.CySolid.Collections.SolidCollList) null;
    Torvolio.CySolid.Collections.SolidCollList solidCollList2 = (Torvolio.CySolid.Collections.SolidCollList) null;
    BEnvironment environment = args.Environment;
    BaseObjectCollList objects1 = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseRoof), true);
    BaseObjectCollList objects2 = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseInternalCladding));
    BaseObjectCollList objects3 = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseCeiling));
    BaseObjectCollList objects4 = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseChimney));
    BaseObjectCollList objects5 = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseRoofWindow));
    BaseObjectCollList objects6 = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BRoom));
    if (objects1.Count > 0)
    {
      solidCollList1 = AECManager.PrivGetRoofSolidCollListFromActiveFoil(environment, ObjectSearchScope.Document, eRoofSolidTyp.AboveInternalCladding, true, true, true);
      solidCollList2 = AECManager.PrivGetRoofSolidCollListFromActiveFoil(environment, ObjectSearchScope.Document, eRoofSolidTyp.BelowTopSideOfIntenalCladdingLayer, true, true, true);
    }
    AECManager.UpdateInternalCladdingIntersection(args, objects2, objects3, objects5, objects6, objects4, solidCollList1, solidCollList2);
  }

  /// <summary>
  /// Reclips one cladding and its room with forceUpdate set. Ceilings and supports are taken from
  /// the cladding's story only, while roofs, chimneys and roof windows come from the whole
  /// document.
  /// </summary>
  private static void ClipInternalCladding(UpdateIntersectionArgs args, BaseInternalCladding cladding)
  {
    if (cladding == null || !clippingOn)
      return;
    BEnvironment environment = args.Environment;
    BStory storyFromFoil = AECManager.GetStoryFromFoil(((BaseObject) cladding).Document, ((BaseObject) cladding).Foil);
    BaseObjectCollList parentObject1 = new BaseObjectCollList();
    parentObject1.Add((IBaseObject) cladding.Room);
    BaseObjectCollList parentObject2 = new BaseObjectCollList();
    parentObject2.Add((IBaseObject) cladding);
    BaseObjectCollList ceilings = AECManager.PrivGetCeilingsCollList(environment, ObjectSearchScope.GivenObject, storyFromFoil, true);
    BaseObjectCollList roofs = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseRoof), true);
    BaseObjectCollList supports = environment.GetObjects(ObjectSearchScope.GivenObject, (BaseObject) storyFromFoil, typeof (BaseSupport));
    BaseObjectCollList chimneys = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseChimney));
    BaseObjectCollList windows = environment.GetObjects(ObjectSearchScope.Document, (BaseObject) null, typeof (BaseRoofWindow));
    // The room is clipped before its cladding, both against the same ceilings, roofs, supports and
    // chimneys.
    AECManager.ClipRoom(args, parentObject1, ceilings, roofs, supports, chimneys, true);
    AECManager.ClipInternalCladding(args, parentObject2, ceilings, windows, chimneys, supports, roofs, true);
  }

  /// <summary>
  /// For a solid-subtraction mutator, registers its references, then brackets its targets in a
  /// geometry mutation update with no work between the initialize and finalize calls. Other mutator
  /// types, a false clippingOn or a null target set end the method early.
  /// </summary>
  private static void InitUpdate(UpdateIntersectionArgs args, IMutatorObject m)
  {
    if (!clippingOn || !(m is BaseSolidSubtraction baseSolidSubtraction))
      return;
    // References are added before targets are collected. FinalizeUpdate collects first and removes
    // afterwards.
    Mutation.AddMutatorReferences((IMutatorObject) baseSolidSubtraction);
    BaseObjectCollList collection = Mutation.CollectMutatorTargets((IMutatorObject) baseSolidSubtraction);
    if (collection == null)
      return;
    BaseObjectCollList old = ((BaseObject) baseSolidSubtraction).Document.InitializeMutationUpdate(collection, BaseObjectEventDescription.Geometry);
    ((BaseObject) baseSolidSubtraction).Document.FinalizeMutationUpdate(collection, old);
  }

  private static void FinalizeUpdate(UpdateIntersectionArgs args, IMutatorObject m)
  {
    if (!clippingOn || !(m is BaseSolidSubtraction baseSolidSubtraction))
      return;
    // Targets are collected while the references are still registered, and removed just
    // afterwards. A null target set returns only after that removal.
    BaseObjectCollList collection = Mutation.CollectMutatorTargets((IMutatorObject) baseSolidSubtraction);
    Mutation.RemoveMutatorReferences((IMutatorObject) baseSolidSubtraction);
    if (collection == null)
      return;
    BaseObjectCollList baseObjectCollList = new BaseObjectCollList(collection.Count);
    foreach (IBaseObject baseObject in collection)
    {
      // Only targets that report HasBeenMutated are rebuilt, but the whole target set is passed to
      // the mutation update.
      if (baseObject is IMutatorTarget mutatorTarget && mutatorTarget.HasBeenMutated)
        baseObjectCollList.Add((IBaseObject) mutatorTarget);
    }
    BaseObjectCollList old = ((BaseObject) baseSolidSubtraction).Document.InitializeMutationUpdate(collection, BaseObjectEventDescription.Mutation);
    // Rebuilding happens between the initialize and finalize calls, with the old state captured by
    // the initialize call handed back to the finalize call.
    foreach (IBaseObject baseObject in baseObjectCollList)
    {
      if (baseObject is IMutatorTarget mutatorTarget)
        mutatorTarget.RebuildForMutation();
    }
    ((BaseObject) baseSolidSubtraction).Document.FinalizeMutationUpdate(collection, old);
  }
  #endregion
}
