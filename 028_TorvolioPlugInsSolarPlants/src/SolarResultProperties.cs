using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.Serialization;
using Torvolio.PlugIns.SolarPlants.Resources;

//! Contains the main GUI for the SolarPlant plugin
namespace Torvolio.PlugIns.SolarPlants
{
  //! Properties of the SolarResult 
  /*!
    Internal data of the SolarResult.
  */
  //!_utf8 \version 9.0.0
  //!_utf8 \date 07/24/2014
  [Serializable]
  [ClassVersion(10)]
  public class SolarResultProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
  {

    [Flags]
    //! Warning flags of the result
    /*!
      These flags contain warnings, which will be set during the
      internal computation process. In the SolarResult dialog can
      appropriate warnings displayed to the user.
    */
    public enum SolarResultFlags
    {
      None = 0,                 //!< no flags set
      WarningDifferentModules = 1      //!< flag that different modules were detected
    }

    // data of whole plant
    private int m_numberOfModules;    // sum of modules in plant
    private double m_moduleArea;      // sum of module area in plant
    private double m_sumPeakPower;    // sum of peak power in plant
    private double m_peakPowerPerSquareMeter;    // peak power per square meter

    private double m_energyPerSquareMeter;    // energy per square meter
    private double m_energyPerYear;    // energy per year
    private double m_reimbursementPerYear; // theoretical volume of earnings
    private double m_reimbursementPerSquareMeter; // theoretical volume of earnings
    private double m_reimbursementAverage; // theoretical volume of earnings in €/Mwh

    private SolarResultFlags m_resultFlags; // flags of warnings

    private readonly List<PlantSection> m_plantSections; // childs

    private double m_regionalSolarYields;  // m_regionalSolarYields of location in kWh/kWp
    private SolarReimbursementData m_reimbursementData; // solar reimbursement data source
    /// <summary>
    /// The default yield is written in the same scale that Compute divides by 1000.
    /// </summary>
    private const double c_fixedRegionalSolarYields = 1100000.0; // m_regionalSolarYields of location in kWh/kWp; default is 1100 kWh/kWp

    private double m_inverterEfficiency;   // efficiency of inverter in percent
    private const string c_fixedReimbursementLocale = "DE"; // locale used for default reimbursement data pack
    private const double c_fixedInverterEfficiency = 0.95; // assumed m_inverterEfficiency (for the case you can't get data from the inverter!)

    private double m_commonLosses; // other losses (snow cover, obstructed view, cabling, modultolerance, module temperature etc) in percent
    /// <summary>
    /// This is a ratio, so 0.3 means 30 percent.
    /// </summary>
    private double m_ownConsumptionPercentage = 0.3; // own consumption ratio in percent
    private double m_actualPriceOfPower = 0.2599; // actual price of own consumed power in €/kWh
    /// <summary>
    /// This is a fraction, so 0.20 is 20 percent, added to the inverter loss in PerformanceRatio.
    /// </summary>
    private const double c_fixedCommonLosses = 0.20; // assumed m_commonLosses (for the case you can't get exact datas!)

    //! Standard constructor.
    /*!
      Standard constructor for ase solar plant properties.
    */
    public SolarResultProperties()
      : base(typeof(BaseSolarData), 0)
    {
      // evt. version update
      DataVersion = 10;

      m_plantSections = new List<PlantSection>();
      Initialize(false);

      // set defaults
      m_regionalSolarYields = c_fixedRegionalSolarYields;
      m_reimbursementData = SolarReimbursementData.CreateDefaultData(c_fixedReimbursementLocale);
      m_inverterEfficiency = c_fixedInverterEfficiency;
      m_commonLosses = c_fixedCommonLosses;
    }

    //! Copy constructor.
    /*!
      Copy constructor for solar result properties.
      \param source A source object to copy the properties from.
    */
    public SolarResultProperties(SolarResultProperties source)
      : base(source)
    {
      // The capacity is kept at least 1 when the source has no sections.
      m_plantSections = new List<PlantSection>(source.m_plantSections.Count > 0 ? source.m_plantSections.Count : 1);
      foreach (PlantSection section in source.m_plantSections)
      {
        // Each section is rebuilt with this object as owner, so the copy does not share sections
        // with the source.
        m_plantSections.Add(new PlantSection(this, section));
      }

      // set follow-up data
      source.CopyValuesTo(this, true);
    }

    //! Deserialization constructor. Restores data from SerializationInfo
    //!_utf8 \version 12.0.0
    //!_utf8 \date 06/18/2015
    protected SolarResultProperties(SerializationInfo info, StreamingContext context)
      : base(info, context)
    {
      // Initialize runs without sections because the list was just created. The result fields are
      // not serialized here, so they start at zero until Compute runs.
      m_plantSections = new List<PlantSection>();
      Initialize(false);

      // Any missing key puts every setting in this block back to its fixed default. Values already
      // read are not kept.
      try
      {
        m_regionalSolarYields = info.GetDouble("regionalSolarYields");

        // read data depending on version, older versions stored the reimbursement levels
        // and the losses separately
        if (DataVersion >= 10)
        {
          m_reimbursementData = (SolarReimbursementData)info.GetValue("reimbursementData", typeof(SolarReimbursementData));
          m_inverterEfficiency = info.GetDouble("InverterEfficiency");
          m_commonLosses = info.GetDouble("CommonLosses");

          // fetch new properties introduced with core math data revision 10
          m_actualPriceOfPower = info.GetDouble("ActualPriceOfPower");
          m_ownConsumptionPercentage = info.GetDouble("OwnConsumptionPercentage");
        }
        else
        {
          m_reimbursementData = SolarReimbursementData.CreateDefaultData(c_fixedReimbursementLocale);

          // The four old levels are written over the default German pack by index, so that pack
          // must have at least four levels.
          m_reimbursementData.Levels[0] = info.GetDouble("reimbursementLevel1");
          m_reimbursementData.Levels[1] = info.GetDouble("reimbursementLevel2");
          m_reimbursementData.Levels[2] = info.GetDouble("reimbursementLevel3");
          m_reimbursementData.Levels[3] = info.GetDouble("reimbursementLevel4");
          m_inverterEfficiency = info.GetDouble("InverterEfficiency");

          var certainAvailability = info.GetDouble("Availability"); // was stored as 0..1
          var wiringLosses = info.GetDouble("WiringLosses"); // was stored as 0..1
          var globalSolarLosses = info.GetDouble("GlobalSolarLosses"); // was stored as 0..1
          // Older data stored availability as a value to keep and the other two as losses, so
          // availability is inverted before adding. For 0.98, 0.02 and 0.1, the combined loss is
          // 0.02 + 0.02 + 0.1 = 0.14.
          m_commonLosses = 1.0 - certainAvailability + wiringLosses + globalSolarLosses; // combined common losses in 0..1
        }
      }
      catch (Exception ex)
      {
        // deserialization error, restore defaults
        m_regionalSolarYields = c_fixedRegionalSolarYields;
        m_reimbursementData = SolarReimbursementData.CreateDefaultData(c_fixedReimbursementLocale);

        m_inverterEfficiency = c_fixedInverterEfficiency;
        m_commonLosses = c_fixedCommonLosses;

        Logging.Log(this, ex);
      }
    }

    //! Clone method.
    /*!
     Each object wich is derived from ICyClonable has to overwrite the Clone() method, to create a copy of itself.
     The declaration of the new type should be an Copy Constructor.

     \returns a clone of the derived type
     \sa BaseData
    */
    //!_utf8 \version 8.8.0
    //!_utf8 \date 03/31/2014
    public override object Clone()
    {
      return new SolarResultProperties(this);
    }

    //! Serialization.
    //!_utf8 \version 12.0.0
    //!_utf8 \date 06/18/2015
    public override void GetObjectData(SerializationInfo info, StreamingContext context)
    {
      // force serialization with new version
      DataVersion = 10;
      // base class properties
      base.GetObjectData(info, context);
      // other properties
      info.AddValue("regionalSolarYields", m_regionalSolarYields);
      info.AddValue("reimbursementData", m_reimbursementData);
      info.AddValue("InverterEfficiency", m_inverterEfficiency);
      info.AddValue("CommonLosses", m_commonLosses);

      info.AddValue("OwnConsumptionPercentage", m_ownConsumptionPercentage);
      info.AddValue("ActualPriceOfPower", m_actualPriceOfPower);
    }

    //! Copies values from an other dialog data.
    /*!
    This method copies all data from origin to this. Useful for dialog
    implementations or editors.
    \param destination The dialog data to get the values from.
    */
    public override void CopyValuesTo(CyDialogData destination)
    {
      if (destination == null)
        throw new BaseArgumentNullException(nameof(destination));
      // Copying onto itself would clear the section list before reading from it, so it returns
      // early.
      if (ReferenceEquals(destination, this))
        return;
      var dataDest = destination as SolarResultProperties;
      // A destination of another type is ignored without an error.
      if (dataDest == null)
        return;

      // parent version
      CopyValuesTo(dataDest, false);
    }

    #region Data properties general

    //! number of modules
    public int NumberOfModules
    {
      get { return m_numberOfModules; }
      set { m_numberOfModules = value; }
    }

    //! module area
    public double ModuleArea
    {
      get { return m_moduleArea; }
      set { m_moduleArea = value; }
    }

    //! sum peak power
    public double SumPeakPower
    {
      get { return m_sumPeakPower; }
      set { m_sumPeakPower = value; }
    }

    //! peak power per square meter
    public double PeakPowerPerSquareMeter
    {
      get { return m_peakPowerPerSquareMeter; }
      set { m_peakPowerPerSquareMeter = value; }
    }

    //! energy per square meter
    public double EnergyPerSquareMeter
    {
      get { return m_energyPerSquareMeter; }
      set { m_energyPerSquareMeter = value; }
    }

    //! energy per year
    public double EnergyPerYear
    {
      get { return m_energyPerYear; }
      set { m_energyPerYear = value; }
    }

    //! theoretical volume of earnings
    public double ReimbursementPerYear
    {
      get { return m_reimbursementPerYear; }
      set { m_reimbursementPerYear = value; }
    }

    //! theoretical volume of earnings
    public double ReimbursementPerSquareMeter
    {
      get { return m_reimbursementPerSquareMeter; }
      set { m_reimbursementPerSquareMeter = value; }
    }

    //! theoretical volume of earnings in €/Mwh
    public double ReimbursementAverage
    {
      get { return m_reimbursementAverage; }
      set { m_reimbursementAverage = value; }
    }

    //! flags of warnings
    public SolarResultFlags ResultFlags
    {
      get { return m_resultFlags; }
      set { m_resultFlags = value; }
    }

    //! m_regionalSolarYields of location
    public double RegionalSolarYields
    {
      get { return m_regionalSolarYields; }
      set { m_regionalSolarYields = value; }
    }

    //! solar reimbursement data source
    public SolarReimbursementData ReimbursementData
    {
      get { return m_reimbursementData; }
      set
      {
        // If the type and Identifier match, values go into the existing instance so anything
        // holding it sees the change. Otherwise a clone is stored, so this object never shares the
        // caller's instance.
        if (value != null)
        {
          // transfer only values if both have the same type AND identifier, otherwise completely
          // replace values with new ones
          if (m_reimbursementData != null &&
              m_reimbursementData.GetType() == value.GetType() &&
              m_reimbursementData.Identifier.Equals(value.Identifier))
          {
            m_reimbursementData.CopyValuesFrom(value);
          }
          else
          {
            m_reimbursementData = (SolarReimbursementData)value.Clone();
          }
        }
        else
        {
          m_reimbursementData = null;
        }
      }
    }

    //! efficiency of inverter
    public double InverterEfficiency
    {
      get { return m_inverterEfficiency; }
      set { m_inverterEfficiency = value; }
    }

    //! combined losses as defined with EEG 2014
    public double CommonLosses
    {
      get { return m_commonLosses; }
      set { m_commonLosses = value; }
    }

    //! returns performance ratio as calculated by EEG 2014, used only for reporting
    public double PerformanceRatio
    {
      // The inverter loss (1 - efficiency) and the common losses are added and clamped to 0..1
      // before subtracting from 1. With 0.95 and 0.20, the ratio is 1 - 0.25 = 0.75. If the losses
      // reach 1 or more, the ratio is 0.
      get { return 1 - Torvolio.CyMath.Util.Max(0.0, Torvolio.CyMath.Util.Min(1.0, (1 - m_inverterEfficiency) + m_commonLosses)); }
    }

    //! own consumption percentage
    //!_utf8 \version 11.0.0
    //!_utf8 \date 12/11/2014
    public double OwnConsumptionPercentage
    {
      get { return m_ownConsumptionPercentage; }
      set { m_ownConsumptionPercentage = value; }
    }

    //! actual price of power
    public double ActualPriceOfPower
    {
      get { return m_actualPriceOfPower; }
      set { m_actualPriceOfPower = value; }
    }

    //! Property to get the internal list of plant sections.
    internal List<PlantSection> PlantSections
    {
      get { return m_plantSections; }
    }

    #endregion

    #region ICyDialogPageProvider Members

    //! Adds pages to a dialog.
    /*!
    The method adds the three pages of this data type within a folder structure.
    \param args The page dialog arguments.
    \returns True, when the operation succeeds.
    */
    //!_utf8 \version 8.3.1
    //!_utf8 \date 1/17/2014
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      // Without args no pages are added. The order of adding decides the page order: results,
      // plant, then parameters.
      if (args == null)
        return false;

      args.PageDialog.Text = Strings.strResultsDialog;

      var resultPage = new SolarResultPropertiesPage();
      ((CyDialogPage)resultPage).SetDataReference(this);
      ((CyDialogPage)resultPage).ListImage = Images.imgCalc32;
      ((CyDialogPage)resultPage).TreeImage = Images.imgCalc16;
      // Pages go under the parent node when one exists, otherwise at the top level of the
      // container.
      if (args.ParentPageNode != null)
        args.ParentPageNode.PageNodes.Add(resultPage);
      else
        args.PageContainer.PageNodes.Add(resultPage);


      var plantPage = new SolarResultPlantPage(true);
      ((CyDialogPage)plantPage).SetDataReference(this);
      ((CyDialogPage)plantPage).ListImage = Images.imgPlant32;
      ((CyDialogPage)plantPage).TreeImage = Images.imgPlant16;
      if (args.ParentPageNode != null)
        args.ParentPageNode.PageNodes.Add(plantPage);
      else
        args.PageContainer.PageNodes.Add(plantPage);

      var parameterPage = new SolarResultParameterPage(true);
      ((CyDialogPage)parameterPage).SetDataReference(this);
      ((CyDialogPage)parameterPage).ListImage = Images.imgSettings32;
      ((CyDialogPage)parameterPage).TreeImage = Images.imgSettings16;
      if (args.ParentPageNode != null)
        args.ParentPageNode.PageNodes.Add(parameterPage);
      else
        args.PageContainer.PageNodes.Add(parameterPage);

      return true;
    }

    #endregion

    #region ICyDialogDefaultsProvider Members

    //! Reads default values from config categories.
    /*!
    Implementors of this interface must implement this method to
    read their default values from config files.
    \param eventArgs The event argument containing the configuartion category.
    \returns True on success.
    */
    //!_utf8 \version 8.3.1
    //!_utf8 \date 1/20/2014
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory category = eventArgs.ConfigCategory;
      if (category == null)
        return false;

      m_regionalSolarYields = category.GetValue<double>("regionalSolarYields", c_fixedRegionalSolarYields);
      string reimbursementLocale = category.GetValue<string>("reimbursementLocale", c_fixedReimbursementLocale);
      string reimbursementIdentifier = category.GetValue<string>("reimbursementIdentifier", string.Empty);
      // The pack is only rebuilt when the configured locale differs, so any values already held
      // for the same locale are kept.
      if (m_reimbursementData == null || !m_reimbursementData.Locale.Equals(reimbursementLocale))
      {
        // this will only happen if locale is invalid, otherwise there would be defaults
        m_reimbursementData = SolarReimbursementData.CreateDefaultData(reimbursementLocale);
      }
      // An empty identifier keeps the current pack. A different one loads that pack's levels from
      // its own config category.
      if (!string.IsNullOrEmpty(reimbursementIdentifier) && !m_reimbursementData.Identifier.Equals(reimbursementIdentifier))
      {
        // switch reimbursement data to other configuration
        m_reimbursementData.ReadFromConfig(SolarReimbursementData.GetReimbursementCategory(reimbursementLocale, reimbursementIdentifier));
      }

      m_inverterEfficiency = category.GetValue<double>("InverterEfficiency", c_fixedInverterEfficiency);
      m_commonLosses = category.GetValue<double>("CommonLosses", c_fixedCommonLosses);

      // These fallbacks match the field initializers so that missing keys keep the same defaults.
      m_actualPriceOfPower = category.GetValue<double>("ActualPriceOfPower", 0.2599);
      m_ownConsumptionPercentage = category.GetValue<double>("OwnConsumptionPercentage", 0.3);

      return true;
    }

    //! Writes current values as default values to the config category.
    /*!
    Implementors of this interface must implement this method to
    write their current values as defaults to config files.
    \param eventArgs The event argument containing the configuartion category.
    \returns True on success.
    */
    //!_utf8 \version 8.8.0
    //!_utf8 \date 2/20/2014
    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      // write default values
      CyConfigCategory category = eventArgs.ConfigCategory;
      if (category == null)
        return false;

      category.SetValue("regionalSolarYields", m_regionalSolarYields);
      if (m_reimbursementData != null)
      {
        category.SetValue("reimbursementLocale", m_reimbursementData.Locale);
        category.SetValue("reimbursementIdentifier", m_reimbursementData.Identifier);
        // The reimbursement levels are written to their own config storage before the final
        // persist below.
        m_reimbursementData.WriteToConfig();
      }

      category.SetValue("InverterEfficiency", m_inverterEfficiency);
      category.SetValue("CommonLosses", m_commonLosses);

      category.SetValue("ActualPriceOfPower", m_actualPriceOfPower);
      category.SetValue("OwnConsumptionPercentage", m_ownConsumptionPercentage);

      // The result of the whole call depends on whether the configuration could be saved.
      return category.Configuration.PersistChanges();
    }

    #endregion

    #region Internal Methods

    //! Initializes internal values without touching the sections.
    /*!
      \param initSections True, if the sections must be initialized too.
    */
    //!_utf8 \version 8.0.0
    //!_utf8 \date 11/4/2013
    public void Initialize(bool initSections)
    {
      m_moduleArea = 0.0;
      m_numberOfModules = 0;
      m_sumPeakPower = 0.0;
      m_peakPowerPerSquareMeter = 0.0;
      m_energyPerSquareMeter = 0.0;
      m_energyPerYear = 0.0;
      m_reimbursementPerYear = 0.0;
      m_reimbursementPerSquareMeter = 0.0;
      m_reimbursementAverage = 0.0;

      m_resultFlags = SolarResultFlags.None;
      // The result fields are always reset. The section list is cleared only on request, because
      // sections belong to the caller.
      if (initSections)
      {
        m_plantSections.Clear();
      }
    }

    //! Computes the summed values for the section groups.
    /*!
      Computes the summed values for the section groups.
      \param computeSections True, if the sections must be computed too.
    */
    //!_utf8 \version 8.5.2
    //!_utf8 \date 2/24/2014
    public void Compute(bool computeSections)
    {
      try
      {
        // go up to plant and compute stuff
        foreach (PlantSection section in m_plantSections)
        {
          // Compute only adds to the running totals, so call Initialize first or the module count,
          // area and peak power keep growing on every call. Each section contributes width times
          // height times its module count, so 10 modules of 1.0 by 1.6 add 16 m2.
          m_moduleArea += section.Width * section.Height * section.NumberOfModules;
          m_numberOfModules += section.NumberOfModules;
          m_sumPeakPower += section.PeakPower * section.NumberOfModules;

          if (computeSections)
            section.CalculateYields();
        }

        // This must run after the loop, because the area weights use the summed module area. With
        // no sections that area is zero, so the per-square-meter results below become NaN or
        // infinity rather than throwing, and the catch does not fire.
        double averageEffectiveYield = ComputeAverageEffectiveYield(m_moduleArea);

        m_peakPowerPerSquareMeter = m_sumPeakPower / m_moduleArea; // kWp/m2
        // The sum of peak power times the average effective yield is divided by 1000 for the unit
        // shown. For 5 kWp at a weighted yield of 950000, this gives 4750 kWh.
        m_energyPerYear = m_sumPeakPower * averageEffectiveYield / 1000.0; // kWh
        m_energyPerSquareMeter = m_energyPerYear / m_moduleArea; // kWh/m2

        // Without reimbursement data the energy results are kept, and the three reimbursement
        // fields keep whatever they held before.
        if (m_reimbursementData == null)
          return;

        // calculate values
        m_reimbursementPerYear = m_reimbursementData.ComputeReimbursementPerYear(
          m_sumPeakPower, m_energyPerYear
          );
        m_reimbursementPerSquareMeter = m_reimbursementPerYear / m_moduleArea;
        // The average is scaled by 1000 to give the €/MWh named on the field. For 500 € over 4750
        // kWh, this gives about 105.3.
        m_reimbursementAverage = m_reimbursementPerYear / m_energyPerYear * 1000.0;
      }
      catch (Exception ex)
      {
        Logging.Log(this, ex);
      }
    }

    //! Copies all values to destination, optionally without touching the sections.
    /*!
      \param dest A destination object to copy the properties to.
      \param skipSections True, if the sections must not be copied.
    */
    //!_utf8 \version 8.8.0
    //!_utf8 \date 3/13/2014
    private void CopyValuesTo(SolarResultProperties dest, bool skipSections)
    {
      dest.m_numberOfModules = m_numberOfModules;
      dest.m_moduleArea = m_moduleArea;
      dest.m_sumPeakPower = m_sumPeakPower;
      dest.m_peakPowerPerSquareMeter = m_peakPowerPerSquareMeter;
      dest.m_energyPerSquareMeter = m_energyPerSquareMeter;
      dest.m_energyPerYear = m_energyPerYear;
      dest.m_reimbursementPerYear = m_reimbursementPerYear;
      dest.m_reimbursementPerSquareMeter = m_reimbursementPerSquareMeter;
      dest.m_reimbursementAverage = m_reimbursementAverage;
      dest.m_resultFlags = m_resultFlags;

      if (!skipSections)
      {
        dest.m_plantSections.Clear();
        foreach (PlantSection section in m_plantSections)
        {
          // The new sections are created with dest as the owner argument.
          dest.m_plantSections.Add(new PlantSection(dest, section));
        }
      }

      // special attributes
      dest.m_regionalSolarYields = m_regionalSolarYields;
      // This goes through the property setter, not the field, so the destination gets a copy or an
      // in-place update instead of a shared reference.
      dest.ReimbursementData = m_reimbursementData;
      dest.m_inverterEfficiency = m_inverterEfficiency;
      dest.m_commonLosses = m_commonLosses;
      dest.m_ownConsumptionPercentage = m_ownConsumptionPercentage;
      dest.m_actualPriceOfPower = m_actualPriceOfPower;
    }

    //! Computes the averageEffectiveYield of this plant.
    /*!
      \param moduleArea Area of this plants modules.
      \returns Effective yield average.
    */
    double ComputeAverageEffectiveYield(double moduleArea)
    {
      double averageEffectiveYield = 0.0;
      foreach (PlantSection section in m_plantSections)
      {
        var sectionArea = section.Width * section.Height * section.NumberOfModules;
        // This averages the yield weighted by area. For sections of 12 m2 at 1000 and 4 m2 at 800
        // in a 16 m2 plant, the result is 0.75*1000 + 0.25*800 = 950.
        averageEffectiveYield += sectionArea / moduleArea * section.EffectiveYield;
      }
      return averageEffectiveYield;
    }

    #endregion
  }
}
