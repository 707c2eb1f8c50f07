using System;

using System.Collections.Generic;



using System.IO;



using Torvolio.CyGUI.Controls;

using Torvolio.PrilaZo;

using Torvolio.PrilaZo.Configuration;



using Torvolio.PlugIns.SolarPlants.PartsList;



namespace Torvolio.PlugIns.SolarPlants.Plants

{
  /// <summary>

  /// Katalogfilter für die Solarmodule; in der derzeitigen Version werden alle Einträge angezeigt.

  /// <see cref="Torvolio.CyGUI.Controls.ICatalogFilter" />

  /// </summary>

  public class ModulesDisplayFilter : ICatalogFilter

  {    

    /// <summary>

    /// Maximal mögliche Breite des Moduls

    /// <remarks>

    /// In diesem Filter wird sie nicht genutzt! 

    /// Ist nur noch für die Kompatibilität dabei.

    /// </remarks>

    /// </summary>    

    double maxWidth;



    /// <summary>

    /// Minimal mögliche Breite des Moduls

    /// <remarks>

    /// In diesem Filter wird sie nicht genutzt! 

    /// Ist nur noch für die Kompatibilität dabei.

    /// </remarks>

    /// </summary>       

    double minWidth;



    /// <summary>

    /// Das kleinste erlaubte Prozentsatz der verwendeten Fäche.

    /// <remarks>

    /// In diesem Filter wird sie nicht genutzt! 

    /// Ist nur noch für die Kompatibilität dabei.

    /// </remarks>

    /// </summary>       

    double maxLength;



    /// <summary>

    /// Das größte erlaubte Prozentsatz der verwendeten Fäche.

    /// <remarks>

    /// In diesem Filter wird sie nicht genutzt! 

    /// Ist nur noch für die Kompatibilität dabei.

    /// </remarks>

    /// </summary>   

    

    double maxArea;



    /// <summary>

    /// Gibt den Absicherungsfaktor für die Schneelast an.

    /// </summary>

    double maxSnowLoad;



    /// <summary>

    /// Das gültige Archiv ist zulässig zum laden.

    /// </summary>



    bool allowArchive;



    /// <summary>

    /// Liefert oder setzt die Liste der gültigen Module.

    /// </summary>



    readonly List<string> validModules = new List<string>();



    /// <summary>

    /// Liefert oder setzt die Liste der gültigen Module-Längen.

    /// <remarks>

    /// In diesem Filter wird sie nicht genutzt! 

    /// Ist nur noch für die Kompatibilität dabei.

    /// </remarks>

    /// </summary>

    readonly List<double> validLengths = new List<double>();



    /// <summary>

    /// Liefert oder setzt die Liste der gültigen Module-Tiefen.

    /// </summary>



    readonly List<double> validDepths = new List<double>();



    /// <summary>

    /// Liefert oder setzt die Liste der gültigen Module-Breiten.

    /// <remarks>

    /// In diesem Filter wird sie nicht genutzt! 

    /// Ist nur noch für die Kompatibilität dabei.

    /// </remarks>

    /// </summary>



    readonly List<double> validWidths = new List<double>();



    /// <summary>
    /// A null category leaves every list empty. Archives are allowed in all cases.
    /// </summary>
    internal ModulesDisplayFilter(CyConfigCategory category)

    {



      if (category != null)

      {

        // files

        FileSpecific(category);

      }



      // und die Archive sind immer gültig

      AllowArchive = true;

    }



    internal ModulesDisplayFilter(string subPath)

    {



      // Expects a file named modules.xml under AdditionalInformation/subPath below the plug-in
      // path. Only its "ValidModules" category is evaluated.
      var modulesConfig = new CyConfig(

        Path.Combine(

          Path.Combine(Path.Combine(GlobalConfig.AppPlugInPath, "AdditionalInformation"),

                       subPath),

          "modules.xml"));

      

      var category = modulesConfig.Categories["ValidModules"];



      if (category != null)

      {

        // files

        FileSpecific(category);

      }



      // und die Archive sind immer gültig

      AllowArchive = true;

    }



    /// <summary>

    /// Der Default-Konstruktor.

    /// </summary>



    public ModulesDisplayFilter()

    {

      // und die Archive sind immer gültig

      allowArchive = true;

    }



    /// <summary>

    /// Kopierkonstruktor.

    /// </summary>

    /// <param name="source"></param>



    public ModulesDisplayFilter(ModulesDisplayFilter source)

    {

      // The lists are copied as new lists, so changes to the copy do not reach the source.
      // minWidth is not carried over and stays 0.
      validModules = new List<string>(source.validModules);

      validLengths = new List<double>(source.validLengths);

      validWidths = new List<double>(source.validWidths);

      validDepths = new List<double>(source.validDepths);



      maxArea = source.maxArea;

      maxLength = source.maxLength;

      maxWidth = source.maxWidth;



      maxSnowLoad = source.maxSnowLoad;



      allowArchive = source.allowArchive;

    }



    /// <summary>

    /// Laden der Daten, die derzeit nur Modul-spezifisch sind.

    /// </summary>

    /// <param name="category"></param>

    void FileSpecific(CyConfigCategory category)

    {

      // files

      CyConfigCategory subCat = category.Categories["Files"];



      if (subCat != null)

      {

        foreach (CyConfigOption opt in subCat.Options)

        {

          // Every option in "Files" adds its value as text. Duplicates are kept as given.
          validModules.Add(opt.Value.ToString());

        }

      }



      // jetzt die für die Module gültigen Breiten und targets

      CyConfigOption op = category.Options["Widths"];



      if (op != null)

      {

        // The option value must be a double array. Any other type throws InvalidCastException from
        // the cast.
        foreach (double d in (double[]) op.Value)

        {

          validWidths.Add(d);

        }

      }



      // jetzt die für die Module gültigen Längen

      op = category.Options["Lengths"];



      if (op != null)

      {

        foreach (double d in (double[]) op.Value)

        {

          validLengths.Add(d);

        }

      }



      // jetzt die für die Module gültigen Tiefen

      op = category.Options["Depths"];



      if (op != null)

      {

        foreach (double d in (double[]) op.Value)

        {

          // Goes through the property, which returns the same list as the field.
          ValidDepths.Add(d);

        }

      }

    }



    #region Properties

    /// <summary>

    /// Liefert oder setzt die Liste der gültigen Module.

    /// </summary>

    internal List<string> ValidModules

    {

      get

      {

        return validModules;

      }

    }



    /// <summary>

    /// Liefert oder setzt die Liste der gültigen Module-Längen.

    /// </summary>

    internal List<double> ValidLengths

    {

      get

      {

        return validLengths;

      }

    }



    /// <summary>

    /// Liefert oder setzt die Liste der gültigen Module-Tiefen.

    /// </summary>

    internal List<double> ValidDepths

    {

      get

      {

        return validDepths;

      }

    }



    /// <summary>

    /// Liefert oder setzt die Liste der gültigen Module-Breiten.

    /// </summary>

    internal List<double> ValidWidths

    {

      get

      {

        return validWidths;

      }

    }



    /// <summary>

    /// Maximal mögliche Breite des Moduls

    /// <remarks>

    /// In diesem Filter wird sie nicht genutzt! 

    /// Ist nur noch für die Kompatibilität dabei.

    /// </remarks>

    /// </summary>    

    internal double MaxWidth

    {

      get

      {

        return maxWidth;

      }

      set

      {

        maxWidth = value;

      }

    }



    /// <summary>

    /// Minimal mögliche Breite des Moduls

    /// <remarks>

    /// In diesem Filter wird sie nicht genutzt! 

    /// Ist nur noch für die Kompatibilität dabei.

    /// </remarks>

    /// </summary>        

    internal double MinWidth

    {

      get

      {

        return minWidth;

      }

      set

      {

        minWidth = value;

      }

    }



    /// <summary>

    /// Die Gültigkeit der Schneelast

    /// <remarks>

    /// In diesem Filter wird sie nicht genutzt! 

    /// Ist nur noch für die Kompatibilität dabei.

    /// </remarks>

    /// </summary>

    internal double MaxSnowLoad

    {

      get

      {

        return maxSnowLoad;

      }

      set

      {

        maxSnowLoad = value;

      }

    }



    /// <summary>

    /// Das Unverhältniss zwichen der Länge und Breite.

    /// <remarks>

    /// In diesem Filter wird sie nicht genutzt! 

    /// Ist nur noch für die Kompatibilität dabei.

    /// </remarks>

    /// </summary>   

    internal double MaxLength

    {

      get

      {

        return maxLength;

      }

      set

      {

        maxLength = value;

      }

    }



    /// <summary>

    /// Die maximal erlaubte Fläche 

    /// <remarks>

    /// In diesem Filter wird sie nicht genutzt! 

    /// Ist nur noch für die Kompatibilität dabei.

    /// </remarks>

    /// </summary>       

    internal double MaxArea

    {

      get

      {

        return maxArea;

      }

      set

      {

        maxArea = value;

      }

    }



    /// <summary>

    /// Gibt an, ob Archive zum Laden zulässig sind.

    /// </summary>

    internal bool AllowArchive

    {

      get

      {

        return allowArchive;

      }

      set

      {

        allowArchive = value;

      }

    }

    #endregion



    #region Private methods

    ModuleArticle GetModule(string moduleName)

    {

      // Returns the first panel whose ArticleName matches exactly, or null when none matches.
      return PartsListHandler.Panels.Find(

        delegate(ModuleArticle ma)

          {

            return ma.ArticleName == moduleName;

          });

    }



    internal bool EvaluateIntern(ModuleArticle depInfo)

    {

      // Every module article passes. depInfo is not examined and may be null.
      return true;

    }

    #endregion



    #region IDisplayFilter Members



    public bool IsVisibile(object fileItem)

    {        

      // Every catalogue item is shown, whatever the lists and limits hold.
      return true;

    }

    #endregion 

  }





}
