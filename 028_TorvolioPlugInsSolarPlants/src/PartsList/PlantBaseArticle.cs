using System;
using System.Data;
using System.Runtime.Serialization;
using Torvolio.CyCore.Export;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Collections;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
  /// <summary>
  /// Base article for AbstractSolarPlant
  /// Member of abstract article for Mounting and Module which har their
  /// own objects in the plugin
  /// </summary>
  [Serializable, ClassVersion(5)]
  public class PlantBaseArticle : BaseArticle, ISerializable, ICloneable
  {
    #region Members

    private string m_sceneObject;
    private int m_polyCount;
    private string m_imageName;

    //version increasing
    const int CLASS_VERSION = 5;

    #endregion

    #region Construction

    /// <summary>
    /// Column layout: 0-3 paths, 4 name, 5 number, 6 description, 7 amount, 8 unit type, 9-11
    /// depth, length, height.
    /// </summary>
    internal PlantBaseArticle( DataRow dataRow )
    {
      this.paths = new BaseList<string>();
      // Empty path columns are skipped, so paths can hold 0 to 4 entries.
      if (dataRow[0].ToString() != System.String.Empty)
        this.paths.Add(dataRow[0].ToString());
      if (dataRow[1].ToString() != System.String.Empty)
        this.paths.Add(dataRow[1].ToString());
      if (dataRow[2].ToString() != System.String.Empty)
        this.paths.Add(dataRow[2].ToString());
      if (dataRow[3].ToString() != System.String.Empty)
        this.paths.Add(dataRow[3].ToString());

      //assign different members from data table
      this.articleName = dataRow[4].ToString();
      this.articleNumber = dataRow[5].ToString();
      this.description = dataRow[6].ToString();
      //set default value to 1 if not defined
      if (!double.TryParse(dataRow[7].ToString(), out this.unitAmount))
        this.unitAmount = 1.0;

      try
      {
        // Enum.TryParse does not throw on bad text; it leaves the default unit type.
        Enum.TryParse(dataRow[8].ToString(), out this.unitType);
      }
      catch //set an acceptable value, default case
      {
        this.UnitType = ArticleUnit.Stk;
      }

      // A failed parse leaves the dimension at 0.
      double.TryParse(dataRow[9].ToString(), out this.depth);
      double.TryParse(dataRow[10].ToString(), out this.length);
      double.TryParse(dataRow[11].ToString(), out this.height);
    }

    /// <summary>
    /// If sceneObject is missing, imageName is skipped as well; polyCount is never restored.
    /// </summary>
    internal PlantBaseArticle(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      //get all special attributes of the object, because construction order of objects in the undoList is not
      //guaranteed deserializing the object might result in null references
      try
      {
        this.m_sceneObject = info.GetString("sceneObject");
        this.m_imageName = info.GetString("imageName");
      }
      catch
      {
      }
    }

    internal PlantBaseArticle(PlantBaseArticle source)
      : base(source)
    {
      this.m_sceneObject = source.m_sceneObject;
      this.m_polyCount = source.m_polyCount;
      this.m_imageName = source.m_imageName;
    }

    protected PlantBaseArticle()
    {
    }

    #endregion

    #region Public Properties

    public string SceneObject
    {
      get { return this.m_sceneObject; }
      set { this.m_sceneObject = value; }
    }

    public string ImageName
    {
      get { return this.m_imageName; }
      set { this.m_imageName = value; }
    }

    #endregion

    #region ISerializable Members

    public override void GetObjectData(SerializationInfo info,
                                       StreamingContext context)
    {
      // The base data is written first here, while subclasses write their own fields before
      // calling base.
      base.GetObjectData(info, context);
      info.AddValue("imageName", this.m_imageName);
      info.AddValue("sceneObject", this.m_sceneObject);
    }

    #endregion

    #region ICloneable Members

    public override object Clone()
    {
      PlantBaseArticle retval = new PlantBaseArticle(this);
      return retval;
    }
    #endregion
  }
}
