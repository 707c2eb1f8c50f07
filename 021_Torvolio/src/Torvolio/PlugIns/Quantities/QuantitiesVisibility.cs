using System;
using System.Runtime.Serialization;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyCore.Serialization;

namespace Torvolio.PlugIns.Quantities
{
  [Serializable()]
  public abstract class QuantitiesVisibility : ICloneable, ISerializable
  {
    private const int s_CurrentDataVersion = 1;

    private Type m_baseObjectType;
    private int m_subTypeIndex;
    private int m_groupID;
    private bool m_Visible;
    private QuantitiesType m_quantitiesType;

    private int m_DataVersion;

    [Flags()]
    public enum DrawingFlags : int
    {
        None = 0,
        DrawInTopViews = 1,
        DrawInSections = 2,
        DrawIn3DViews = 4
    }; 

    /// <summary> 
    /// specifies the localized namestring for a type or a subtype.
    /// this string must be set by all derived classes.
    /// </summary>
    protected string subTypeName;
    
    protected DrawingFlags drawingFlags;

    /// <summary> anyone using that object type automatically becomes transparent</summary>
    protected TypeList objectsToBeTransparent = new TypeList();

    /// <summary>anyone using that object type automatically becomes invisible</summary>
    protected TypeList objectsToBeInvisible = new TypeList();

    /// <summary>
    /// constructor
    /// </summary>
    /// <param name="baseObjectType"></param>
    /// <param name="subTypeIndex"></param>
    /// <param name="groupID"></param>
    /// <param name="quantitiesType"></param>
    public QuantitiesVisibility(Type baseObjectType, int subTypeIndex, int groupID, QuantitiesType quantitiesType)
    {
      this.m_baseObjectType = baseObjectType;
      this.m_subTypeIndex = subTypeIndex;
      this.m_groupID = groupID;
      // New visibilities start hidden and drawn in every view kind until the user enables them.
      this.m_Visible = false;
      this.m_quantitiesType = quantitiesType;
      //this is the defautl dataversion - by calling constructors from derived classes we'll use a higher version
      this.m_DataVersion = s_CurrentDataVersion;
      drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawInSections | DrawingFlags.DrawIn3DViews;
    }

    public QuantitiesVisibility(QuantitiesVisibility source)
    {
      if (source == null)
      {
        throw new BaseArgumentNullException("source");
      }
      this.m_baseObjectType = source.m_baseObjectType;
      this.m_subTypeIndex = source.m_subTypeIndex;
      this.subTypeName = source.subTypeName;
      this.m_groupID = source.m_groupID;
      this.m_Visible = source.m_Visible;
      this.m_quantitiesType = source.m_quantitiesType;
      this.m_DataVersion = source.m_DataVersion;
      drawingFlags = source.drawingFlags;
    }

    /// <summary> deserialization constructor</summary>
    protected QuantitiesVisibility(SerializationInfo info, StreamingContext context)
    {
      string bobj = info.GetString("BaseObjectType");
      // Stored type names are updated to the current namespace before resolving; an unknown name
      // yields a null type.
      this.m_baseObjectType = Type.GetType(Torvolio.PrilaZo.Serialization.Util.UpdateNamespace(bobj));
      this.m_subTypeIndex = info.GetInt32("SubTypeIndex");
      this.subTypeName = info.GetString("SubTypeName");
      this.m_groupID = info.GetInt32("GroupID");
      this.m_Visible = info.GetBoolean("Visible");
      this.m_quantitiesType = (QuantitiesType)info.GetValue("QuantitiesType", typeof(QuantitiesType));

      drawingFlags = DrawingFlags.DrawInTopViews | DrawingFlags.DrawInSections | DrawingFlags.DrawIn3DViews;
      SerializationContext sc = context.Context as SerializationContext;
      // Data version and drawing flags exist only in document files of format 0.2 or later; older
      // files keep the default of drawing in every view kind.
      if (sc != null && sc.CurrentLoader is DocumentLoader)
      {
        if (sc.FileVersionHigh > 0 || sc.FileVersionLow >= 2)
        {
          //we have to load the dataversion and remember it, updating it when saving accordingly
          //so we will not loose any information no matter what we read and save
          m_DataVersion = info.GetInt32("DataVersion");
          drawingFlags = (DrawingFlags)info.GetValue("DrawingFlags", typeof(DrawingFlags));
        }
      }
    }

    public Type BaseObjectType
    {
      get { return m_baseObjectType; }
    }

    public string BaseObjectName
    {
      get { return Application.GetRegisteredBaseObjectName(m_baseObjectType); }
    }

    public int SubTypeIndex
    {
      get { return m_subTypeIndex; }
    }

    public string SubTypeName
    {
      get { return subTypeName; }
    }

    public int GroupID
    {
      get { return m_groupID; }
    }

    public int GroupIndex
    {
      // GroupIndex returns the same value as GroupID.
      get { return m_groupID; }
    }

    public bool Visible
    {
      get { return m_Visible; }
      set { m_Visible = value; }
    }

    public QuantitiesType QuantitiesType
    {
      get { return m_quantitiesType; }
    }

    public string VisibilityID
    {
      get
      {
        return string.Format("{0}:{1}", m_baseObjectType, m_subTypeIndex);
      }
    }
    
    public TypeList ObjectsToBeTransparent
    {
      get { return objectsToBeTransparent; }
    }

    public TypeList ObjectsToBeInvisible
    {
      get { return objectsToBeInvisible; }
    }

    public DrawingFlags DrawFlags
    {
      get { return drawingFlags; }
    }

    protected int DataVersion
    {
      get { return m_DataVersion; }
      set
      {
        // The version only ever grows, so a derived class that has set a higher version is not
        // lowered by a base call.
        m_DataVersion = Math.Max(m_DataVersion, value);
      }
    }

    public abstract object[] Params
    {
      get;
    }

    public abstract object Clone();

    /// <summary>Gets the Data of a Serialized Object and Puts it in Stream</summary>
    /// <param name="info"> </param>
    /// <param name="context"> </param>
    public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // Setting 1 keeps any higher version a derived class or the loaded file already recorded.
      DataVersion = 1;

      info.AddValue("BaseObjectType", Torvolio.PrilaZo.Serialization.Util.GetSmartTypeDescription(m_baseObjectType));
      info.AddValue("SubTypeIndex", m_subTypeIndex);
      info.AddValue("SubTypeName", subTypeName);
      info.AddValue("GroupID", m_groupID);
      info.AddValue("Visible", m_Visible);
      info.AddValue("QuantitiesType", m_quantitiesType);
      info.AddValue("DataVersion", this.m_DataVersion);
      info.AddValue("DrawingFlags", drawingFlags);
    }

    public override bool Equals(object obj)
    {
      if (obj == null)
      {
        return false;
      }
      QuantitiesVisibility right = obj as QuantitiesVisibility;
      if (right == null)
      {
        return false;
      }
      // Two visibilities are equal if they share base object type, subtype index and visibility state.
      return (this.m_baseObjectType == right.m_baseObjectType && this.m_subTypeIndex == right.m_subTypeIndex && this.m_Visible == right.m_Visible);
    }

    public override int GetHashCode()
    {
      // The hash includes Visible, matching the visibility part of Equals; the base object type
      // must not be null here.
      return (this.m_baseObjectType.GetHashCode() ^ this.m_subTypeIndex.GetHashCode() ^ this.m_Visible.GetHashCode());
    }

    public override string ToString()
    {
      return string.Format("{0} ({1})", BaseObjectName, subTypeName);
    }

    public static bool operator ==(QuantitiesVisibility left, QuantitiesVisibility right)
    {
      // Reference equality first lets two nulls compare equal without calling Equals.
      if (object.ReferenceEquals(left, right))
      {
        return true;
      }
      if ((object)left == null || (object)right == null)
      {
        return false;
      }
      return left.Equals(right);
    }

    public static bool operator !=(QuantitiesVisibility left, QuantitiesVisibility right)
    {
      return (left == right) == false;
    }
  }
}
