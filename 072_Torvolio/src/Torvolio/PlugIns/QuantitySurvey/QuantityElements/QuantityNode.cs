/*
 * Shared base for every quantity node. It stores the measured element type and the parent type it
 * is listed under, the measured values and formulas, and two outputs: labelled display rows and
 * detail entries for export. GetQuantities reads length, area and volume from whichever provider
 * interfaces the element implements. Subclasses call it, then override or add values, append rows,
 * and later emit export features in CreateElementInfo. All number formatting goes through
 * CreateUnitFromValue, using the configured unit for each kind of value and the AddUnit flag.
 */
using System;
using System.Collections.Generic;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Quantities;
using Torvolio.PlugIns.QuantitySurvey.BaseInformation;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.QuantitySurvey.QuantityElements
{
  public abstract class QuantityNode
  {
    /// <summary>
    /// Parent element type, such as a story or environment, under which this node's elements are
    /// listed.
    /// </summary>
    private readonly Type parentType;
    /// <summary>
    /// Element type this node measures; FindNodeByType and GetName rely on it.
    /// </summary>
    private readonly Type type;
    /// <summary>
    /// string properties of the element
    /// </summary>
    private readonly List<ElementInfo> outDataList;

    /// <summary>
    /// element name(optional); by default BaseObject name is used
    /// </summary>
    protected string name;

    /// <summary>
    /// detailed information about quantity elements to export; external quantity plugins can add information to this list
    /// </summary>
    public List<AnyBaseInformation> detailsInformationList;

    /// <summary>
    /// Set to false by the constructor, so formatted values omit the unit token until a caller sets
    /// it.
    /// </summary>
    public bool AddUnit;

    /// <summary>
    /// Length of the element
    /// </summary>
    protected double length;

    /// <summary>
    /// Height of the element(wall height, story height, ...)
    /// </summary>
    protected double height;

    /// <summary>
    /// Width of the element
    /// </summary>
    protected double width;

    /// <summary>
    /// Area of the element
    /// </summary>
    protected double area;

    /// <summary>
    /// Volume of the element
    /// </summary>
    protected double volume;

    /// <summary>
    /// the formula of the length quantity
    /// </summary>
    protected string lengthFormula;

    /// <summary>
    /// the formula of the area quantity
    /// </summary>
    protected string areaFormula;

    /// <summary>
    /// the formula of the volume quantity
    /// </summary>
    protected internal string volumeFormula;

    /// <summary>
    /// base name(without namespace)
    /// </summary>
    protected string baseName;

    protected List<string> showElementInfoList;

    protected QuantityNode(Type e, Type f)
    {
      outDataList = new List<ElementInfo>();
      showElementInfoList = new List<string>();
      type = e;
      parentType = f;
      // Registered name of the measured type, read once here and exposed as BaseName.
      baseName = Application.GetRegisteredBaseObjectName(e);
      AddUnit = false;
    }

    public Type ParentType
    {
      get { return parentType; }
    }

    public virtual string AreaExpression
    {
      get { return ResourceHelper.GetString("strArea"); }
    }

    public virtual string LengthExpression
    {
      get
      {
        return ResourceHelper.GetString("strLength");
      }
    }

    public virtual string DepthExpression
    {
      get { return ResourceHelper.GetString("strDepth"); }
    }

    public virtual void CreateElementInfo(List<AnyBaseInformation> detInfoList)
    {
      var detailInfo = new ElementInfo(name);
      OutDataList.Add(detailInfo);
    }

    public virtual void AppendElementInfo(string text, string content, UnitType uTyp)
    {
      var info = new ElementInfo(text, content, uTyp);
      OutDataList.Add(info);
    }

    public virtual void AppendElementInfo(string text, string content)
    {
      var info = new ElementInfo(text, content);
      OutDataList.Add(info);
    }

    /// <summary>
    /// Each provider interface is checked separately, so an element may fill any subset of the
    /// values, and missing ones keep their previous values. Formulas are only replaced when a
    /// result object is returned.
    /// </summary>
    public virtual void GetQuantities(IBaseObject element)
    {
      var lengthable = element as ILengthProvider;
      if (lengthable != null)
      {
        length = lengthable.GetLength();
        var lengthResult = lengthable.GetLengthResult();
        if (lengthResult != null)
          lengthFormula = lengthResult.Formula;
      }

      var areaable = element as IAreaProvider;
      if (areaable != null)
      {
        area = areaable.GetArea();
        var areaResult = areaable.GetAreaResult();
        if (areaResult != null)
        {
          areaFormula = areaResult.Formula;

          // For walls, a zero or negative area triggers one rebuild with both flags false,
          // followed by a second read. The stored area then comes from the result rather than from
          // GetArea, even if it is still zero.
          if ((element as BaseWall) != null)
          {
            if (areaResult.Area <= 0)
            {
              (element as BaseWall).Rebuild(false, false);
              areaResult = areaable.GetAreaResult();
            }
            area = areaResult.Area;
          }
        }
      }

      var volumeable = element as IVolumeProvider;
      if (volumeable == null)
        return;

      volume = volumeable.GetVolume();
      var volumeResult = volumeable.GetVolumeResult();
      if (volumeResult != null)
        volumeFormula = volumeResult.Formula;
    }

    public List<ElementInfo> OutDataList
    {
      get { return outDataList; }
    }

    /// <summary>
    /// Appends the area (unless emptyFlag is 2) and the volume (unless emptyFlag is 1) of the element.
    /// </summary>
    /// <param name="emptyFlag"></param>
    internal void AppendAreaAndVolumeInfo(int emptyFlag)
    {
      ElementInfo elementInfo;
      // Only positive values are shown. An emptyFlag of 1 hides volume, 2 hides area, and any
      // other value shows both; for example, area 12 and volume 0 with flag 0 adds only the area
      // row.
      if (area > 0 && emptyFlag != 2)
      {
        elementInfo = new ElementInfo(AreaExpression, CreateUnitFromValue(area, UnitType.Area, AddUnit));
        OutDataList.Add(elementInfo);
      }
      if (volume > 0 && emptyFlag != 1)
      {
        elementInfo = new ElementInfo(ResourceHelper.GetString("strVolume"), CreateUnitFromValue(volume, UnitType.Volume, AddUnit));
        OutDataList.Add(elementInfo);
      }
    }

    public string AreaFormula
    {
      get { return areaFormula; }
    }

    public virtual string GetName(IBaseObject element)
    {
      // Falls back to the registered type name when no name was set or the name is empty.
      return string.IsNullOrEmpty(name) ? Application.GetRegisteredBaseObjectName(type) : name;
    }

    static internal IQuantityNode FindNodeByType(List<IQuantityNode> quantityNodes, Type type)
    {
      // Entries that are not QuantityNode are skipped, and List.Find returns null when nothing
      // matches. This method matches the measured element type, while FindNodeByQuantityType
      // matches the node's own runtime class exactly, excluding subclasses.
      return quantityNodes.Find(qn => (qn as QuantityNode) == null ? false : type == (qn as QuantityNode).type);
    }

    static internal IQuantityNode FindNodeByQuantityType(List<IQuantityNode> quantityNodes, Type quantityType)
    {
      return quantityNodes.Find(
        qn => (qn as QuantityNode) == null ? false : quantityType == (qn as QuantityNode).GetType());
    }

    public Type Type
    {
      get { return type; }
    }

    public string BaseName
    {
      get { return baseName; }
    }

    public List<AnyBaseInformation> DetailsInformationList
    {
      get
      {
        return detailsInformationList;
      }
    }

    protected string CreateUnitFromValue(double value, UnitType unitType, bool addUnitToken)
    {
      try
      {
        // The configured unit table is indexed by the unit type's integer value.
        Unit myUnit = ((Unit)GlobalConfig.Units[(int)unitType].Clone());
        return myUnit.FormatValue(value, addUnitToken);
      }
      catch (Exception)
      {
        // Any exception falls back to two decimals without a unit; for example, 3.14159 becomes
        // "3.14".
        return value.ToString("0.00");
      }
    }

  }
}
