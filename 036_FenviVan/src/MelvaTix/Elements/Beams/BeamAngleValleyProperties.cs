/*
 * Holds the properties shared by beam angles and valleys: a default cross-section, three boolean
 * switches and a minimum thickness. All but the preferred dialog type are stored as attributes on
 * the node mNode rather than in fields. ReadDefaults and WriteDefaults move the three switches
 * between the node and a configuration category, each calling the base first. CopyValuesTo and
 * CopyValuesFrom check the peer's type, delegate to the base, then call CopyData. Subclasses
 * supply IsValley and Clone.
 */
using System;

using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyRoof;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyNcStruct;
using Torvolio.PrilaZo.Configuration;

using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.IxreTia;

namespace FenviVan.MelvaTix.Elements.Beams
{
  /// <summary>
  /// Base properties class for beam angles and valleys.
  /// </summary>
  [System.Serializable()]
  public abstract class BeamAngleValleyProperties: AECNcNodeElementProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
  {
    //--------------------------------------Constructor & Co.-------------------------------------
    public BeamAngleValleyProperties(Type baseObjectType, bool createDefaultMaterials): base(baseObjectType, 0, createDefaultMaterials)
    {
      // Default cross-section of 0.26 high by 0.12 wide, set only on fresh construction; copies
      // take the source's values instead.
      this.Height = 0.26;
      this.Width = 0.12;
    }

    public BeamAngleValleyProperties(BeamAngleValleyProperties source): base(source)
    {
      // After the base copy, values are copied again through CopyValuesFrom, which throws on a
      // null source and returns at once when the source is this instance.
      CopyValuesFrom(source);
    }

    /// <summary>
    /// Unlike the plain copy constructor, this one does not call CopyValuesFrom.
    /// </summary>
    public BeamAngleValleyProperties(BeamAngleValleyProperties source, NcNode ncNode): base(source, ncNode)
    {}

    protected BeamAngleValleyProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
    {}

    override public void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
    {
      base.GetObjectData(info, context);
    }


    override public abstract object Clone();

    public abstract bool IsValley {get;}

    private static void CopyData(BeamAngleValleyProperties a, BeamAngleValleyProperties b, bool assertDataValesPossible)
    {
    }

    private static void CopyData(BeamAngleValleyProperties a, BeamAngleValleyProperties b)
    {
      CopyData(a, b, true);
    }

    override public void CopyValuesTo(Torvolio.CyGUI.Base.CyDialogData destination)
    {
      // Checks run in order: a null destination throws, copying onto itself returns without
      // change, and a destination of another type throws below.
      if(destination == null)
        throw new BaseArgumentNullException("destination");
      if(destination == this)
        return;

      // A wrong type yields null here and is reported by the check below.
      BeamAngleValleyProperties destinationAsProps = destination as BeamAngleValleyProperties;

      if(destinationAsProps == null)
        throw new BaseArgumentException("Parameter has not type 'BeamAngleValleyProperties'.", "destination");

      base.CopyValuesTo(destination);
      // CopyData receives (destination, this) here and (this, source) in CopyValuesFrom, so its
      // first parameter is the receiving side in both directions.
      CopyData(destinationAsProps, this);
    }

    override public void CopyValuesFrom(Torvolio.CyGUI.Base.CyDialogData source)
    {
      // Mirrors CopyValuesTo with the same checks: null throws, self returns early, and another
      // type throws.
      if(source == null)
        throw new BaseArgumentNullException("source");
      if(source == this)
        return;

      BeamAngleValleyProperties sourceAsProps = source as BeamAngleValleyProperties;

      if(sourceAsProps == null)
        throw new BaseArgumentException("Parameter has not type 'BeamAngleValleyProperties'.", "source");

      base.CopyValuesFrom(source);
      CopyData(this, sourceAsProps);
    }

    //------------------------------------GUI Interface methods---------------------------------
    /// <summary>
    /// Fires the dialog page events; no pages of its own are added.
    /// </summary>
    /// <param name="args">DialogPageArgs to receive the dialogpages.</param>
    public bool AddDialogPages(CyDialogPageArgs args)
    {
      // Adds no pages of its own. It raises the adding and then the added event with the same args
      // so that listeners can insert pages, and it always returns true.
      AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
      FireAddingDialogPages(eventArgs);
      FireAddedDialogPages(eventArgs);
      return true;
    }

    //---------------------------------------ICyDialogDefaultsProvider Interface---------------------------

    /// <summary>
    /// Reads the default settings from the eventargs.
    /// </summary>
    override public bool ReadDefaults(Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs)
    {
      // Each switch takes its option only when the option exists and holds a bool; otherwise the
      // switch becomes false. Without a category all three are reset to false and false is
      // returned. An exception is logged and yields false, possibly after some switches were
      // already changed.
      try
      {
        base.ReadDefaults(eventArgs);

        CyConfigCategory cat = eventArgs.ConfigCategory;
        bool result = true;

        if(cat != null)
        {
          // For example, an option "GroundMove" holding the string "true" is not a bool, so
          // GroundMove becomes false.
          CyConfigOption option = cat.Options["GroundMove"];
          if(option != null && option.Value != null && option.Value is bool)
            this.GroundMove = (bool)option.Value;
          else
            this.GroundMove = false;

          option = cat.Options["DeepMove"];
          if(option != null && option.Value != null && option.Value is bool)
            this.DeepMove = (bool)option.Value;
          else
            this.DeepMove = false;

          option = cat.Options["BotGroove"];
          if(option != null && option.Value != null && option.Value is bool)
            this.BotGroove = (bool)option.Value;
          else
            this.BotGroove = false;
        }
        else
        {
          this.BotGroove = false;
          this.DeepMove = false;
          this.GroundMove = false;
          result = false;
        }

        return result;
      }
      catch(Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return false;
      }
    }
    
    /// <summary>
    /// Writes the defaults to the given CyDialogDefaultsEventArgs.
    /// </summary>
    override public bool WriteDefaults(Torvolio.CyGUI.Base.CyDialogDefaultsEventArgs eventArgs)
    {
	    // Only the stack trace of a failure is logged, and the method then returns false.
	    try
      {
        base.WriteDefaults(eventArgs);

        bool result = true;
        CyConfigCategory cat = eventArgs.ConfigCategory;
        if(cat != null)
        {
          // Options are looked up with a second argument of true, unlike in ReadDefaults. An
          // option is written only when it is returned and already holds a non-null value.
          CyConfigOption option = cat.Options["GroundMove", true];
          if(option != null && option.Value != null)
            option.Value = this.GroundMove;

          option = cat.Options["DeepMove", true];
          if(option != null && option.Value != null)
            option.Value = this.DeepMove;

          option = cat.Options["BotGroove", true];
          if(option != null && option.Value != null)
            option.Value = this.BotGroove;
        }
        else
          result = false;

        return result;
      }
      catch(Exception ex)
      {
        Logging.Log(this, ex.StackTrace, LoggingType.Error);
        return false;
      }
    }

    override public bool GetCrosssectionInfo(out int refPoint, out Matrix34 localAxisMatrix)
    {
      // Reports no cross-section info: refPoint is -1, the matrix is null and the result is false,
      // so callers must check the return value before using the outputs.
      refPoint = -1;
      localAxisMatrix = null;
      return false;  
    }

    //------------------------------------Properties-----------------------------------------
    public bool GroundMove
    {
      // The value is read into a local that defaults to false. A missing attribute gives false,
      // and an exception is logged and also gives false. DeepMove and BotGroove below follow the
      // same pattern.
      get
      {
        try
        {
          bool val = false;
          if(this.mNode.Attributes.GetValue("GroundMove", ref val))
            return val;
          else
            return false;
        }
        catch(Exception ex)
        {
          Logging.Log(this, ex.StackTrace, LoggingType.Error);
          return false;
        }
      }

      set
      {
        try
        {
          // The setter logs and swallows any failure, so the caller gets no sign that the
          // attribute was not written.
          this.mNode.Attributes.SetValue("GroundMove", value, false);
        }
        catch(Exception ex)
        {
          Logging.Log(this, ex.StackTrace, LoggingType.Error);
        }
      }
    }

    public bool DeepMove
    {
      get
      {
        try
        {
          bool val = false;
          if(this.mNode.Attributes.GetValue("DeepMove", ref val))
            return val;
          else
            return false;
        }
        catch(Exception ex)
        {
          Logging.Log(this, ex.StackTrace, LoggingType.Error);
          return false;
        }
      }

      set
      {
        try
        {
          this.mNode.Attributes.SetValue("DeepMove", value, false);
        }
        catch(Exception ex)
        {
          Logging.Log(this, ex.StackTrace, LoggingType.Error);
        }
      }
    }

    public bool BotGroove
    {
      get
      {
        try
        {
          bool val = false;
          if(this.mNode.Attributes.GetValue("BotGroove", ref val))
            return val;
          else
            return false;
        }
        catch(Exception ex)
        {
          Logging.Log(this, ex.StackTrace, LoggingType.Error);
          return false;
        }
      }

      set
      {
        try
        {
          this.mNode.Attributes.SetValue("BotGroove", value, false);
        }
        catch(Exception ex)
        {
          Logging.Log(this, ex.StackTrace, LoggingType.Error);
        }
      }
    }
    
    public double MinThickness
    {
      // Same pattern as the boolean switches, with 0.0 returned for a missing attribute or a
      // failed read.
      get
      {
        try
        {
          double val = 0.0;
          if(this.mNode.Attributes.GetValue("MinThickness", ref val))
            return val;
          else
            return 0.0;
        }
        catch(Exception ex)
        {
          Logging.Log(this, ex.StackTrace, LoggingType.Error);
          return 0.0;
        }
      }

      set
      {
        try
        {
          this.mNode.Attributes.SetValue("MinThickness", value, false);
        }
        catch(Exception ex)
        {
          Logging.Log(this, ex.StackTrace, LoggingType.Error);
        }
      }
    }
    
    public PageDialogType PreferedPageDialogType
    {
      // Unlike the other properties, this value lives in the preferedPageDialog field rather than
      // on the node.
      get { return this.preferedPageDialog; }
      set { this.preferedPageDialog = value; }
    }
  }
}
