/*
 * Describes a mounting part as a parts-list article, adding a mounting system name and a second
 * width to the base article. Only Width2 is serialized, under the key "Width2". MountingSystem is
 * carried over only by the copy constructor used by Clone.
 */
using System.Data;
using System.Runtime.Serialization;
using Torvolio.PrilaZo.Attributes;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
  /// <summary>
  /// Mounting Article of AbstractMountingSystemObject
  /// </summary>
  [System.Serializable, ClassVersion(1)]
  public sealed class MountingArticle : PlantBaseArticle
  {
    ///Member
    private string m_mountingSystem;
    private double width;

    //version increasing
    const int CLASS_VERSION = 1;

    public MountingArticle(DataRow dataRow)
      : base(dataRow)
    {
    }

    public MountingArticle(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      try
      {
        // If the key is missing, the exception is swallowed and width stays 0.
        this.width = info.GetDouble("Width2");
      }
      catch
      {
      }
    }

    public MountingArticle(MountingArticle source) : base(source)
    {
      this.m_mountingSystem = source.m_mountingSystem;
      // This copy constructor is the only place where MountingSystem is passed on to another
      // instance.
      this.width = source.width;
    }

    public string MountingSystem
    {
      get { return this.m_mountingSystem; }
      set { this.m_mountingSystem = value; }
    }

    public double Width2
    {
      get { return this.width; }
      set { width = value; }
    }

    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      //serialize our object as well
      info.AddValue("Width2", width);

      //serialize parent stuff now
      base.GetObjectData(info, context);
    }

    public override object Clone()
    {
      return new MountingArticle( this );
    }
  }
}
