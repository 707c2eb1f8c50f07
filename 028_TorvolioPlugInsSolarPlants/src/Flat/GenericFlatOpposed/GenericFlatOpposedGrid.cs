/*
 * Computes the support geometry of every row of a flat-roof grid whose modules stand in
 * back-to-back pairs. Compute runs the base computation, makes sure there is one GridRow per row
 * distance, and calls computeOpposedStandRow for each field row. That method turns each unbroken
 * run of module fields into one axis line and places stand points either at every field edge or
 * spaced along each axis. GenericFlatOpposedElement later reads AxisCoords to draw the profiles.
 * The remaining members pass type names, file names and counts through from the parent area's
 * GenericFlatOpposedProperties.
 */
using System;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Collections;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.SolarPlants.Flat.FlatBase;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.PlugIns.SolarPlants.Resources;

// Helper: Grid= Segment.

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed
{
  [Serializable]
  public class GenericFlatOpposedGrid : GridFlex
  {
    /// <summary>
    /// Module sizes in metres: 900 and 1100 divided by 1000 give 0.9 and 1.1.
    /// </summary>
    internal const double ModuleWidthY = 900.0 / 1000.0; // Modulbreite y
    internal const double ModuleWidthZ = 1100.0 / 1000.0; // Modulbreite z
    #region constructors
    public GenericFlatOpposedGrid(BaseSolarArea parentArea)
      : base(parentArea)
    {      
    }
    public GenericFlatOpposedGrid(BaseSolarArea parentArea, Vector2 fieldSize)
      : base(parentArea, fieldSize)
    {      
    }
    /// <summary> copy-Konstruktor </summary>
    public GenericFlatOpposedGrid(GenericFlatOpposedGrid srcGrid)
      : base(srcGrid)
    {
    }
    /// <summary> Deserialisierungs-Konstruktor </summary>
    protected GenericFlatOpposedGrid(System.Runtime.Serialization.SerializationInfo info, 
      System.Runtime.Serialization.StreamingContext context)
      : base(info, context)
    {            
    }
    #endregion
    #region ICloneMembers
    /// <summary> tiefe Kopie </summary>
    public override object Clone() { return new GenericFlatOpposedGrid(this); }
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
    #region Module und Plantstat
    /// <summary> Liefert den Typ des Moduls, welches mit diesem 
    /// Segmentsgitter verbunden ist. </summary>
    public override string PlantTypeName
    {
      get
      {
        // Returns "NoName" when the parent area's plant properties are not
        // GenericFlatOpposedProperties.
        GenericFlatOpposedProperties props = parentArea.IPlantProperties as
                                             GenericFlatOpposedProperties;
        if (props == null)
          return "NoName";
        return props.TypeName;
      }
    }
    /// <summary> Name der Moduldatei. </summary>
    public override string ModuleFile
    {
      get
      {
        GenericFlatOpposedProperties props = parentArea.IPlantProperties as
                                       GenericFlatOpposedProperties;
        if (props == null)
          return "NoName";
        return props.ModuleFile;
      }
    }
    #region Anzahlen: module, trays, standLeg
    public override Int32 ModuleCntCommon                        // Common
    {                                    
      get
      {
        try
        {         
          // Counts fields flagged PlaceModule; any exception during counting yields -1 instead.
          return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule,
                                           GridNodeResultFlags.None);
        }
        catch
        {
          return -1;
        }
      }
    }                                   
    public override Int32 ModuleCntAssigned
    {
      get
      {
        try
        {
          // Adds the Assigned flag to the PlaceModule query; an exception again yields -1.
          return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule |          //unterschied zu ModuleCntCommon
                                           GridFieldResultFlags.Assigned,
                                           GridNodeResultFlags.None);
        }
        catch
        {
          return -1;
        }
      }
    }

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
    #endregion
    #region Seffstell-Werte
    public override string StandFile
    {
      get
      {
        GenericFlatOpposedProperties props = parentArea.IPlantProperties as GenericFlatOpposedProperties;
        if (props == null)
          return "NoName";
        return props.StandFile;
      }
    }        
    public override String GetProfileFile(eProfileMountingType type)
    {
      GenericFlatOpposedProperties props =
                                   parentArea.IPlantProperties as
                                   GenericFlatOpposedProperties;
      // Falls back to the base grid's profile file when the properties are of another type.
      if (props == null)
        return base.GetProfileFile(type);
      return props.GetProfileFile(type);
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

      //// Pflichtfelder bzw. Modulabfragen
      if (parentArea == null)
        return;
      if (parentArea.Props == null)
        return;
      GenericFlatOpposedProperties props = parentArea.IPlantProperties as GenericFlatOpposedProperties;
      if (props == null)
        return;

      //beim ersten Compute alle Zeilen erstellen.
      if (gridRows == null || gridRows.Length != rowDistances.Length)
      {
        // Rows are rebuilt only when missing or when the row-distance count has changed; otherwise
        // the existing GridRow objects are reused and overwritten.
        gridRows = new GridRow[rowDistances.Length];
        for (Int32 i = 0; i < rowDistances.Length; i++)
        {
          gridRows[i] = new GridRow();
        }
      }
      //// Schleife: für jede Reihe individuell computen, denn start-ende 
      for (int j = 0; j < fieldNumY; j++)
      {
        // Each field row is computed on its own, since every row has its own run starts and ends.
        computeOpposedStandRow(fieldNumX, j, props);
      } //for j       
    }
    private void computeOpposedStandRow(int fieldNumX, int rowIndex,
      GenericFlatOpposedProperties props)
    {
      GridRow row = gridRows[rowIndex];

      //// Unterstell-Koordinaten im aktuellen Kataster berechnen
      row.AxisCoords = null;
      row.StandCoords = null;

      // Check: any Module available
      bool anyModule = false;
      for (int i = 0; i < fieldNumX && !anyModule; i++)
      {
        if (fields[i, rowIndex].PlaceModule)
          anyModule = true;
      }
      if (!anyModule)
        return; // Wenn kein Modul in der Zeile vorhanden ist, dann abbrechen.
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

      //// Erstelle Unterstell-Profil-Axen und -komponenten
      for (int fieldIndex = 0; fieldIndex < fieldNumX; fieldIndex++)
      {
        // Retrieve the field index, and get the field's 2D coordinates
        if (fields[fieldIndex, rowIndex].PlaceModule)
        {
          Vector2 fieldCoords = GetGridFieldPoint(fieldIndex, rowIndex);// 2D-HFP
          // Moves the point back by half a field width; adding rowLengthX later gives the point
          // half a field ahead, e.g. x 1.5 with FieldSize.x 1.0 gives 1.0 and then 2.0.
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
            // With StandOnTheEnds, one stand goes at the left edge of each module field and one
            // more at the right edge of the run's last field, all at the field point's y.
            standCoords.Add(new Vector2(fieldCoords.x, fieldCoords.y));
          }
          fieldCoords.x += rowLengthX;

          if (lastModule)
          {
            if (props.StandOnTheEnds)
            {
              standCoords.Add(new Vector2(fieldCoords.x, fieldCoords.y));
            }
            // The axis lies half a field depth below the field point. E.g. fields T,T,F,T with
            // FieldSize.x 1.0 and points at x 0.5, 1.5, 2.5, 3.5 give axes from -0.004 to 2.004
            // and from 2.996 to 4.004.
            double positionY = fieldCoords.y - props.FieldSize.y * 0.5;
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
          // Discrete stands sit half a stand length above the axis.
          double positionY = axis.p1.y + props.StandLengthY * 0.5;
          standCount = supportNum;
          double firstPosition = axis.p1.x + stdOffset;
          // A rest of up to 0.6 is split evenly before the first and after the last of
          // supportNum+1 stands; a larger rest adds one more stand, placed exactly at the run end.
          // E.g. a length of 5.0 with StandDistance 1.5 gives rest 0.5 and stands at 0.25, 1.75,
          // 3.25, 4.75; with StandDistance 2.0 the rest is 1.0 and stands go at 0, 2, 4 and 5 from
          // the run start.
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
        for (Int32 i = 0; i < axes.Count; i++)
        {
          row.AxisCoords[i] = axes[i];
        }
      } //result
      if (standCoords.Count > 0)
      {
        row.StandCoords = new Vector2[standCoords.Count];
        for (Int32 i = 0; i < standCoords.Count; i++)
        {
          row.StandCoords[i] = standCoords[i];
        }
      }
    }
    #endregion
  }
}
