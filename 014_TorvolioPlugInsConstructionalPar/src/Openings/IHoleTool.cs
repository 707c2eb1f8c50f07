/*
 * Lets an opening tool expose the constructional element it is currently inserting.
 */
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;

namespace Torvolio.PlugIns.ConstructionalParts.Openings
{
  public interface IHoleTool
  {
    BConstructionalElement CurrentInsertionObject
    {
      get;
      set;
    }
  }
}
