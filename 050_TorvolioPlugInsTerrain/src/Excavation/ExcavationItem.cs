/*
 * Bundles one excavation entry for display: the owning object's Guid, an intersection solid and a
 * main solid, a type, a name, an area and a volume taken once from the intersection solid when the
 * item is built. The properties page tags tree nodes with these items and colors and hides their
 * Node and MainNode.
 */
using System;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyMath;
using Torvolio.CySolid;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.Terrain.Resources;
namespace Torvolio.PlugIns.Terrain.Excavation
{
  internal class ExcavationItem
  {
    public Guid ParentGuid { get; private set; }

    internal string NameAndVolume
    {
      get;
    }

    internal string Name
    {
      get;
    }

    internal Solid MainSolid
    {
      get;
    }

    internal Solid IntersectionSolid
    {
      get;
    }

    internal Type ExcavationType
    {
      get;
    }

    internal double Volume
    {
      get;
    }

    internal double Area
    {
      get;
    }

    internal bool IsBasePlate { get; set; }
    internal ISceneNode Node { get; set; }
    internal ISceneNode MainNode { get; set; }

    internal ExcavationItem(Guid parentGuid, Solid interSectionSolid, Type excavationSectionType, Solid mainSolid, string name, double area)
    {
      this.ParentGuid = parentGuid;
      NameAndVolume = name;
      Name = name;
      IntersectionSolid = interSectionSolid;
      ExcavationType = excavationSectionType;
      MainSolid = mainSolid;
      // A null intersection solid gives a volume of 0, so such an item adds nothing to the volume
      // totals the page sums.
      Volume = interSectionSolid?.Volume() ?? 0.0;
      Area = area;
    }
  }
}
