/*
 * Pairs a quantity node with the model object it describes. `ProjectTreeView` stores these in the
 * Tag of building, story and element nodes.
 */
using Torvolio.CyCore;
using Torvolio.PlugIns.QuantitySurvey.QuantityElements;
namespace QuantitySurveyTreeViews
{
  class QuantityNodeTag
  {
    internal QuantityNodeTag(IQuantityNode qualNode, IBaseObject baseObj)
    {
      QualNode = qualNode;
      BaseObj = baseObj;
    }
    internal IQuantityNode QualNode { get; set; }
    internal IBaseObject BaseObj { get; set; }
  }
}
