using System;

using System.Runtime.Serialization;



using Torvolio.PrilaZo;

using Torvolio.PrilaZo.Attributes;

using Torvolio.PrilaZo.Serialization;



namespace Torvolio.PlugIns.SolarPlants.Plants

{

  /// <summary>

  /// Repräsentiert das Ankerprofil.

  /// </summary>

  [Serializable]

  [ClassVersionAttribute(5)]

  public class MountingAnchorItem : MountingSystemItem

  {

    #region Attributes

    /// <summary>

    /// Das Klassen-eigene Versionsattribut.

    /// </summary>

    const int ClassVersion = 5;



    /// <summary>

    /// Die Montagerichtungen

    /// </summary>

    MountingDirection mountingDirections;



    /// <summary>
    /// How far the anchor may be moved. It is read from the stream only from class version 5 on.
    /// </summary>
    double maxDistance;

    #endregion



    #region .ctor

    /// <summary>

    /// Konstruktor - beide Montagerichtungen sind zunächst zulässig.

    /// </summary>

    /// <param name="identifier">Bezeichner für diese Instanz.</param>

    public MountingAnchorItem(string identifier) : base(identifier)

    {

      // die Richtungen, die die Anker annehmen können, liegen erstmal im Allgemeinen

      // beides

      mountingDirections = MountingDirection.Vertical | 

            MountingDirection.Horizontal;

    }



    /// <summary>

    /// Copy-Konstruktor - kopiert die Werten von der angegebenen Quellinstanz.

    /// </summary>

    /// <param name="source">Die Quellinstanz.</param>

    public MountingAnchorItem(MountingAnchorItem source) : base(source)

    {

      // Only the two fields of this class are copied here. The base constructor takes care of the
      // inherited values.
      source.CopyValues(this);

    }



    /// <summary>

    /// Serializable-Konstruktor - liest die Werte je nach Klassenversion.

    /// </summary>

    /// <param name="info">Der Informationsspeicher.</param>

    /// <param name="context">Der Serialisierungskontext.</param>

    protected MountingAnchorItem(SerializationInfo info, StreamingContext context) :

      base(info, context)

    {

      // Versionsnummer dieses Objektes ermitteln

      int classVersion =

        Torvolio.PrilaZo.Serialization.Util.GetCurrentClassVersion(GetType().FullName);

      // The default, as in the constructor: both mounting directions are allowed.
      mountingDirections = MountingDirection.Vertical | MountingDirection.Horizontal;



      try

      {

        // The version is the current class version from the attribute, not one stored in the
        // stream. Older data without these keys throws, is logged, and keeps defaults: maxDistance
        // 0, and mountingDirections both directions.
        if (classVersion > 1)

        {

          // die Richtungen, die die Anker annehmen können - ab Version 2 enthalten

          mountingDirections = (MountingDirection)info.GetInt32("mountingDirections");

        }



        // die Distanz, um die der Anker verschoben werden kann - ab Version 5 enthalten

        if (classVersion > 4)

        {

          maxDistance = info.GetDouble("maxDistance");

        }



      }

      catch (Exception ex)

      {

        Torvolio.PrilaZo.Logging.Log(this, ex.Message);

      }

    }

    #endregion



    #region Properties

    /// <summary>

    /// Der Grenzwert, dessen Inhalt beschreibt, wie weit der Anker verschoben werden kann.

    /// </summary>

    public double MaxDistance

    {

      get

      {

        return maxDistance;

      }

      set

      {

        maxDistance = value;

      }

    }

    #endregion

    

    #region Public Methods

    /// <summary>

    /// Kopiert die Werte dieser Instanz in die übergebene Zielinstanz.

    /// </summary>

    /// <param name="destination">Die Zielinstanz.</param>

    public override void CopyValuesTo(MountingSystemItem destination)

    {

      // wenn parameter ungültig, wird abgebrochen

      if (destination == null)

      {

        throw new BaseArgumentNullException("destination");

      }

      // wenn Quelle == Ziel, brich ab

      if (destination == this)

      {

        return;

      }



      var dest = destination as MountingAnchorItem;



      // falls keine gleiche Typen wird nichts gemacht

      if (dest == null)

      {

        return;

      }



      // Own fields are set before the base values. Targets of another type return early and get
      // nothing, not even base values.
      CopyValues(dest);

      base.CopyValuesTo(dest);

    }



    /// <summary>

    /// Kopiert die Werte der Quellinstanz in diese Instanz.

    /// </summary>

    /// <param name="source">Die Quellinstanz.</param>



    public override void CopyValuesFrom(MountingSystemItem source)

    {

      // wenn Parameter ungültig, wird abgebrochen

      if (source == null)

      {

        throw new BaseArgumentNullException("source");

      }



      // wenn Ziel == Quelle, brich ab

      if (source == this)

      {

        return;

      }



      var src = source as MountingAnchorItem;



      // falls keine gleiche Typen wird nichts gemacht

      if (src == null)

      {

        return;

      }



      // Routes through the source's CopyValuesTo, so the type check and copy order are the same in
      // both directions.
      src.CopyValuesTo(this);

    }



    /// <summary>

    /// Erstellt eine tiefe Kopie.

    /// </summary>

    /// <returns>Eine Referenz auf eine tiefe Kopie der Instanz (Clone).</returns>



    public override object Clone()

    {

      return new MountingAnchorItem(this);

    }



    /// <summary>

    /// Kopiert die Werte dieser Instanz in die übergebene Zielinstanz.

    /// </summary>

    /// <param name="destination">Die Zielinstanz.</param>

    void CopyValues(MountingAnchorItem destination)

    {

      destination.mountingDirections = mountingDirections;

      destination.maxDistance        = maxDistance;

    }

    #endregion



    #region Override Public Methods

    /// <summary>

    /// Für die Serialisierung nötig.

    /// </summary>

    public override void GetObjectData(SerializationInfo info,

                                       StreamingContext context)

    {

      base.GetObjectData(info, context);

      // Stored as the enum value, while the constructor reads it with GetInt32. The formatter's
      // conversion bridges the two.
      info.AddValue("mountingDirections", mountingDirections);

      info.AddValue("maxDistance", maxDistance);

    }

    #endregion

  }

}
