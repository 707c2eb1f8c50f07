/*
 * Describes a PV module as a parts-list article. On top of the base article's columns, it reads
 * the nominal power from column 6 and pipe-separated mid and end clamp lists from columns 13 and
 * 14. It also builds the path of a .cyg object file under the default path. GetObjectData writes
 * six values under fixed keys and the serialization constructor reads them back, so a key renamed
 * in one place must be renamed in the other. Clone goes through the copy constructor, which gives
 * the copy its own clamp lists.
 */
using System;
using System.Data;
using System.IO;
using System.Runtime.Serialization;
using Torvolio.CyCore.Export;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PlugIns.SolarPlants.Resources;

namespace Torvolio.PlugIns.SolarPlants.PartsList
{
  /// <summary>
  /// Partslist object for PvModules (BaseSolarPlant)
  /// </summary>
  [Serializable, ClassVersion(1)]
  public class ModuleArticle : PlantBaseArticle
  {
    // Member
    private string objectFile;
    /// <summary>
    /// Each entry is one clamp string taken from column 13, split at '|'.
    /// </summary>
    private readonly System.Collections.Generic.List<string> m_midClamps = new System.Collections.Generic.List<string>();
    private readonly System.Collections.Generic.List<string> m_endClamps = new System.Collections.Generic.List<string>();
    private double nominalPower;
    private double maxSnowLoad;
    private double m_moduleEfficiency;

    //version increasing
    const int CLASS_VERSION = 1;

    /// <summary>
    /// The base constructor has already filled paths, name, number, unit and dimensions from
    /// columns 0 to 11 before this body runs.
    /// </summary>
    public ModuleArticle(DataRow dataRow)
      : base(dataRow)
    {
      // Any failure is logged with the article number, and fields set before the failure keep
      // their values.
      try
      {
      //FOR NOW LETS HANDLE ALL REQUIRED FIELDS HERE:
      
        string strings;

        //take care of Wp
        try
        {
          if (!string.IsNullOrEmpty(dataRow[6].ToString()))
          {
            double value;
            // If the text does not parse, TryParse sets value to 0, so nominalPower becomes 0.
            double.TryParse(dataRow[6].ToString(), out value);
            this.nominalPower = value;
          }
        }
        catch (Exception ex)
        {
          Logging.Log(this, ex.ToString() + ": " + ArticleNumber);
        }
      
        strings = dataRow[13].ToString();
        if (!string.IsNullOrEmpty(strings))
        {
          // An example: "MC1|MC2" gives two entries, while "MC1||MC2" also keeps an empty string
          // between them.
          string[] clams = strings.Split('|');
          foreach (var s in clams)
          {
            this.m_midClamps.Add(s);
          }
        }

        strings = dataRow[14].ToString();
        if (!string.IsNullOrEmpty(strings))
        {
          string[] clams = strings.Split('|');
          foreach (var s in clams)
          {
            this.m_endClamps.Add(s);
          }
        }

        ImageName = ArticleNumber;

        GlobalConfig.AECPaths.GetDefaultPath();
        // An example: for the name "Mod 300" this gives Solar\Flat\Solar_vertikal\Mod_300.cyg,
        // which the next line roots at the default path.
        this.objectFile = System.IO.Path.Combine(@"Solar\Flat\Solar_vertikal", ArticleName.Replace(" ", "_")) + ".cyg";
        this.objectFile = System.IO.Path.Combine(GlobalConfig.AECPaths.GetDefaultPath(), this.objectFile);
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex.ToString() + ": " + ArticleNumber);
      }
    }

    public ModuleArticle(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      //we need,objectFile, nominalPower, moduleEfficiency, midClamps, endClamps, MaxSnowLoad

      //get all special attributes of the object, because construction order of objects in the undoList is not
      //guaranteed deserializing the object might result in null references
      try
      {
        // A missing key throws, and the empty catch swallows it. Fields read after that key then
        // stay at their defaults, and the clamp lists stay empty.
        this.objectFile = info.GetString("objectFile");
        this.nominalPower = info.GetDouble("nominalPower");
        this.m_midClamps = ( System.Collections.Generic.List<string> ) info.GetValue( "midClamps", typeof(System.Collections.Generic.List<string>) );
        this.m_endClamps = ( System.Collections.Generic.List<string> ) info.GetValue( "endClamps", typeof( System.Collections.Generic.List<string> ) );
        this.maxSnowLoad = info.GetDouble("maxSnowLoad");
        this.m_moduleEfficiency = info.GetDouble("moduleEfficiency");
      }
      catch
      {
      }
    }

    //used by the Clone() method
    public ModuleArticle(ModuleArticle source)
      :
        base(source)
    {
      this.objectFile = source.objectFile;
      this.nominalPower = source.nominalPower;
      this.maxSnowLoad = source.maxSnowLoad;
      this.m_moduleEfficiency = source.m_moduleEfficiency;
      
      // The entries are copied into this object's own lists, so editing a clone's clamps leaves
      // the source untouched.
      foreach (var s in source.m_midClamps)
      {
        this.m_midClamps.Add(s);
      }

      foreach (var s in source.m_endClamps)
      {
        this.m_endClamps.Add(s);
      }
    }

    /// <summary>
    /// create an article with the specified file and dimensions
    /// </summary>
    public ModuleArticle(double width, double height, double peakPower, bool blue, string file)
      :
        base()
    {
      // The width is stored as the base length.
      this.length = width;
      this.height = height;
      this.nominalPower = peakPower;

      if (file == null)
      {
        // With no file given, blue keeps the path relative; otherwise it is rooted at the default
        // path.
        if (blue)
        {
          // The name used here is whatever ArticleName holds after the parameterless base
          // constructor.
          this.objectFile = System.IO.Path.Combine(@"Solar\Flat\Solar_vertikal", ArticleName.Replace(" ", "_")) +
                            ".cyg";
        }
        else
          this.objectFile = System.IO.Path.Combine(GlobalConfig.AECPaths.GetDefaultPath(),
                                                   System.IO.Path.Combine(@"Solar\Flat\Solar_vertikal", ArticleName.Replace(" ", "_")) + ".cyg");
      }
      else this.objectFile = file;
    }

    public string ObjectFile
    {
      get { return this.objectFile; }
      set { this.objectFile = value; }
    }

    /// <summary>
    /// The keys must match those read in the serialization constructor.
    /// </summary>
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      //serialize our object as well
      info.AddValue("objectFile", this.objectFile);
      info.AddValue("nominalPower", this.nominalPower);
      info.AddValue("midClamps", this.m_midClamps);
      info.AddValue("endClamps", this.m_endClamps);
      info.AddValue("maxSnowLoad", this.maxSnowLoad);
      info.AddValue("moduleEfficiency", this.m_moduleEfficiency);
      
      //serialize parent stuff now
      base.GetObjectData(info, context);
    }

    /// <summary>
    /// This returns the live list, so callers that change it change the article.
    /// </summary>
    public System.Collections.Generic.List<string> MidClamps
    {
      get { return this.m_midClamps; }
    }

    public System.Collections.Generic.List<string> EndClamps
    {
      get { return this.m_endClamps; }
    }

    /// <summary>
    /// Nominal power in Wp
    /// </summary>
    public double NominalPower
    {
      get { return this.nominalPower; }
      set { this.nominalPower = value; }
    }

    /// <summary>
    /// Max Snow Load of an article in kg/m2
    /// </summary>
    public double MaxSnowLoad
    {
      get { return this.maxSnowLoad; }
      set { this.maxSnowLoad = value; }
    }

    /// <summary>
    /// There is no setter; the value comes only from deserialization or copying.
    /// </summary>
    public double ModuleEfficiency
    {
      get { return this.m_moduleEfficiency; }
    }

    public override object Clone()
    {
      var retval = new ModuleArticle( this );
      return retval;
    }
  }
}
