using System;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu;

namespace Torvolio.CaltaRa.Model
{
  /// <summary>
  ///     An instance of this class represents Story data.
  /// </summary>
  [Serializable]
  [ClassVersion(3)]
  public class StoryProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
  {
                #region "members"
    #region "private"
    //--- general ---
    /// <summary>
    ///     A value indicating the story's height.
    /// </summary>
    private double height;

    /// <summary>
    ///     A value indicating the story's level.
    /// </summary>
    private double level;

    //--- presets ---
    /// <summary>
    ///     A value indicating the default height difference between the story and an adjacent story below.
    /// </summary>
    private double floorHeightPreset;

    /// <summary>
    ///     A value indicating the default ceiling height.
    /// </summary>
    private double ceilingHeightPreset;

    /// <summary>
    ///     A value indicating the default ceiling suspension height.
    /// </summary>
    private double ceilingSuspensionHeightPreset;

    /// <summary>
    ///     A value indicating the default cladding thickness.
    /// </summary>
    private double claddingThicknessPreset;

    /// <summary>
    ///     A value indicating the default paneling thickness.
    /// </summary>
    private double panelingThicknessPreset;

    /// <summary>
    ///     A value indicating the ceiling suspension below this is automatically determined.
    /// </summary>
    private bool automaticCeiling;
    #endregion

    /// <summary>
    ///     Identifies this class unambiguously within the assembly.
    /// </summary>
    private const int classId = 3;
    #endregion
    #region "construction"
    /// <summary>
    ///     Initializes a new instance of the <see cref="StoryProperties" /> class.
    /// </summary>
    public StoryProperties() : base(typeof (BStory), 0)
    {
      // Version 3 adds AutomaticCeiling to the persisted data. It must match GetObjectData.
      DataVersion = 3;

      // general
      objectName = ResourceHelper.GetString("strDefaultStoryName");
      // The starting height is 2.8 and the level is 0. The presets here differ from the fallbacks
      // in ReadDefaults: floor 0.08 against 0.1, and ceiling 0.16 against 0.1.
      height = 2.8;
      level = 0;

      // presets
      floorHeightPreset = 0.08;
      ceilingHeightPreset = 0.16;
      ceilingSuspensionHeightPreset = 0.1;
      claddingThicknessPreset = 0.04;
      panelingThicknessPreset = 0;

      // A new story starts with the ceiling suspension determined automatically.
      automaticCeiling = true;
    }

    /// <summary>
    ///     Initializes a new instance of the <see cref="StoryProperties" /> class by copying values from another
    ///     <see cref="StoryProperties" /> object.
    /// </summary>
    /// <param name="source">The source object from which to copy values.</param>
    /// <exception cref="CyUtil.BaseArgumentNullException">Thrown if the specified parameter is a null reference.</exception>
    public StoryProperties(StoryProperties source) : base(source)
    {
      // As in the room copy constructor, the base has already received source before this check.
      if (source == null)
      {
        throw new BaseArgumentNullException(nameof(source), "Trying to initialize a 'StoryProperties' object using a null reference.");
      }
      source.CopyIntoStoryProperties(this);
    }

    /// <summary>
    ///     Initializes an instance of this object based on serialization data.
    ///     Note that the constructor is protected so it's not accessible from the outside.
    /// </summary>
    /// <param name="info">Serialization information as a <i>SerializationInfo</i> object.</param>
    /// <param name="context">Additional context for deserialization as a <i>StreamingContext</i> object.</param>
    /// <exception cref="System.Runtime.Serialization.SerializationException">
    ///     Thrown in case of any error in the
    ///     serialization/deserialization process.
    /// </exception>
    protected StoryProperties(System.Runtime.Serialization.SerializationInfo info,
                              System.Runtime.Serialization.StreamingContext context) : base(info, context)
    {
      // These five values exist in every data version, so a missing entry throws
      // SerializationException.
      height = (double)info.GetValue("Height", typeof (double));
      floorHeightPreset = (double)info.GetValue("FloorHeightPreset", typeof (double));
      ceilingHeightPreset = (double)info.GetValue("CeilingHeightPreset", typeof (double));
      ceilingSuspensionHeightPreset = (double)info.GetValue("CeilingSuspensionHeightPreset", typeof (double));
      claddingThicknessPreset = (double)info.GetValue("CladdingThicknessPreset", typeof (double));
      // Defaults for fields that older streams lack. Version 0 gives level 0, and versions below 2
      // give paneling 0.
      level = 0;
      panelingThicknessPreset = 0;
      if (DataVersion >= 1)
      {
        level = (double)info.GetValue("Level", typeof (double));
      }
      if (DataVersion >= 2)
      {
        panelingThicknessPreset = (double)info.GetValue("PanelingThicknessPreset", typeof (double));
      }
      automaticCeiling = true;
      // Only AutomaticCeiling is guarded. A missing or unreadable entry is logged as a warning and
      // leaves it true, instead of failing the whole load.
      try
      {
        if (DataVersion >= 3)
        {
          automaticCeiling = info.GetBoolean("AutomaticCeiling");
        }
      }
      catch (Exception e)
      {
        Logging.Log(this, "Deserialization constructor", e.Message, LoggingType.Warning);
      }
    }
    #endregion

    #region "properties"
    /// <summary>
    ///     Gets or sets a value indicating the story's height.
    /// </summary>
    /// <value>A value indicating the story's height.</value>
    public double Height
    {
      get
      {
        return height;
      }
      set
      {
        height = value;
      }
    }

    /// <summary>
    ///     Gets a value indicating the story's clear height.
    /// </summary>
    /// <value>A value indicating the story's clear height.</value>
    public double ClearHeight
    {
      get
      {
        // Example: height 2.8, floor 0.08 and ceiling 0.16 give 2.56. No clamp is applied, so
        // large presets can give a negative result.
        return height - floorHeightPreset - ceilingHeightPreset;
      }
    }

    /// <summary>
    ///     Gets a value indicating the story's height to the story below.
    /// </summary>
    /// <value>A value indicating the story's height to the story below.</value>
    public double StoryHeight
    {
      get
      {
        // z absmass bis unterkante oberes geschossrohfussboden

        var pThisStory = Parent as BStory;
        if (pThisStory != null && pThisStory.Building != null)
        {
          // The second argument true asks for the adjacent story below, going by the property's
          // summary.
          var pLowerStory = pThisStory.Building.GetAdjacentStory(pThisStory, true);
          if (pLowerStory != null)
          {
            // Example: height 2.8, own floor 0.08 and lower floor 0.1 give 2.82. A story without a
            // lower neighbour, or without a building, returns its plain height.
            return height - floorHeightPreset + pLowerStory.Props.floorHeightPreset;
          }
        }
        return height;
      }
    }

    /// <summary>
    ///     Gets or sets a value indicating the story's level.
    /// </summary>
    /// <value>A value indicating the story's level.</value>
    public double Level
    {
      get
      {
        return level;
      }
      set
      {
        level = value;
      }
    }

    /// <summary>
    ///     Gets or sets a value indicating the default height difference between the story and an adjacent story below.
    /// </summary>
    /// <value>A value indicating the default height difference between the story and an adjacent story below.</value>
    public double FloorHeightPreset
    {
      get
      {
        return floorHeightPreset;
      }
      set
      {
        floorHeightPreset = value;
      }
    }

    /// <summary>
    ///     Gets or sets a value indicating the default ceiling height.
    /// </summary>
    /// <value>A value indicating the default ceiling height.</value>
    public double CeilingHeightPreset
    {
      get
      {
        return ceilingHeightPreset;
      }
      set
      {
        ceilingHeightPreset = value;
      }
    }

    /// <summary>
    ///     Gets or sets a value indicating the default ceiling suspension height.
    /// </summary>
    /// <value>A value indicating the default ceiling suspension height.</value>
    public double CeilingSuspensionHeightPreset
    {
      get
      {
        return ceilingSuspensionHeightPreset;
      }
      set
      {
        ceilingSuspensionHeightPreset = value;
      }
    }

    /// <summary>
    ///     Gets or sets a value indicating the default cladding thickness.
    /// </summary>
    /// <value>A value indicating the default cladding thickness.</value>
    public double CladdingThicknessPreset
    {
      get
      {
        return claddingThicknessPreset;
      }
      set
      {
        claddingThicknessPreset = value;
      }
    }

    /// <summary>
    ///     Gets or sets a value indicating the default paneling thickness.
    /// </summary>
    /// <value>A value indicating the default paneling thickness.</value>
    public double PanelingThicknessPreset
    {
      get
      {
        return panelingThicknessPreset;
      }
      set
      {
        panelingThicknessPreset = value;
      }
    }

    /// <summary>
    ///     Gets or sets a value indicating the automatic setup of a ceiling suspension.
    /// </summary>
    public bool AutomaticCeiling
    {
      get
      {
        return automaticCeiling;
      }
      set
      {
        automaticCeiling = value;
      }
    }
    #endregion

    #region "helpers"
    /// <summary>
    ///     Sets the default name of the story.
    /// </summary>
    /// <param name="above">Indicates whether the new story is above or below the existing one.</param>
    public void SetDefaultName(bool above)
    {
      // transformation rules:
      // {1}.OG -> {2}.OG
      // so find number, replace, and replace OG/UG

      string oldName = objectName;
      // The name is compared case-insensitively with the localized default name.
      string defaultName = ResourceHelper.GetString("strDefaultStoryName");
      int cStories = 1;
      // Only a BBuilding parent counts stories. Otherwise cStories stays 1 and the name is always
      // reset to the first upper or lower story.
      var pBuilding = Parent as BBuilding;
      if (pBuilding != null)
      {
        cStories = pBuilding.Stories.Count;
      }

      // A default-named story, or the only story, always becomes "1." plus the upper or lower
      // label. This is independent of neighbours.
      if (string.Compare(oldName, defaultName, true) == 0 || cStories == 1)
      {
        // new
        if (above)
        {
          // The interpolation {1} is the constant 1 and yields the text "1. " before the label.
          objectName = $"{1}. {ResourceHelper.GetString("strDefaultUpperStoryName")}";
        }
        else
        {
          objectName = $"{1}. {ResourceHelper.GetString("strDefaultLowerStoryName")}";
        }
      }
      else
      {
        // If the old name cannot be parsed, the generic new-story name is used.
        if (!TransformStoryName(oldName, above))
        {
          objectName = $"{ResourceHelper.GetString("strDefaultNewStoryName")}";
        }
      }
    }
    #endregion

    #region Interface members
    #region ICyDialogData

    /// <summary>
    ///     Copies all values in this object to the specified destination object.
    /// </summary>
    /// <param name="destination">The destination object.</param>
    /// <exception cref="CyUtil.BaseArgumentNullException">Thrown if the specified parameter is a null reference.</exception>
    /// <exception cref="CyUtil.BaseArgumentException">Thrown if 'destination' is of different type.</exception>
    public override void CopyValuesTo(CyDialogData destination)
    {
      if (destination == null)
      {
        throw new BaseArgumentNullException(nameof(destination));
      }
      if (destination == this)
      {
        return;
      }
      var sp = destination as StoryProperties;
      if (sp == null)
      {
        throw new BaseArgumentException("Parameter 'destination' is not of type 'StoryProperties'.");
      }
      CopyIntoStoryProperties(sp);
    }
    #endregion

    #region ICyDialogPageProvider
    /// <summary>
    ///     Adds <i>CyUserDialogPage</i> derived pages to a dialog tree.
    /// </summary>
    /// <param name="args">A <i>CyDialogPageArgs</i> class, containing the parent tree node and a reference to the dialog.</param>
    /// <returns><b>true</b> if the call was successful, otherwise <b>false</b>.</returns>
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      if (args == null)
      {
        return false;
      }
      // Unlike the room page, only a list image is set.
      var dialogPage = new StoryPropertiesPage();
      dialogPage.SetDataReference(this);
      dialogPage.ListImage = ResourceHelper.LoadBitmap("imgStoryProps32");
      if (args.ParentPageNode != null)
      {
        args.ParentPageNode.PageNodes.Add(dialogPage);
      }
      else
      {
        args.PageContainer.PageNodes.Add(dialogPage);
      }
      return true;
    }
    #endregion

    #region ICyDialogDefaultsProvider

    /// <summary>
    ///     Loads managed class defaults for the dialog pages and updates the options dialog.
    /// </summary>
    /// <param name="eventArgs">A <i>CyDialogDefaultsEventArgs</i> object, containing a default configuration category.</param>
    /// <returns>
    ///     <b>true</b>, if the operation succeeds, otherwise <b>false</b>.
    /// </returns>
    public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      // eventArgs is dereferenced before any null test.
      CyConfigCategory dc = eventArgs.ConfigCategory;
      if (dc == null)
      {
        return false;
      }
      // Each missing or null option falls back to a hard-coded value. Those values are not always
      // the constructor defaults. The casts require the stored values to be boxed double or bool,
      // otherwise InvalidCastException is thrown.
      CyConfigOption option = dc.Options["Height"];
      if (option != null && option.Value != null)
      {
        height = (double)option.Value;
      }
      else
      {
        height = 2.8;
      }
      option = dc.Options["FloorHeightPreset"];
      if (option != null && option.Value != null)
      {
        floorHeightPreset = (double)option.Value;
      }
      else
      {
        floorHeightPreset = 0.1;
      }
      option = dc.Options["CeilingHeightPreset"];
      if (option != null && option.Value != null)
      {
        ceilingHeightPreset = (double)option.Value;
      }
      else
      {
        ceilingHeightPreset = 0.1;
      }
      option = dc.Options["CeilingSuspensionHeightPreset"];
      if (option != null && option.Value != null)
      {
        ceilingSuspensionHeightPreset = (double)option.Value;
      }
      else
      {
        ceilingSuspensionHeightPreset = 0.1;
      }
      option = dc.Options["CladdingThicknessPreset"];
      if (option != null && option.Value != null)
      {
        claddingThicknessPreset = (double)option.Value;
      }
      else
      {
        claddingThicknessPreset = 0.04;
      }
      option = dc.Options["PanelingThicknessPreset"];
      if (option != null && option.Value != null)
      {
        panelingThicknessPreset = (double)option.Value;
      }
      else
      {
        panelingThicknessPreset = 0.0;
      }
      option = dc.Options["Level"];
      if (option != null && option.Value != null)
      {
        level = (double)option.Value;
      }
      else
      {
        level = 0.0;
      }
      option = dc.Options["AutomaticCeiling"];
      if (option != null && option.Value != null)
      {
        automaticCeiling = (bool)option.Value;
      }
      else
      {
        automaticCeiling = true;
      }
      // Fields are replaced in place. A partly read category still yields a complete set of
      // values.
      return true;
    }

    /// <summary>
    ///     Store managed class defaults from the dialog pages.
    /// </summary>
    /// <param name="eventArgs">A <i>CyDialogDefaultsEventArgs</i> object containing a default configuration category.</param>
    /// <returns>
    ///     <b>true</b>, if the operation succeeds, otherwise <b>false</b>.
    /// </returns>
    public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
    {
      CyConfigCategory dc = eventArgs.ConfigCategory;
      if (dc == null)
      {
        return false;
      }

      // The second indexer argument true appears to create the option when it is absent. The null
      // check covers the case where it still comes back null.
      CyConfigOption option = dc.Options["Height", true];
      if (option != null)
      {
        option.Value = height;
      }

      option = dc.Options["FloorHeightPreset", true];
      if (option != null)
      {
        option.Value = floorHeightPreset;
      }

      option = dc.Options["CeilingHeightPreset", true];
      if (option != null)
      {
        option.Value = ceilingHeightPreset;
      }

      option = dc.Options["CeilingSuspensionHeightPreset", true];
      if (option != null)
      {
        option.Value = ceilingSuspensionHeightPreset;
      }

      option = dc.Options["CladdingThicknessPreset", true];
      if (option != null)
      {
        option.Value = claddingThicknessPreset;
      }

      option = dc.Options["PanelingThicknessPreset", true];
      if (option != null)
      {
        option.Value = panelingThicknessPreset;
      }

      option = dc.Options["Level", true];
      if (option != null)
      {
        option.Value = level;
      }

      option = dc.Options["AutomaticCeiling", true];
      if (option != null)
      {
        option.Value = automaticCeiling;
      }

      // The result reflects persisting the whole configuration, not just this category.
      return dc.Configuration.PersistChanges();
    }
    #endregion

    #region ICloneable

    /// <summary>
    ///     Creates and returns a copy of this object.
    /// </summary>
    /// <returns>An object that is a copy of this instance.</returns>
    public override object Clone()
    {
      // All fields are value types or strings, so the clone is independent.
      return new StoryProperties(this);
    }
    #endregion

    #region ISerializable

    
    /// <inheritdoc />
    public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, 
                                       System.Runtime.Serialization.StreamingContext context)
    {
      // Forces the current layout, so every save writes the version-3 field set, including Level
      // and PanelingThicknessPreset.
      DataVersion = 3;

      base.GetObjectData(info, context);

      // story height
      info.AddValue("Height", height);

      // half-finished floor height
      info.AddValue("FloorHeightPreset", floorHeightPreset);

      // suspended ceiling height
      info.AddValue("CeilingHeightPreset", ceilingHeightPreset);

      // ceiling suspension height
      info.AddValue("CeilingSuspensionHeightPreset", ceilingSuspensionHeightPreset);

      // cladding thickness
      info.AddValue("CladdingThicknessPreset", claddingThicknessPreset);

      // paneling thickness
      info.AddValue("PanelingThicknessPreset", panelingThicknessPreset);

      // level
      info.AddValue("Level", level);

      // Written last. Readers from version 3 on expect it, and the reader tolerates its absence.
      info.AddValue("AutomaticCeiling", automaticCeiling);
    }
    #endregion
    #endregion

    #region "helpers"
    /// <summary>
    ///     Transforms an object name.
    /// </summary>
    /// <param name="sName">The name to be transformed.</param>
    /// <param name="above">Indicates whether o add or subtract.</param>
    /// <returns><b>true</b> if transformation succeeds, otherwise <b>false</b>.</returns>
    private bool TransformStoryName(string sName, bool above)
    {
      // iPos > 0 requires at least one character before the first dot. A name starting with a dot,
      // or without one, is not transformed.
      int iPos = sName.IndexOf('.');
      if (iPos > 0)
      {
        // transformation rules do apply
        string sNumber = sName.Substring(0, iPos);

        // Convert.ToInt32 throws on non-numeric text or overflow. The catch turns that into false,
        // so the caller uses the generic name.
        try
        {
          // store the converted number
          int iTest = Convert.ToInt32(sNumber);

          // zero is invalid so reject the operation
          if (iTest > 0)
          {
            // see if name is "OG" 
            if (sName.IndexOf(ResourceHelper.GetString("strDefaultUpperStoryName")) >= 0)
            {
              // transformation remaining part now
              if (above)
              {
                // Upper stories count up when inserting above. Example: "2. X" becomes "3. X"
                // above and "1. X" below.
                iTest++;
              }
              else
              {
                iTest--;
              }
              // Reaching zero means the ground level, so the default story name is used instead of
              // "0.".
              if (iTest <= 0)
              {
                objectName = ResourceHelper.GetString("strDefaultStoryName");
              }
              else
              {
                objectName = $"{iTest}. {ResourceHelper.GetString("strDefaultUpperStoryName")}";
              }
              return true;
            }

              // see if name is "UG"
            if (sName.IndexOf(ResourceHelper.GetString("strDefaultLowerStoryName")) >= 0)
            {
              // transformation remaining part now
              if (above)
              {
                // Lower stories count down when inserting above. Example: "1. Y" above gives zero,
                // so the default name is used.
                iTest--;
              }
              else
              {
                iTest++;
              }
              if (iTest <= 0)
              {
                objectName = ResourceHelper.GetString("strDefaultStoryName");
              }
              else
              {
                objectName = $"{iTest}. {ResourceHelper.GetString("strDefaultLowerStoryName")}";
              }
              return true;
            }
            // A positive number with neither label is not transformed. A number of zero or less
            // falls through to the final false.
            return false;
          }
        }
        catch
        {
          return false;
        }
      }
      return false;
    }
    /// <summary>
    ///     Copies certain object's values into another <i>StoryProperties</i> object.
    /// </summary>
    /// <param name="destination">The destination object.</param>
    private void CopyIntoStoryProperties(StoryProperties destination)
    {
      // All persisted story fields are copied directly, bypassing the setters.
      destination.objectName = objectName;
      destination.height = height;
      destination.floorHeightPreset = floorHeightPreset;
      destination.ceilingHeightPreset = ceilingHeightPreset;
      destination.ceilingSuspensionHeightPreset = ceilingSuspensionHeightPreset;
      destination.claddingThicknessPreset = claddingThicknessPreset;
      destination.panelingThicknessPreset = panelingThicknessPreset;
      destination.level = level;
      destination.automaticCeiling = automaticCeiling;
    }
    #endregion
  }
}
