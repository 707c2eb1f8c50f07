using System;

using System.Collections.Generic;

using System.Runtime.Serialization;

using System.Security.Permissions;



using Torvolio.CyGUI.Controls;

using Torvolio.PrilaZo;

using Torvolio.PrilaZo.Attributes;

using Torvolio.PrilaZo.Collections;



namespace Torvolio.PlugIns.SolarPlants.Plants 

{

  

  /// <summary>

  /// Eine Basisklasse, die ein spezifisches Dachystem auf den Gebäuden beschreibt.

  /// </summary>

  /// <remarks>

  /// Die Struktur des Eintrags in der XML-Datei, in der die Dachsysteme enthalten sind:

  /// 

  /// <code>

  ///   <RoofMountingSystem>

  ///

  ///     <name>Standard</name>

  ///     <load>1000.0</load>

  ///

  ///     <attachementType>1</attachementType>

  ///     <roofType>3</roofType>

  ///     <cladding>127</cladding>

  ///

  ///     <minPitch>2.5</minPitch>

  ///     <maxPitch>45.0</maxPitch>

  ///     <Connectors>

  ///

  ///     </Connectors>

  ///

  ///     <Anchors>

  ///

  ///     </Anchors>

  ///

  ///     <singleProfiles>

  ///     </singleProfiles>

  ///

  ///   </RoofMountingSystem>

  /// </code>

  /// </remarks>

  [Serializable]

  [ClassVersionAttribute(2)]

  public class BaseRoofMountingSystem : UniqueObject<string>,

                                        ICopyable<BaseRoofMountingSystem>

  {

    #region attributes

    

    /// <summary>

    /// The name of this Roof Mounting System.

    /// </summary>

    string name;



    /// <summary>

    /// Zulässige Belastung für Dachkonstruktion.

    /// </summary>

    /// <remarks>

    /// In Newton pro Quadratmeter.

    /// </remarks>

    double load;



    /// <summary>

    /// Die minimale Grad-Zahl, ab der das beschriebene System eingesetzt werden

    ///darf.

    /// </summary>    

    double minPitch;



    /// <summary>

    /// Die maximale Grad-Zahl, bis zu der das beschriebene System 

    ///eingesetzt werden darf.

    /// </summary>    

    double maxPitch;



    /// <summary>

    /// Der Anker für diesen Eintrag.

    /// </summary>

    readonly BaseList<MountingSystemItem> anchors;



    /// <summary>

    /// Mögliche Befestigungsarten dieses Dachsystems - siehe Beschreibung auf 

    ///Enum-Klasse.

    /// </summary>

    AttachementType attachementType;



    /// <summary>

    /// Der Typ der Dacheindeckung, auf den dieses System eingesetzt werden darf - 

    ///siehe Beschreibung auf Enum-Klasse.

    /// </summary>

    RoofCladdingType claddingType;



    /// <summary>

    /// Der Dachtyp, auf den dieses System eingesetzt werden darf - siehe 

    ///Beschreibung auf Enum-Klasse.

    /// </summary>

    RoofType roofType;



    /// <summary>

    /// Ein Profil, das mittels Ankern befestigt und per Steckprofilen verbunden 

    ///wird.

    /// </summary>

    readonly BaseList<MountingProfileItem> singleProfiles;



    /// <summary>

    /// Ein oder mehrere Steckprofile, mittels der das Multiprofil zussammengesteckt 

    ///wird.

    /// </summary>

    readonly BaseList<MountingSystemItem> connectors;



    /// <summary>

    /// Das Klassen-eigene Versionsattribut.

    /// </summary>

    const int ClassVersion = 2;

    #endregion



    #region .ctor

    /// <summary>

    /// Instantiates a new RoofMountingSystem.

    /// </summary>

    /// <param name="identifier">The identifier name of this object.</param>

    public BaseRoofMountingSystem(string identifier) : base(identifier)

    {

      singleProfiles             = new BaseList<MountingProfileItem>();

      connectors                 = new BaseList<MountingSystemItem>();

      attachementType            = AttachementType.OnRoof;

      anchors                    = new BaseList<MountingSystemItem>();

    }



    /// <summary>

    /// Instantiates a new RoofMountingSystem with the specified Source as a Base.

    /// </summary>

    /// <param name="source">The object that we make the new RoofMountingSystem 

    ///from.</param>



    public BaseRoofMountingSystem(BaseRoofMountingSystem source) : base(source)

    {

      connectors                 = (BaseList<MountingSystemItem>)source.connectors.Copy();

      singleProfiles             = (BaseList<MountingProfileItem>)source.singleProfiles.Copy();

      anchors                    = (BaseList<MountingSystemItem>)source.Anchors.Copy();



      // The copy runs only after the three lists are created, because CopyValues fills the
      // destination lists in place and would fail on null lists. Every scalar field is taken from
      // the source here, not just the lists.
      source.CopyValues(this, true);

    }



    /// <summary>

    /// Serializable-Konstruktor.

    /// </summary>

    /// <param name="info"></param>

    /// <param name="context"></param>



    protected BaseRoofMountingSystem(SerializationInfo info, StreamingContext context) :

      base(info, context)

    {

      // Everything read after a failing key stays at its default, and the exception is only
      // logged. A list that could not be read is created empty after the read.
      try

      {

        name                = info.GetString("name");

        load                = info.GetDouble("load");

        anchors             = (BaseList<MountingSystemItem>)

                                 info.GetValue("anchors",

                                            typeof(BaseList<MountingSystemItem>));

        // The keys keep the "allowed" prefix and the capitalised "Connectors", so they must stay
        // identical to those written in GetObjectData or existing files no longer load.
        attachementType     = (AttachementType)info.GetInt32("allowedAttachementType");

        roofType            = (RoofType)info.GetInt32("allowedRoofType");

        claddingType        = (RoofCladdingType)info.GetInt32("allowedCladdingType");

        minPitch            = info.GetDouble("minPitch");

        maxPitch            = info.GetDouble("maxPitch");

        singleProfiles      = (BaseList<MountingProfileItem>)

                                 info.GetValue("singleProfiles",

                                            typeof(BaseList<MountingProfileItem>));



        connectors          = (BaseList<MountingSystemItem>)

                             info.GetValue("Connectors",

                                        typeof(BaseList<MountingSystemItem>));

      }

      catch (Exception ex)

      {

        Torvolio.PrilaZo.Logging.Log(this, ex);

      }

      anchors        = anchors ?? new BaseList<MountingSystemItem>();

      singleProfiles = singleProfiles ?? new BaseList<MountingProfileItem>();

      connectors     = connectors ?? new BaseList<MountingSystemItem>();



    }

    #endregion



    #region Public Methods

    

    /// <summary>

    /// Erzeugt eine tiefe Kopie dieser Instanz.

    /// </summary>

    /// <returns>Eine Kopie dieser Instanz.</returns>



    public override object Clone()

    {

      return new BaseRoofMountingSystem(this);

    }



    /// <summary>

    /// Für die Serialisierung nötig.

    /// </summary>

   

    public override void GetObjectData(SerializationInfo info,

                                       StreamingContext context)

    {

      base.GetObjectData(info, context);

      info.AddValue("name",                       name);

      info.AddValue("load",                       load);

      info.AddValue("allowedAttachementType",     (int)attachementType);

      info.AddValue("allowedCladdingType",        (int)claddingType);

      info.AddValue("allowedRoofType",            (int)roofType);

      // "roofTypes" is written in addition to "allowedRoofType", but the deserialising constructor
      // never reads it.
      info.AddValue("roofTypes",                  RoofTypes);

      info.AddValue("minPitch",                   MinPitch);

      info.AddValue("maxPitch",                   MaxPitch);

      info.AddValue("anchors",                    Anchors);

      info.AddValue("singleProfiles",             singleProfiles);

      info.AddValue("Connectors",                 connectors);

    }



    /// <summary>

    /// Kopiert die Werte dieser Instanz in die übergebene Zielinstanz.

    /// </summary>

    /// <param name="destination">Die Zielinstanz.</param>



    public virtual void CopyValuesTo(BaseRoofMountingSystem destination)

    {



      if (destination == null)

      {

        throw new BaseArgumentNullException("destination");

      }



      // wenn Ziel == Quelle, brich ab

      if (destination == this)

      {

        return;

      }



      // Values are copied only between systems with the same Identifier. For a different one the
      // call returns silently and the destination is left unchanged.
      if (!(destination.Identifier.Equals(Identifier)))

      {

        return;

      }



      CopyValues(destination, false);



    }



    /// <summary>

    /// Kopiert die Werte der Quellinstanz in diese Instanz.

    /// </summary>

    /// <param name="source">Die Quellinstanz.</param>



    public virtual void CopyValuesFrom(BaseRoofMountingSystem source)

    {

      if (source == null)

      {

        throw new BaseArgumentNullException("source");

      }



      // wenn Ziel == Quelle, brich ab

      if (source == this)

      {

        return;

      }



      // Delegates to the source, so the same-Identifier rule of CopyValuesTo also applies here.
      source.CopyValuesTo(this);

    }

    #endregion



    #region Properties

    

    /// <summary>

    /// Der Name des Roof Mounting Systems.

    /// </summary>

    public string Name

    { 

      get { return name; }

      set { name = value; }

    }



    /// <summary>

    /// Erlaubte Belastung für Dachkonstruktion in Newton pro m².

    /// </summary>

    public double Load

    { 

      get { return load; }

      set { load = value; }

    }



    /// <summary>

    /// Zulässige Dachbefestigungsart.

    /// </summary>

    public AttachementType AttachementType

    { 

      get { return attachementType; }

      set { attachementType = value; }

    }



    /// <summary>

    /// Zulässige Dachtypen.

    /// </summary>

    public RoofType RoofTypes

    {

      get { return roofType; }

      set { roofType = value; }

    }



    /// <summary>

    /// Zulässige Dacheindeckungsart.

    /// </summary>

    public RoofCladdingType CladdingTypes

    { 

      get { return claddingType; }

      set { claddingType = value; }

    }



    /// <summary>

    /// Die erlaubte Mindestneigung in Grad.

    /// </summary>



    public double MinPitch

    {

      get { return minPitch; }

      set { minPitch = value; }

    }



    /// <summary>

    /// Die erlaubte Maximalneigung in Grad.

    /// </summary>

    public double MaxPitch

    { 

      get { return maxPitch; }

      set { maxPitch = value; }

    }





    /// <summary>

    /// Der Anker für den Grundriss.

    /// </summary>



    public BaseList<MountingSystemItem> Anchors

    {

      get { return anchors;    }

    }



    /// <summary>

    /// Die erlaubten Profile für den Grundriss.

    /// </summary>

    public List<MountingProfileItem> SingleProfiles

    { 

      // Exposed as List, but the returned object is the internal BaseList. Callers change this
      // system's profiles directly.
      get { return singleProfiles; }

    }



    /// <summary>

    /// Die möglichen Binder für den Grundriss.

    /// </summary>

    public BaseList<MountingSystemItem> Connectors

    { 

      get { return connectors; }

    }

    #endregion



    #region Public Methods

    /// <summary>

    /// Gibt den Defaultitem für übergebenen ID zurück.

    /// </summary>

    /// <param name="itemIdentifier">Die ID.</param>

    /// <returns>Default-Item.</returns>

    public MountingSystemItem GetAnchorItem(string itemIdentifier)

    {



      MountingSystemItem retval = null;



      foreach (MountingSystemItem it in Anchors)

      {

        // Null entries are skipped, and the Identifier match is a case-sensitive ordinal string
        // comparison.
        if (it != null && it.Identifier == itemIdentifier)

        {

          retval = it;

          break;

        }

      }



      // falls es ne item mit dem angegebenen Identifikator nicht existiert, wird das erste Element im Katalog verwendet

      if (retval == null && Anchors.Count > 0)

      {

        // An unknown or null identifier falls back to the first anchor. The result is null only
        // when the anchor list is empty.
        retval = Anchors[0];

      }



      return retval;

    }

    #endregion



    #region Private Methods

    

    /// <summary>

    /// Kopiert die Werte dieser Instanz in die Zielinstanz.

    /// </summary>

    /// <param name="destination">Die Zielinstanz.</param>

    /// <param name="setParent">Wird derzeit nicht ausgewertet.</param>



    void CopyValues(BaseRoofMountingSystem destination,

         bool setParent)

    {

      if (destination == null)

      {

        return;

      }



      // Lists are copied into the destination's existing instances rather than replaced, so
      // references others hold to those lists stay valid.
      destination.singleProfiles.CopyValuesFrom(singleProfiles);

      destination.connectors.CopyValuesFrom(connectors);



      destination.name            = name;

      destination.load            = load;

      // MaxPitch and MinPitch go through the property setters, which only assign the field, so
      // there is no ordering or range check between them.
      destination.MaxPitch   = MaxPitch;

      destination.MinPitch   = MinPitch;

      destination.claddingType    = claddingType;

      destination.roofType        = roofType;

      destination.attachementType = attachementType;





      // alle alten Elemente aus Destination löschen und die

      // aus Source in Destination einfügen.

      destination.Anchors.CopyValuesFrom(Anchors);

    }

    #endregion



    #region Override

    /// <summary>

    /// Gibt den Namen des Dachsystems zurück.

    /// </summary>

    public override string ToString()

    { 

      return string.Format("{0}", name);

    }



    /// <summary>

    /// Bestimmt, ob diese Instanz mit einem bestimmten Objekt gleich ist.

    /// </summary>

    /// <param name="obj">

    /// Objekt. Bei Bedarf wird das Objekt in den Instanztyp konvertiert.

    /// </param>

    /// <returns>

    /// true, wenn das angegebene Objekt gleich der aktuellen Instanz ist,

    /// andernfalls false.

    /// </returns>

    public override bool Equals(object obj)

    {

      

      if (obj == null)

      {

        return false;

      }

      

      BaseRoofMountingSystem source = obj as BaseRoofMountingSystem;

      // Name is compared ignoring case while Identifier is compared exactly. GetHashCode uses the
      // same split, so equal objects get equal hashes.
      return source != null && Identifier == source.Identifier &&

             string.Compare(name, source.name, true) == 0;

    }



    /// <summary>

    /// Gibt den Hashcode.

    /// </summary>

    /// <returns>

    /// Hashcode

    /// </returns>

    public override int GetHashCode()

    {

      // The name is hashed with the same case-insensitive comparer that Equals relies on. A null
      // name contributes 0.
      return Identifier.GetHashCode() ^

             (name == null ? 0 : StringComparer.CurrentCultureIgnoreCase.GetHashCode(name));

    }

    #endregion

  }

}
