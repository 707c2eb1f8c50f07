/*
 * Computes the support geometry for a flat-roof grid whose modules stand in single fixed rows.
 * Compute runs the base computation, makes sure one GridRow exists per row distance, and calls
 * computeStandRow for each field row. Each unbroken run of module fields becomes one axis line,
 * and stands are placed either at every field edge or spaced along the axis. The remaining members
 * read the type name, the module, stand and profile files and the module counts through the parent
 * area's GenericFlatProperties, returning fixed fallbacks when those are missing or fail.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.PlugIns.SolarPlants.Resources;
using Torvolio.CySolid.Collections;
using Torvolio.CySolid;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard
{
  /// <summary> Fest aufgestaendert. </summary>
  [Serializable]
  public class GenericFlatRoof : GridFlex
  {    
    /// <summary>
    /// Module sizes in metres: 900 and 1100 divided by 1000 give 0.9 and 1.1.
    /// </summary>
    internal const double ModuleWidthY = 900.0 / 1000.0;// Modulbreite y
    internal const double ModuleWidthZ = 1100.0 / 1000.0;// Modulbreite z
    #region constructors
    public GenericFlatRoof(BaseSolarArea parentArea)
      : base(parentArea)
    {      
    }
    public GenericFlatRoof(BaseSolarArea parentArea, Vector2 fieldSize)
      : base(parentArea, fieldSize)
    {      
    }
    /// <summary> copy-Konstruktor </summary>
    public GenericFlatRoof(GenericFlatRoof srcGrid)
      : base(srcGrid)
    {
    }
    /// <summary> Deserialisierungs-Konstruktor </summary>
    protected GenericFlatRoof(System.Runtime.Serialization.SerializationInfo info, 
      System.Runtime.Serialization.StreamingContext context)
      : base(info, context)
    {            
    }
    #endregion
    #region ICloneMembers
    /// <summary> tiefe Kopie </summary>
    public override object Clone() { return new GenericFlatRoof(this); }
    /// <summary> Kopiert die Properties dieses Segmentsgitters in das
    /// uebergebene Objekt. </summary>
    public override void CopyValuesTo(Grid destination)
    {
      // The base copy runs before the null check, so the base receives a null destination first.
      base.CopyValuesTo(destination);
      if (destination == null)
        throw new BaseArgumentNullException("destination");
      if (((object)destination) == ((object)this))
        return;
      // Hands off to the destination, which pulls the values back through the two-argument
      // CopyValuesTo.
      destination.CopyValuesFrom(this);
    }
    /// <summary> Kopiert die Properties von source in dieses Segmentsgitter. </summary>
    public override void CopyValuesFrom(Grid source)
    {
      base.CopyValuesFrom(source);
      if (source == null)
        throw new BaseArgumentNullException("source");

      if (((object)source) == ((object)this))
        return;
      // The source writes its values into this grid through the two-argument CopyValuesTo, called
      // with false.
      source.CopyValuesTo(this, false);
    }
    #endregion
    #region Module und Modul-Tech-Werte     
    /// <summary> Liefert den Typ des Moduls, welches mit diesem Gitter
    /// verbunden ist. </summary>
    public override string PlantTypeName
    {
      get
      {
        // Falls back to "NoName" when the parent area's plant properties are not
        // GenericFlatProperties.
        GenericFlatProperties props = parentArea.IPlantProperties as GenericFlatProperties;
        if (props != null)
          return props.TypeName;
        return "NoName";
      }
    }
    /// <summary> Name der Moduldatei. </summary>
    public override string ModuleFile
    {
      get
      {
        try
        {
          // Returns null for other property types; "NoName" comes back only when reading the
          // properties throws.
          GenericFlatProperties props = parentArea.IPlantProperties as GenericFlatProperties;
          if (props != null)
            return props.ModuleFile;
          return null;
        }
        catch
        {
          return "NoName";
        }
      }
    }
    public override int ModuleCntCommon
    {
      get
      {
        try
        {
          // Counts fields flagged PlaceModule; any exception during counting yields -1.
          return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule,
                                           GridNodeResultFlags.None);
        }
        catch
        {
          return -1;
        }
      }
    }    
    public override int ModuleCntAssigned
    {
      get
      {
        try
        {
          // Adds the Assigned flag to the PlaceModule query; an exception again yields -1.
          return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule |
                                           GridFieldResultFlags.Assigned,
                                           GridNodeResultFlags.None);
        }
        catch
        {
          return -1;
        }
      }
    }
    #endregion
    #region Anzahlen           
    public override Int32 TraysCnt
    {
      get
      {
        // Both tray counts are fixed at 0 for this grid.
        return 0;
      }
    }

    public override Int32 TraysEndCnt
    {
      get
      {
        return 0;
      }
    }
    #endregion
    #region Unterstell-Werte
    public override string StandFile
    {
      get
      {
        try
        {
          // Same pattern as ModuleFile: null for other property types, "NoName" on an exception.
          GenericFlatProperties props = parentArea.IPlantProperties as GenericFlatProperties;
          if (props != null)
            return props.StandFile;
          return null;
        }
        catch
        {
          return "NoName";
        }
      }
    } 
    public override String GetProfileFile(eProfileMountingType type)
    {
      try
      {
        // Returns null for another property type; only an exception falls back to the base grid's
        // profile file.
        GenericFlatProperties props = parentArea.IPlantProperties as GenericFlatProperties;
        if (props != null)
          return props.GetProfileFile(type);
        return null;
      }
      catch
      {
        return base.GetProfileFile(type);
      }
    }
    #endregion
    #region own GridFieldBase.Compute
    public override void Compute()
    {
      // fields is read only after base.Compute has run, and an empty array in either direction
      // ends the computation.
      base.Compute();
      int fieldNumX = fields.GetLength(0);
      int fieldNumY = fields.GetLength(1);
      if (fieldNumX == 0 || fieldNumY == 0)
        return; 
      if (parentArea == null)
        return;
      if (parentArea.Props == null)
        return;
      GenericFlatProperties props = parentArea.IPlantProperties as GenericFlatProperties;
      if (props == null)
        return;
      //beim ersten Compute alle Zeilen erstellen.
      if (gridRows == null || gridRows.Length != rowDistances.Length)
      {
        // Rows are rebuilt only when missing or when the row-distance count has changed; otherwise
        // the existing rows are reused and overwritten.
        gridRows = new GridRow[rowDistances.Length];
        for (int i = 0; i < rowDistances.Length; i++)
        {
          gridRows[i] = new GridRow();
        }
      }
      //compute grid rows
      for (int j = 0; j < fieldNumY; j++)
      {
        // Each field row gets its own axes and stands.
        computeStandRow(fieldNumX, j, props);
      } //for j
    }
    private void computeStandRow(int fieldNumX, int rowIndex,
      GenericFlatProperties props)
    {
      GridRow row = gridRows[rowIndex];
      //// Unterstell-Koordinaten im aktuellen Kataster berechnen
      row.AxisCoords = null;
      row.StandCoords = null;

      bool anyModule = false;
      for (int i = 0; i < fieldNumX && !anyModule; i++)
      {
        if (fields[i, rowIndex].PlaceModule)
          anyModule = true;
      }
      // Wenn kein Modul in der Zeile vorhanden ist, dann abbrechen.
      if (!anyModule)
        return;               
    
      Line3List axes = new Line3List();
      Vector2List standCoords = new Vector2List();
      bool lineStarted = false;
      double axisStartX = 0.0;
      // standCount is 1 here, so rowLengthX equals FieldSize.x; the variable is reused as a
      // counter in the discrete pass below.
      int standCount = 1;
      double rowLengthX = props.FieldSize.x / (double)standCount;
      // Each axis is extended by 4 mm at both ends.
      double stdOffset = 0.004;//Standardisierter offset
      //// Erstelle Unterstell-Profil-Axen und -komponenten ////
      for (int fieldIndex = 0; fieldIndex < fieldNumX; fieldIndex++)
      {
        if (fields[fieldIndex, rowIndex].PlaceModule)
        {
          Vector2 fieldCoords = GetGridFieldPoint(fieldIndex, rowIndex);// 2D-HFP
          // Moves the point back by half a field width; adding rowLengthX later gives the point
          // half a field ahead, e.g. x 2.5 with FieldSize.x 1.0 gives 2.0 and then 3.0.
          fieldCoords.x -= props.FieldSize.x * 0.5;
          bool lastModule;
          // A run starts at the row's first field, or at a module field whose left neighbour holds
          // no module.
          if (lineStarted == false)
          {
            int prevFieldIndex = fieldIndex - 1;
            if (prevFieldIndex >= 0)
            {
              if (fields[prevFieldIndex, rowIndex].PlaceModule == false)
              {
                axisStartX = fieldCoords.x;
                lineStarted = true;
              }
            }
            else
            { //hart einstarten.
              lineStarted = true;
              axisStartX = fieldCoords.x;
            }
          }
          // A run ends at a field whose right neighbour is empty, or at the row's last field.
          int nextFieldIndex = fieldIndex + 1;
          if (nextFieldIndex < fieldNumX)
            lastModule = (fields[nextFieldIndex, rowIndex].PlaceModule == false);
          else
            lastModule = true;
          //// Unterstell-Komponenten continuous
          if (props.StandOnTheEnds)// on the ends
          {
            // With StandOnTheEnds, one stand goes at each module field's left edge and one more at
            // the run's right end, all at the field point's y.
            standCoords.Add(new Vector2(fieldCoords.x, fieldCoords.y));
          }
          fieldCoords.x += rowLengthX;
          if (lastModule)
          {
            if (props.StandOnTheEnds)
            {
              standCoords.Add(new Vector2(fieldCoords.x, fieldCoords.y));
            }
            // Unlike the opposed grid, the axis sits half a stand length below the field point, so
            // the discrete stands placed StandLengthY/2 above it land on the field point's y.
            double positionY = fieldCoords.y - props.StandLengthY * 0.5;
            axes.Add(new Line3(
              new Vector3(axisStartX - stdOffset, positionY, 0.0),
              new Vector3(fieldCoords.x + stdOffset, positionY, 0.0)));
            lineStarted = false;
          }
        } //PlaceModule
      } //for

      //// Unterstell-Komponenten discrete
      if (props.StandOnTheEnds == false)
      {
        foreach (Line3 axis in axes)
        {
          // Removes the 4 mm extensions again to get the run length; runs shorter than 1 mm get no
          // stands.
          double length = axis.Length - 2 * stdOffset;
          if (length < 0.001)
            continue;
          int supportNum;
          double totalSupportDist, rest;  // [m]
          {
            // supportNum is the number of whole stand distances that fit into the run; rest is
            // what is left over.
            supportNum = (int)(length / props.StandDistance);
            totalSupportDist = props.StandDistance * supportNum;
            rest = length - totalSupportDist;
          }
          double positionY = axis.p1.y + props.StandLengthY * 0.5;
          standCount = supportNum;
          double firstPosition = axis.p1.x + stdOffset;
          // A rest of up to 0.6 is split evenly around supportNum+1 stands; a larger rest adds one
          // more stand, placed exactly at the run end. E.g. a length of 2.8 with StandDistance 1.2
          // gives rest 0.4 and stands at 0.2, 1.4, 2.6; a length of 3.0 with StandDistance 1.1
          // gives rest 0.8 and stands at 0, 1.1, 2.2 and 3.0 from the run start.
          if (rest <= 0.6)
          {
            firstPosition += rest / 2.0;
          }
          else
          {
            ++standCount;
          }
          for (int j = 0; j <= standCount; j++)
          {
            if (j > supportNum)
            {
              firstPosition = axis.p1.x + stdOffset + length;
            }
            standCoords.Add(new Vector2(firstPosition, positionY));
            firstPosition += props.StandDistance;
          }
        } //for          
      } //if discrete

      //// Write result
      if (axes.Count > 0)
      {
        // Lists are copied into arrays; an empty list leaves the row's field null.
        row.AxisCoords = new Line3[axes.Count];
        for (int j = 0; j < axes.Count; j++)
        {
          row.AxisCoords[j] = axes[j];
        }
      } //result
      if (standCoords.Count > 0)
      {
        row.StandCoords = new Vector2[standCoords.Count];
        for (int j = 0; j < standCoords.Count; j++)
        {
          row.StandCoords[j] = standCoords[j];
        }
      }
    }
    #endregion
  }  
}
