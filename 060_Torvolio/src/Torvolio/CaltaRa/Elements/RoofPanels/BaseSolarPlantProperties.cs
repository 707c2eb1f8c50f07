using System;
using System.Drawing;
using System.Runtime.Serialization;

using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyCore.Hatchures;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;



namespace Torvolio.CaltaRa.Elements.RoofPanels
{
   /// <summary>
   /// Properties of a photovoltaic plant.
   /// </summary>
   [Serializable]
   [ClassVersion( CurrentDataVersion )]
   public class BaseSolarPlantProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
   {
      #region Fields

      /// <summary>Default number of modules in x-direction.</summary>
      private int countX;

      /// <summary>Default number of modules in y-direction.</summary>
      private int countY;

      /// <summary>Default horizontal distance of modules.</summary>
      private double distanceX;

      /// <summary>Default vertical distance of modules.</summary>
      private double distanceY;

      /// <summary>Line properties of solar panel.</summary>
      private readonly LineProperties elementLineProps;

      /// <summary>Line properties of mounting system.</summary>
      private readonly LineProperties mountingLineProps;

      /// <summary>Line properties of design anchor.</summary>
      private readonly LineProperties anchorLineProps;

      /// <summary>Area border offset.</summary>
      private double areaBorder;

      /// <summary>If true and the number of possible modules is decimal then as many modules as possible will be used.</summary>
      private bool maxModules;

      /// <summary>The roof mounting data.</summary>
      private RoofMountingData mountingData;

      /// <summary>Resulting design.</summary>
      private readonly RoofMountingResult mountingResult;

      /// <summary>The mounting grid defines which fields of the modules grid have to contain modules and which fields are empty.</summary>
      private MountingGridFieldFlags[,] mountingGrid;

      /// <summary>The properties which define how to show the mounting area.</summary>
      private readonly HatchFillProperties elementFillProps;

      /// <summary>The properties which define how to show the area border.</summary>
      private readonly LineProperties areaLineProps;

      /// <summary>The properties which define how to show the areas the mounting is supposed to cover.</summary>
      private readonly HatchFillProperties areaFillProps;

      /// <summary>The properties which define how to show the holes where there can't be mounted anything.</summary>
      private readonly LineProperties holeLineProps;

      /// <summary>The properties which define how to show the holes where there can't be mounted anything.</summary>
      private readonly HatchFillProperties holeFillProps;

      /// <summary>
      /// The offset from the center of the first roof crease of the plant to the center of the horizontal middle row of modules.
      /// </summary>
      private Vector2 plantOffset;

      /// <summary>
      /// If true, no solar panels may be build at edges of the roof surface because the available area is reduced by the module 
      /// extension directly at the border of the roof surface. The alignment to rafters has no effect then. usually false
      /// </summary>
      private bool allowBuildingAtBorderArea;

      /// <summary>
      /// Determines which edge of the roof surface is the starting edge for the installation.
      /// </summary>
      private StartEdge startEdge;

      /// <summary>
      /// If true, the offset isn't computed but fixed to the last value of the right click menu.
      /// </summary>
      private bool fixOffset;

      /// <summary>Current data version.</summary>
      private const int CurrentDataVersion = 110;

      /// <summary>Default number of modules in x-direction.</summary>
      private const int DefaultCountX = 5;

      /// <summary>Default number of modules in y-direction.</summary>
      private const int DefaultCountY = 3;

      /// <summary>Index of the first rafter used by the plant.</summary>
      private int firstRafterIndex;

      /// <summary>Index of the last rafter used by the plant.</summary>
      private int lastRafterIndex;

      /// <summary>Default area border offset.</summary>
      private const double DefaultAreaBorder = 0.4;

      /// <summary>Default x-distance of modules.</summary>
      private const double DefaultDistanceX = 0.02;

      /// <summary>Default y-distance of modules.</summary>
      private const double DefaultDistanceY = 0.02;

      /// <summary>Grid field flag marking a field that can't hold a module.</summary>
      private const int NoModuleFlag = 1;

      /// <summary>Valid polygons of this plant to mount panels on (can be several intended separated area per plane segment).</summary>
      private Poly2List mountingAreas;

      /// <summary>Forbidden polygons of this plant to mount panels on (can be several intended separated area per plane segment).</summary>
      private Poly2List mountingHoles;

      /// <summary>Properties with e.g. features of the local building authority in it.</summary>
      private IExtendedPlantProperties extendedPlantProperties;

      #endregion Fields


      #region Construction

      /// <summary>
      /// Creates a new instance of the class BaseSolarPlantProperties.
      /// </summary>
      public BaseSolarPlantProperties() : base( typeof( BaseSolarPlant ), 0 )
      {
         countX = DefaultCountX;
         countY = DefaultCountY;
         distanceX = DefaultDistanceX;
         distanceY = DefaultDistanceY;
         maxModules = true;
         areaBorder = DefaultAreaBorder;

         elementLineProps = new LineProperties( 0.0f, Color.Black );
         mountingLineProps = new LineProperties( 0.18f, Color.Brown );
         mountingLineProps.PenStyle = PenStyle.Dash;
         anchorLineProps = new LineProperties( 0.18f, Color.IndianRed);

         mountingData = new RoofMountingData( true );
         mountingData.UpdateSystem();
         mountingResult = new RoofMountingResult( mountingData );
         mountingGrid = new MountingGridFieldFlags[countX, countY];

         elementFillProps = new HatchFillProperties( FillStyle.Gradient, Color.SlateBlue );
         elementFillProps.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.ForwardDiagonal;
         elementFillProps.BackColor = Color.DarkSlateBlue;

         areaLineProps = new LineProperties( 0.25f, Color.Black );
         areaFillProps = new HatchFillProperties();

         holeLineProps = new LineProperties( 0.25f, Color.Black );
         holeFillProps = new HatchFillProperties();

         plantOffset = new Vector2();
      }


      /// <summary>
      /// Copy constructor. Creates a new instance of the class BaseSolarPlantProperties.
      /// </summary>
      /// <param name="p">The details to set.</param>
      protected BaseSolarPlantProperties( BaseSolarPlantProperties p ) : base( p )
      {
         elementLineProps = new LineProperties( p.elementLineProps );
         mountingLineProps = new LineProperties( p.mountingLineProps );
         anchorLineProps = new LineProperties( p.anchorLineProps );

         mountingData = new RoofMountingData( p.mountingData );
         mountingResult = new RoofMountingResult( p.mountingResult );
         // Ties the cloned result to the cloned mounting data rather than the source's.
         mountingResult.devSetMountingData( mountingData );
         // The grid is cloned so the copy can change flags without touching the source.
         mountingGrid = (MountingGridFieldFlags[,])p.mountingGrid.Clone();
         elementFillProps = new HatchFillProperties( p.elementFillProps );
         areaLineProps = new LineProperties( p.areaLineProps );
         areaFillProps = new HatchFillProperties( p.areaFillProps );
         holeLineProps = new LineProperties( p.holeLineProps );
         holeFillProps = new HatchFillProperties( p.holeFillProps );
         plantOffset = new Vector2();

         // copy the basic values only, the sub properties have been cloned above
         p.CopyPlantValuesTo( this, true );
      }


      /// <summary>
      /// Constructor for deserialization.
      /// OnDeserialization needs to be implemented by sub class if there are particular
      /// references to other objects that need to be registered.
      /// </summary>
      /// <param name="info">Holds the needed objects for serialization or deserialization.</param>
      /// <param name="context">Describes the source and destination of the serialized stream.</param>
      protected BaseSolarPlantProperties( SerializationInfo info, StreamingContext context )
         : base( info, context )
      {
         countX = info.GetInt32( "CountX" );
         countY = info.GetInt32( "CountY" );
         distanceX = info.GetDouble( "DistanceX" );
         distanceY = info.GetDouble( "DistanceY" );
         elementLineProps = (LineProperties)info.GetValue( "ElementLineProps", typeof( LineProperties ) );
         mountingLineProps = (LineProperties)info.GetValue( "MountingLineProps", typeof( LineProperties ) );
         anchorLineProps = (LineProperties)info.GetValue( "AnchorLineProps", typeof( LineProperties ) );

         mountingData = (RoofMountingData)info.GetValue( "mountingData", typeof( RoofMountingData ) );
         // The result isn't stored; it is rebuilt empty on the loaded mounting data.
         mountingResult = new RoofMountingResult( mountingData );
         mountingGrid = (MountingGridFieldFlags[,])info.GetValue( "mountingGrid", typeof( MountingGridFieldFlags[,] ) );

         try
         {
            // Fields are read by data version; fields newer than the stored version keep their
            // default values. A failure is logged and stops reading the rest.
            if( DataVersion >= 100 )
            {
               areaBorder = info.GetDouble( "AreaBorder" );

               try
               {
                  // Before version 108 the element fill was stored as plain fill properties and is
                  // converted; any read failure falls back to a default hatch fill.
                  if( DataVersion >= 108 )
                  {
                     elementFillProps = (HatchFillProperties)info.GetValue( "ElementFillProps", typeof( HatchFillProperties ) );
                  }
                  else
                  {
                     FillProperties fp = (FillProperties)info.GetValue( "ElementFillProps", typeof( FillProperties ) );
                     elementFillProps = new HatchFillProperties();
                     fp.CopyValuesTo( elementFillProps );
                  }
               }
               catch( Exception )
               {
                  elementFillProps = new HatchFillProperties();
               }

               areaLineProps = (LineProperties)info.GetValue( "AreaLineProps", typeof( LineProperties ) );
               holeLineProps = (LineProperties)info.GetValue( "HoleLineProps", typeof( LineProperties ) );

               // Before version 110 hole and area fills were stored as plain fill properties and
               // are wrapped.
               if( DataVersion < 110 )
               {
                  holeFillProps = new HatchFillProperties( (FillProperties)info.GetValue( "HoleFillProps", typeof( FillProperties ) ) );
                  areaFillProps = new HatchFillProperties( (FillProperties)info.GetValue( "AreaFillProps", typeof( FillProperties ) ) );
               }
               else
               {
                  holeFillProps = (HatchFillProperties)info.GetValue( "HoleFillProps", typeof( HatchFillProperties ) );
                  areaFillProps = (HatchFillProperties)info.GetValue( "AreaFillProps", typeof( HatchFillProperties ) );
               }
            }
            if( DataVersion >= 101 )
               maxModules = info.GetBoolean( "MaxModules" );
            if( DataVersion >= 103 )
               plantOffset = info.GetValue( "Offset", typeof( Vector2 ) ) as Vector2;
            else
               plantOffset = new Vector2();
            if( DataVersion >= 104 )
               allowBuildingAtBorderArea = info.GetBoolean( "AllowBuildingAtBorderArea" );

            if( DataVersion >= 105 )
               startEdge = (StartEdge)info.GetInt32( "startEdge" );

            if( DataVersion >= 106 )
            {
               firstRafterIndex = info.GetInt32( "firstRafterIndex" );
               lastRafterIndex = info.GetInt32( "lastRafterIndex" );
            }

            if( DataVersion >= 107 )
               fixOffset = info.GetBoolean( "fixOffset" );
         }
         catch( Exception ex )
         {
            Logging.Log( this, ex );
         }
      }


      /// <summary>
      /// Creates a copy of this object.
      /// </summary>
      /// <returns>A copy of this object.</returns>
      public override object Clone()
      {
         return new BaseSolarPlantProperties( this );
      }


      /// <summary>
      /// Serializes this object to the passed serialization information.
      /// </summary>
      /// <param name="info">Serialization information.</param>
      /// <param name="context">Streaming context.</param>
      public override void GetObjectData( SerializationInfo info, StreamingContext context )
      {
         // Writing always stamps the current version, so a loaded file of an older version is
         // saved in the new layout.
         DataVersion = CurrentDataVersion;

         base.GetObjectData( info, context );

         info.AddValue( "CountX", countX );
         info.AddValue( "CountY", countY );
         info.AddValue( "DistanceX", distanceX );
         info.AddValue( "DistanceY", distanceY );
         info.AddValue( "ElementLineProps", elementLineProps );
         info.AddValue( "MountingLineProps", mountingLineProps );
         info.AddValue( "AnchorLineProps", anchorLineProps );

         info.AddValue( "mountingData", mountingData );
         info.AddValue( "mountingGrid", mountingGrid );
         info.AddValue( "AreaBorder", areaBorder );
         info.AddValue( "ElementFillProps", elementFillProps );
         info.AddValue( "AreaLineProps", areaLineProps );
         info.AddValue( "AreaFillProps", areaFillProps );
         info.AddValue( "HoleLineProps", holeLineProps );
         info.AddValue( "HoleFillProps", holeFillProps );
         info.AddValue( "MaxModules", maxModules );
         info.AddValue( "Offset", plantOffset );
         info.AddValue( "AllowBuildingAtBorderArea", allowBuildingAtBorderArea );
         // The start edge is stored as its enum value but read back with GetInt32.
         info.AddValue( "startEdge", startEdge );
         info.AddValue( "firstRafterIndex", FirstRafterIndex );
         info.AddValue( "lastRafterIndex", LastRafterIndex );
         info.AddValue( "fixOffset", fixOffset );
      }

      #endregion Construction


      #region Public methods

      /// <summary>
      /// Copies the values of this object to the passed data.
      /// </summary>
      /// <param name="destination">Destination data to copy to.</param>
      /// <exception cref="BaseArgumentNullException">
      /// Thrown if the parameter <paramref name="destination"/> is null.
      /// </exception>
      /// <exception cref="BaseArgumentException">
      /// Thrown if the parameter <paramref name="destination"/> doesn't have type BaseSolarPlantProperties.
      /// </exception>
      public override void CopyValuesTo( CyDialogData destination )
      {
         if( destination == null )
            throw new BaseArgumentNullException( "destination" );
         // Copying onto itself would do nothing, so it returns early.
         if( destination == this )
            return;
         BaseSolarPlantProperties p = destination as BaseSolarPlantProperties;
         if( p == null )
            throw new BaseArgumentException( "Parameter has not type 'BaseSolarPlantProperties'.", "destination" );

         base.CopyValuesTo( p );
         CopyPlantValuesTo( p, false );
      }


      /// <summary>Is called after deserialization is done and all objects are registered.</summary>
      public override void OnReconstructReferences()
      {
         base.OnReconstructReferences();

         // The mounting system is rebuilt once all deserialized references exist.
         mountingData.UpdateSystem();
      }

      #endregion Public methods


      #region Properties

      /// <summary>
      /// Gets or sets the default number of modules in x-direction.
      /// </summary>
      public int CountX
      {
         get
         {
            return countX;
         }
         set
         {
            countX = value;
            // Changing a count resizes the grid at once, keeping flags of fields still inside.
            AdaptGrid();
         }
      }


      /// <summary>Gets or sets the default number of modules in y-direction.</summary>
      public int CountY
      {
         get
         {
            return countY;
         }
         set
         {
            countY = value;
            AdaptGrid();
         }
      }


      /// <summary>Gets or sets the default horizontal distance of modules.</summary>
      public double DistanceX
      {
         get
         {
            return distanceX;
         }
         set
         {
            distanceX = value;
         }
      }


      /// <summary>Gets or sets the default vertical distance of modules.</summary>
      public double DistanceY
      {
         get
         {
            return distanceY;
         }
         set
         {
            distanceY = value;
         }
      }


      /// <summary>
      /// The offset from the center of the first roof crease of the plant to the center of
      /// the horizontal middle row of modules.
      /// </summary>
      public Vector2 Offset
      {
         get
         {
            return plantOffset;
         }
         set
         {
            plantOffset = value;
         }
      }


      /// <summary>If true, no solar panels may be build at edges of the roof surface.</summary>
      /// <remarks>
      /// If true, no solar panels may be build at edges of the roof surface because the available area is 
      /// reduced by the module extension directly at the border of the roof surface. The alignment to rafters 
      /// has no effect then. usually false
      /// </remarks>
      public bool AllowBuildingAtBorderArea
      {
         get
         {
            return allowBuildingAtBorderArea;
         }
         set
         {
            allowBuildingAtBorderArea = value;
         }
      }


      /// <summary>Gets or sets the area border offset.</summary>
      public double AreaBorder
      {
         get
         {
            return areaBorder;
         }
         set
         {
            areaBorder = value;
         }
      }


      /// <summary>Gets line properties of solar panel.</summary>
      [AssignableProperty( typeof( ResourceHelper ), "strElementLineProps" )]
      public LineProperties ElementLineProps
      {
         get
         {
            return elementLineProps;
         }
      }


      /// <summary>Gets line properties of mounting system.</summary>
      [AssignableProperty( typeof( ResourceHelper ), "strMountingLineProps" )]
      public LineProperties MountingLineProps
      {
         get
         {
            return mountingLineProps;
         }
      }


      /// <summary>Gets line properties of design anchor.</summary>
      [AssignableProperty( typeof( ResourceHelper ), "strAnchorLineProps" )]
      public LineProperties AnchorLineProps
      {
         get
         {
            return anchorLineProps;
         }
      }


      /// <summary>Gets the properties which define how to show the mounting area.</summary>
      [AssignableProperty( typeof( ResourceHelper ), "strElementFillProps" )]
      public HatchFillProperties ElementFillProps
      {
         get
         {
            return elementFillProps;
         }
      }


      /// <summary>Gets the properties which define how to show the area border.</summary>
      [AssignableProperty( typeof( ResourceHelper ), "strSolarAreaLineProps" )]
      public LineProperties AreaLineProps
      {
         get
         {
            return areaLineProps;
         }
      }


      /// <summary>Gets the properties which define how to show the mounting area of the module panel.</summary>
      [AssignableProperty( typeof( ResourceHelper ), "strSolarAreaFillProps" )]
      public HatchFillProperties AreaFillProps
      {
         get
         {
            return areaFillProps;
         }
      }


      /// <summary>Gets the properties which define how to show the holes where there can't be mounted anything.</summary>
      [AssignableProperty( typeof( ResourceHelper ), "strSolarHoleLineProps" )]
      public LineProperties HoleLineProps
      {
         get
         {
            return holeLineProps;
         }
      }


      /// <summary>Gets the properties which define how to show the holes where there can't be mounted anything.</summary>
      [AssignableProperty( typeof( ResourceHelper ), "strSolarHoleFillProps" )]
      public HatchFillProperties HoleFillProps
      {
         get
         {
            return holeFillProps;
         }
      }


      /// <summary>
      /// Gets or sets the roof mounting data.
      /// </summary>
      public RoofMountingData MountingData
      {
         get
         {
            return mountingData;
         }
         set
         {
            // Null is replaced by a new default mounting data, so the field is never set null
            // here.
            mountingData = value ?? new RoofMountingData( true );
            mountingResult.devSetMountingData( mountingData );
         }
      }


      /// <summary>Gets resulting design.</summary>
      public RoofMountingResult MountingResult
      {
         get
         {
            return mountingResult;
         }
      }


      /// <summary>Valid polygons of this plant to mount panels on (can be several intended separated area per plane segment).</summary>
      public Poly2List MountingAreas
      {
         get
         {
            return mountingAreas;
         }
      }


      /// <summary>Forbidden polygons of this plant to mount panels on (can be several intended separated area per plane segment).</summary>
      public Poly2List MountingHoles
      {
         get
         {
            return mountingHoles;
         }
      }


      /// <summary>The mounting grid defines which fields of the modules grid have to contain modules and which fields are empty.</summary>
      public MountingGridFieldFlags[,] MountingGrid
      {
         get
         {
            return mountingGrid;
         }
      }


      /// <summary>Properties with e.g. features of the local building authority in it.</summary>
      public IExtendedPlantProperties ExtendedPlantProperties
      {
         get
         {
            // The extended properties are looked up lazily: first from the parent plant, then from
            // the first matching dialog data object, and cached once found.
            if( extendedPlantProperties == null )
            {
               BaseSolarPlant parent = Parent as BaseSolarPlant;

               if( parent != null )
                  extendedPlantProperties = parent.ExtendedProps;

               if( ( extendedPlantProperties == null ) && ( DialogDataObjects != null ) )
               {
                  foreach( object obj in DialogDataObjects )
                  {
                     extendedPlantProperties = obj as IExtendedPlantProperties;
                     if( extendedPlantProperties != null )
                        break;
                  }
               }
            }

            return extendedPlantProperties;
         }
         set
         {
            extendedPlantProperties = value;
         }
      }

      
      /// <summary>If true and the number of possible modules is decimal then as many modules as possible will be used.</summary>
      public bool MaxModules
      {
         get
         {
            return maxModules;
         }
         set
         {
            maxModules = value;
         }
      }


      /// <summary>
      /// Determines the edge of the roof surface is the starting edge for the installation.
      /// </summary>
      public StartEdge StartEdge
      {
         get
         {
            return startEdge;
         }
         set
         {
            startEdge = value;
         }
      }


      /// <summary>Determines the first rafter over solar panels is located.</summary>
      public int FirstRafterIndex
      {
         get
         {
            return firstRafterIndex;
         }
      }
      
      
      /// <summary>Determines the last rafter over solar panels is located.</summary>
      public int LastRafterIndex
      {
         get
         {
            return lastRafterIndex;
         }
         set
         {
            lastRafterIndex = value;
         }
      }


      /// <summary>
      /// If true, the offset isn't computed but fixed to the last value of the right click menu.
      /// </summary>
      public bool FixOffset
      {
         get
         {
            return fixOffset;
         }
         set
         {
            fixOffset = value;
         }
      }

      #endregion Properties


      #region ICyDialogProvider Members

     /// <summary>
      /// Adds all dialog pages needed for editing this object to the passed arguments or to the parent dialog 
      /// knowing the passed arguments.
      /// Go ahead and implement adding dialog pages to the event AddingDialogPages! 
      /// </summary>
      /// <param name="args">Arguments holding the dialog information.</param>
      /// <returns>
      /// Returns false if this object has no dialog pages to add and hasn't added any. Then the parent has 
      /// to add own dialog pages to the passed arguments. Go ahead and return true if this object has added 
      /// own pages.
      /// </returns>
      public bool AddDialogPages( CyDialogPageArgs args )
      {
         AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs( args );

         // Adding and added events fire back to back, and true is always returned.
         FireAddingDialogPages( eventArgs );
         FireAddedDialogPages( eventArgs );

         return true;
      }


      #endregion ICyDialogProvider Members

   
      #region ICyDialogDefaultsProvider Members

      /// <summary>
      /// Reads the defaults for the objects sub category and all its needed sub categories.
      /// </summary>
      /// <param name="eventArgs">The information needed to read defaults.</param>
      /// <returns>True if all needed defaults have been read successfully.</returns>
      public bool ReadDefaults( CyDialogDefaultsEventArgs eventArgs )
      {
         CyConfigCategory category = eventArgs.ConfigCategory;

         if( category == null )
            return false;

         // Missing keys fall back to 5 by 3 modules, the same as the construction defaults.
         countX = category.GetValue<int>( "CountX", 5 );
         countY = category.GetValue<int>( "CountY", 3 );
         distanceX = category.GetValue<double>( "DistanceX", DefaultDistanceX );
         distanceY = category.GetValue<double>( "DistanceY", DefaultDistanceY );

         areaBorder = category.GetValue<double>( "AreaBorder", DefaultAreaBorder );

         elementLineProps.ReadDefaults( eventArgs );
         mountingLineProps.ReadDefaults( eventArgs );
         anchorLineProps.ReadDefaults( eventArgs );

         elementFillProps.ReadDefaults( eventArgs );
         
         areaLineProps.ReadDefaults( eventArgs );
         areaFillProps.ReadDefaults( eventArgs );
         holeLineProps.ReadDefaults( eventArgs );
         holeFillProps.ReadDefaults( eventArgs );
         maxModules = category.GetValue<bool>( "MaxModules", true );
         allowBuildingAtBorderArea = category.GetValue<bool>( "AllowBuildingAtBorderArea", false );

         return true;
      }


      /// <summary>
      /// Writes the defaults for the object.
      /// </summary>
      /// <param name="eventArgs">The information needed to write defaults.</param>
      /// <returns>True if all defaults have been written successfully.</returns>
      public bool WriteDefaults( CyDialogDefaultsEventArgs eventArgs )
      {
         CyConfigCategory category = eventArgs.ConfigCategory;

         if( category == null )
            return false;

         category.SetValue( "CountX", countX );
         category.SetValue( "CountY", countY );
         category.SetValue( "DistanceX", distanceX );
         category.SetValue( "DistanceY", distanceY );
         category.SetValue( "AreaBorder", areaBorder );

         elementLineProps.WriteDefaults( eventArgs );
         mountingLineProps.WriteDefaults( eventArgs );
         anchorLineProps.WriteDefaults( eventArgs );

         // An empty identifier is written when there is no mounting data.
         category.SetValue( "mountingIdentifier", mountingData != null ? mountingData.Identifier : string.Empty );

         elementFillProps.WriteDefaults( eventArgs );
         areaLineProps.WriteDefaults( eventArgs );
         areaFillProps.WriteDefaults( eventArgs );
         holeLineProps.WriteDefaults( eventArgs );
         holeFillProps.WriteDefaults( eventArgs );
         category.SetValue( "MaxModules", maxModules );
         category.SetValue( "AllowBuildingAtBorderArea", allowBuildingAtBorderArea );
         
         // The result tells whether the configuration could persist the changes.
         return category.Configuration.PersistChanges();
      }


      #endregion ICyDialogDefaultsProvider Members

   
      #region Calculations

      /// <summary>Gets the width of the plant in the passed x-direction.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <param name="withExtension">True if the result should contain the extension width of the mounting.</param>
      /// <returns>The width of the plant in the passed x-direction.</returns>
      public double GetPlantWidth( BaseSolarPanelProperties panelProps, bool withExtension )
      {
         if( panelProps == null )
            return 0.0;

         // Example: 5 modules of width 1.0 with gap 0.02 give 5.0 + 4 × 0.02 = 5.08. With countX
         // zero the width is minus one gap.
         double width = ( countX * panelProps.Width ) + ( ( countX - 1 ) * distanceX );

         if( withExtension && ( mountingData != null ) )
            width += 2 * mountingData.ExtensionHori;

         return width;
      }


      /// <summary>Gets the height of the plant in the passed y-direction.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <param name="withExtension">True if the result should contain the extension height of the mounting.</param>
      /// <returns>The height of the plant in the passed y-direction.</returns>
      public double GetPlantHeight( BaseSolarPanelProperties panelProps, bool withExtension )
      {
         if( panelProps == null )
            return 0.0;

         double height = ( countY * panelProps.Height ) + ( ( countY - 1 ) * distanceY );

         if( withExtension && ( mountingData != null ) )
            height += 2 * mountingData.ExtensionVert;

         return height;
      }


      /// <summary>Gets the real height of the rectangle around the panels.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <returns>The real height of the rectangle around the panels.</returns>
      public double GetRealPlantHeight( BaseSolarPanelProperties panelProps )
      {
         double totalHeight = 0.0;

         // The loops run to countX and countY inclusive; the extra index is empty through the
         // range check in GridFieldHasModule.
         for( int x = 0; x <= countX; ++x )
         {
            double currentHeight = 0.0;

            for( int y = 0; y <= countY; ++y )
            {
               if( GridFieldHasModule( x, y ) )
               {
                  // Heights add up over all module fields of a column, empty fields in between
                  // included, and the biggest column sum is kept.
                  currentHeight += panelProps.Height + distanceY;

                  if( totalHeight < currentHeight )
                     totalHeight = currentHeight;
               }
            }
         }

         // Each module added one gap, so one gap is taken off at the end. With no module at all
         // the result is minus one gap.
         return totalHeight - distanceY;
      }


      /// <summary>Gets the real width of the rectangle around the panels.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <param name="firstLeft">Out. Leftmost module border.</param>
      /// <returns>The real width of the rectangle around the panels.</returns>
      public double GetRealPlantWidth( BaseSolarPanelProperties panelProps, out double firstLeft )
      {
         double totalWidth = 0.0;
         // Starts at the largest double so the first left border found always replaces it; the
         // smallest first-module left border over all rows is kept.
         firstLeft = double.MaxValue;

         for( int y = 0; y <= countY; ++y )
         {
            bool firstModuleFound = false;
            double currentWidth = 0.0;

            for( int x = 0; x <= countX; ++x )
            {
               if( GridFieldHasModule( x, y ) )
               {
                  if( !firstModuleFound )
                  {
                     double center = GetGridFieldCenter( panelProps, x, y ).x;
                     double left = center - ( panelProps.Width / 2.0 );

                     if( left < firstLeft )
                        firstLeft = left;
                  }

                  firstModuleFound = true;
                  currentWidth += panelProps.Width + distanceX;

                  if( totalWidth < currentWidth )
                     totalWidth = currentWidth;
               }
            }
         }

         // As for the height, the trailing gap is taken off; an empty grid gives minus one gap.
         return totalWidth - distanceX;
      }


      /// <summary>Gets the additional depth the plant needs in z-direction.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <returns>The additional depth the plant needs in z-direction.</returns>
      public double GetPlantDepth( BaseSolarPanelProperties panelProps )
      {
         if( ( panelProps == null ) || ( mountingData == null ) )
            return 0.0;

         return panelProps.Depth + mountingData.MountingConstructionDepth;
      }


      /// <summary>Checks if there has to be a module on the passed grid field.</summary>
      /// <param name="x">Index in x-direction.</param>
      /// <param name="y">Index in y-direction.</param>
      /// <returns>True if there has to be a module on the passed grid field.</returns>
      public bool GridFieldHasModule( int x, int y )
      {
         int maxX = mountingGrid.GetLength( 0 );
         int maxY = mountingGrid.GetLength( 1 );

         // Indexes outside the grid count as empty, so callers may walk one past the last row or
         // column.
         if( ( x < 0 ) || ( x >= maxX ) || ( y < 0 ) || ( y >= maxY ) )
            return false;

         // A field takes a module if no flag is set at all or if the user set it explicitly, which
         // overrides a no-module flag.
         return ( (int)mountingGrid[x, y] == 0 ) || FlagSet.AnyFlagsSet( mountingGrid[x, y], MountingGridFieldFlags.UserSetElement );
      }


      /// <summary>Calculates the center position of the passed field resulting from the passed panel and plant data.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <param name="indexX">The index in x-direction.</param>
      /// <param name="indexY">The index in y-direction.</param>
      /// <returns>The center position of the passed grid field.</returns>
      public Vector2 GetGridFieldCenter( BaseSolarPanelProperties panelProps, int indexX, int indexY )
      {
         double plantWidth = GetPlantWidth( panelProps, false );
         double plantHeight = GetPlantHeight( panelProps, false );
         double panelWidth = panelProps.Width;
         double panelHeight = panelProps.Height;

         return new Vector2(
            -0.5 * plantWidth + panelWidth * ( indexX + 0.5 ) + distanceX * indexX + plantOffset.x, // x-coordinate
            -0.5 * plantHeight + panelHeight * ( indexY + 0.5 ) + distanceY * indexY + plantOffset.y  // y-coordinate
            );
      }


      /// <summary>Calculates the grid field in which the passed position occurs.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <param name="posX">The x-coordinate of the position.</param>
      /// <param name="posY">The y-coordinate of the position.</param>
      /// <param name="indexX">Out. The index in x-direction.</param>
      /// <param name="indexY">Out. The index in y-direction.</param>
      /// <param name="useOffset">True if the applying offset should be considered and false else.</param>
      /// <returns>True if a grid field was found (then indexX and indexY are set) and false else.</returns>
      public bool GetGridFieldIndex( BaseSolarPanelProperties panelProps, double posX, double posY, 
         out int indexX, out int indexY, bool useOffset = true )
      {
         indexX = -1;
         indexY = -1;
         double plantWidth = GetPlantWidth( panelProps, false );
         double plantHeight = GetPlantHeight( panelProps, false );
         Vector2 offset = useOffset ? new Vector2( plantOffset ) : new Vector2();

         // The quick test subtracts the offset from the position, matching the field bounds
         // below, which add it to the field.
         if( ( posX - offset.x < -0.5 * plantWidth ) || ( posX - offset.x > 0.5 * plantWidth ) ||
             ( posY - offset.y < -0.5 * plantHeight ) || ( posY - offset.y > 0.5 * plantHeight ) )
            return false;

         double panelWidth = panelProps.Width;
         double panelHeight = panelProps.Height;

         for( int x = 0; x < countX; ++x )
         {
            double minX = -0.5 * plantWidth + panelWidth * x + distanceX * x + plantOffset.x;           
            // The upper bound includes the gap after the field, so a point in a gap maps to the
            // field left of or below it.
            double maxX = -0.5 * plantWidth + panelWidth * ( x + 1 ) + distanceX * ( x + 1 ) + plantOffset.x;

            if( ( posX < minX ) || ( posX > maxX ) )
               continue;

            for( int y = 0; y < countY; ++y )
            {
               double minY = -0.5 * plantHeight + panelHeight * y + distanceY * y + plantOffset.y;
               double maxY = -0.5 * plantHeight + panelHeight * ( y + 1 ) + distanceY * ( y + 1 ) + plantOffset.y;

               if( ( posY < minY ) || ( posY > maxY ) )
                  continue;

               indexX = x;
               indexY = y;

               return true;
            }
         }

         return false;
      }


      /// <summary>Gets the total number of modules of this plant.</summary>
      /// <returns>The number of modules in this plant.</returns>
      public int GetNumberOfModules()
      {
         int modules = 0;

         for( int x = 0; x < countX; ++x )
         {
            for( int y = 0; y < countY; ++y )
            {
               if( GridFieldHasModule( x, y ) )
                  modules = modules + 1;
            }
         }

         return modules;
      }


      /// <summary>Calculates the number of modules for the roof polygon.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <param name="plantArea">Polygon of roof.</param>
      /// <param name="transformation">Local coordinate system transformation.</param>
      public void ComputeNumberOfModules( BaseSolarPanelProperties panelProps, Poly3 plantArea, Matrix4 transformation )
      {
         if( ( panelProps == null ) || ( plantArea== null ) || ( transformation == null ) )
            return;

         try
         {
            // get bbox and compute CountX and CountY
            Matrix4 m = transformation.Inverse();
            // The roof polygon is copied before it is transformed so the caller's polygon stays
            // unchanged.
            Poly3 poly3 = new Poly3( plantArea );
            poly3.Transform( m );
            // The roof lies in the plant's local x-y plane, in which its modules are laid.
            BBox2 bbox = new Poly2( poly3, Util.AxisType.XZ ).GetBBox();

            double maxX = Util.Max( Util.Abs( bbox.min.x ), Util.Abs( bbox.max.x ) );
            double maxY = Util.Max( Util.Abs( bbox.min.y ), Util.Abs( bbox.max.y ) );
            double panelWidth = panelProps.Width;
            double panelHeight = panelProps.Height;

            // Doubles the rounded-up half extent so the grid is symmetric about the local origin
            // and always covers the farthest corner. Example: farthest x 4.3, module width 1.0
            // give 5 per side and 10 in all.
            countX = 2 * Util.RoundToInt( Util.RoundUp( maxX / panelWidth ) );
            countY = 2 * Util.RoundToInt( Util.RoundUp( maxY / panelHeight ) );
            // The grid must be resized after the counts change, before any field is read.
            AdaptGrid();
         }
         catch( Exception ex )
         {
            Logging.Log( this, ex );
         }
      }


      /// <summary>Determines the main roof crease, the mounting grid, and both mounting areas/holes.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <param name="plantArea">Crease area.</param>
      /// <param name="plantHoles">Crease holes.</param>
      /// <param name="transformation">Local coordinate system transformation.</param>
      /// <param name="rafterAxes">Axes of rafters the mounting needs to be aligned to.</param>
      /// <param name="initOnly">
      /// If true, the entries are initialized without recomputing mounting grid and areas/holes.
      /// </param>
      public void ComputeGridAndAreas( BaseSolarPanelProperties panelProps, Poly3 plantArea, Poly3List plantHoles,
         Matrix4 transformation, Line3List rafterAxes, bool initOnly = false )
      {
         if( ( panelProps == null ) || ( plantArea == null ) || ( plantHoles == null ) || ( transformation == null ) )
            return;

         try
         {
            #region Compute optimum solar panel placement

            Matrix4 m = transformation.Inverse();

            Poly3 plantArea3 = new Poly3( plantArea );
            plantArea3.Transform( m );
            Poly2 plantArea2 = new Poly2( plantArea3, Util.AxisType.XZ );

            Poly3List plantHoles3 = plantHoles.Copy();
            plantHoles3.Transform( m );

            Line3List plantAxes = rafterAxes.Copy();
            double leftBorder = plantArea2.GetPointMin( Util.AxisType.X ).x;
            double init = 0.0;
            double offsetRight = 0.0;

            if( rafterAxes.Count > 0 )
            {
               plantAxes.Transform( m );

               double firstAxisX = plantAxes[0].p1.x;

               // A last rafter index of zero means no range has been set yet, so the range is
               // opened to the last rafter axis.
               if( lastRafterIndex == 0 )
                  lastRafterIndex = rafterAxes.Count - 1;

               Line2 areaLine = new Line2( leftBorder,
                  plantArea2.GetPointMin( Util.AxisType.Z ).y, plantArea2.GetPointMax( Util.AxisType.X ).x,
                  plantArea2.GetPointMin( Util.AxisType.Z ).y );
               // Without extended properties the start offset is zero.
               init = extendedPlantProperties != null ?
                  extendedPlantProperties.CalculatePanelOffsetX( transformation, areaLine.p1.x + panelProps.Width / 2.0, panelProps.Width, true ) :
                  0.0;

               // Unless the offset is fixed it is reset before being worked out again.
               if( !fixOffset )
               {
                  plantOffset.x = 0;
                  plantOffset.y = 0;
               }

               BaseSolarPlant plant = Parent as BaseSolarPlant;

               if( !allowBuildingAtBorderArea && ( plant != null ) )
               {
                  if( ( plant.ParentRoofCrease != null ) && ( plant.ParentRoofCrease.ParentRoof != null ) )
                  {
                     firstRafterIndex = 0;
                     lastRafterIndex = rafterAxes.Count - 1;
                     // The sections before and after this one wrap around the section list, so the
                     // first section's neighbour is the last one.
                     int idx = plant.ParentRoofCrease.ParentRoof.RoofProps.RoofSections.IndexOf( plant.ParentRoofCrease.ParentSection );
                     int idx_2 = idx > 0 ? idx - 1 : plant.ParentRoofCrease.ParentRoof.RoofProps.RoofSections.Count - 1;
                     int idx_3 = idx < plant.ParentRoofCrease.ParentRoof.RoofProps.RoofSections.Count - 1 ? idx + 1 : 0;
                     // dcgr is the left border shifted by the extended-properties offset; a rafter
                     // left of it is dropped only when the mounting data has no horizontal
                     // profile, and then the plant offset takes that offset.
                     double dcgr = leftBorder - init;

                     // Next to a gable end the usable line is moved by the border offset less the
                     // roof overhang.
                     if( plant.ParentRoofCrease.ParentRoof.RoofProps.RoofSections[idx_2].Type == RoofSectionType.GableEnd )
                        areaLine.p1.x += -areaBorder + plant.ParentRoofCrease.Overhang;

                     if( plant.ParentRoofCrease.ParentRoof.RoofProps.RoofSections[idx_3].Type == RoofSectionType.GableEnd )
                        areaLine.p2.x += areaBorder - plant.ParentRoofCrease.Overhang;

                     for( int i = 0; i < plantAxes.Count; i++ )
                     {
                        Line3 line = plantAxes[i];

                        // entfernt die dachbinder die nicht verwendet werden
                        if( line.p1.x < areaLine.p1.x ) // liegt außerhalb des Daches
                        {
                           firstRafterIndex++;
                           lastRafterIndex = LastRafterIndex - 1;
                        }
                        else if( ( mountingData.ProfileH == null ) && ( line.p1.x < dcgr ) )
                        {
                           firstRafterIndex++;
                           lastRafterIndex = LastRafterIndex - 1;
                           plantOffset.x = init;
                        }
                        else if( line.p1.x > areaLine.p2.x )
                        {
                           lastRafterIndex = LastRafterIndex - 1;
                        }
                     }

                     // Only when the first rafter lies right of the area's left border and the
                     // transformed first axis differs from the value taken before trimming by more
                     // than 1E-5 is a right-hand offset worked out, so that the first rail's
                     // extension reaches no further than the maximum horizontal extension.
                     if( ( plantAxes.Count > firstRafterIndex ) && ( leftBorder < plantAxes[firstRafterIndex].p1.x ) && ( Util.Abs( firstAxisX - plantAxes[firstRafterIndex].p1.x ) > 1E-5 ) && plant.PlantProps.MaxModules )
                     {
                        // calcualte the fitting offset
                        double toGo = plantAxes[firstRafterIndex].p1.x - plant.PlantProps.MountingData.MaxExtensionHori;
                        offsetRight = Math.Abs( leftBorder - toGo );
                     }
                  }

                  // The rafter range trims the transformed axes: first drop the leading
                  // firstRafterIndex axes, then everything after lastRafterIndex, which is now
                  // counted from the new start.
                  plantAxes.RemoveRange( 0, firstRafterIndex );
                  plantAxes.RemoveRange( lastRafterIndex + 1, plantAxes.Count - 1 - LastRafterIndex );
               }
            }

            double areaWidth = plantArea2.GetBBox().Width;
            double areaHeight = plantArea2.GetBBox().Height;

            // compute module distance for maximal modules
            if( !fixOffset )
            {
               if( maxModules )
               {
                  double width = panelProps.Width + distanceX;
                  // Grows the width in steps of one module plus its gap while another step still
                  // fits in the half area. Example: area width 10, module width 1, gap 0.02 gives
                  // steps of 1.02; the loop stops at 4.08 because 5.10 > 5.
                  for( ; areaWidth / 2.0 >= width + panelProps.Width + distanceX; width += panelProps.Width + distanceX );

                  // Moves the field by the rest of the half width not covered by whole modules,
                  // plus any right-hand offset found above.
                  plantOffset.x += -( ( areaWidth / 2.0 ) - width ) + offsetRight;

                  double height = panelProps.Height + distanceY;
                  for( ; areaHeight / 2.0 >= height + panelProps.Height + distanceY; height += panelProps.Height + distanceY );
                  plantOffset.y = areaHeight / 2.0 - height;
                  double plantAreaHeight = plantArea2.GetPointMax( Util.AxisType.Z ).y - plantArea2.GetPointMin( Util.AxisType.Z ).y;
                  // Shifts the vertical offset from the area's own centre to the real vertical
                  // position of the area in the local frame; the 1E-5 keeps border modules from
                  // touching the edge exactly.
                  plantOffset.y -= plantAreaHeight / 2.0 - plantArea2.GetPointMax( Util.AxisType.Z ).y - 1E-5;

                  // whenever optLaying ist active initial value of offset to the right
                  if( extendedPlantProperties != null )
                  {
                     if( extendedPlantProperties.CalculateOptLaying ) // set startEdge to UpperLeft
                        startEdge = StartEdge.UpperLeft;
                  }
                  //Attach to left side....
                  if( plantAxes.Count > 0 )
                  {
                     // A start edge of 0 is handled like LowerLeft, so an unset value also
                     // attaches to the left.
                     if( startEdge == StartEdge.LowerLeft || startEdge == 0 ) //smallest Z value first
                     {
                        double extension = plantAxes[0].p1.x - leftBorder;
                        // If the first rafter lies further from the left border than the mounting
                        // may overhang, the field is moved right by the difference so the rail
                        // still reaches that rafter.
                        if( extension > mountingData.MaxExtensionHori )
                        {
                           plantOffset.x += extension - mountingData.MaxExtensionHori;
                        }
                     }
                     else //attach to the right side....
                     {
                        double extension = plantArea2.GetPointMax( Util.AxisType.X ).x - plantAxes[plantAxes.Count - 1].p1.x;
                        if( extension > mountingData.MaxExtensionHori )
                        {
                           plantOffset.x -= extension - mountingData.MaxExtensionHori;
                        }
                     }
                  }

                  // The offset is worked out for the upper left start, so right and lower start
                  // edges mirror its sign.
                  if( startEdge == StartEdge.LowerRight || startEdge == StartEdge.UpperRight )
                  {
                     plantOffset.x *= -1.0;
                  }
                  if( startEdge == StartEdge.LowerLeft || startEdge == StartEdge.LowerRight )
                  {
                     plantOffset.y *= -1.0;
                  }
               }
               else
               {
                  if( ( extendedPlantProperties != null ) && ( extendedPlantProperties.CursorOffset != null ) )
                  {
                     plantOffset.x = -init;
                     plantOffset.y = -extendedPlantProperties.CursorOffset.y;
                  }
               }
            }

            // From here on the width and height describe the full module grid rather than the roof
            // area; they size the rectangular mounting area below.
            areaWidth = GetPlantWidth( panelProps, false );
            areaHeight = GetPlantHeight( panelProps, false );

            // set init values for grid
            AdaptGrid();

            // In init-only mode the offset and grid size are set but the field flags and
            // areas/holes are left as they are.
            if( initOnly )
               return;
            #endregion Compute optimum solar panel placement

            Poly2List elementHoles;
            CalculateModules( panelProps, plantArea2, new Poly2List( plantHoles3 ), out elementHoles );

            // Runs after CalculateModules so the extended properties see the fit flags and may
            // change them.
            if( extendedPlantProperties != null )
               extendedPlantProperties.EditMountingGridAllocation( mountingGrid );

            // compute area properties
            Poly2 area = Poly2.CreateShapeRectangular( areaWidth, areaHeight );

            if( ( elementHoles != null ) && ( elementHoles.Count > 0 ) )
            {
               // With element holes the area is the full grid rectangle and the holes carry the
               // empty fields.
               mountingAreas = new Poly2List( 1 ) { area };
               mountingHoles = new Poly2List( elementHoles );

               if( mountingAreas == null )
                  mountingAreas = new Poly2List( 1 ) { area };
               else if( mountingAreas.Count == 0 )
                  mountingAreas.Add( area );
            }
            else
            {
               mountingAreas = new Poly2List( 1 ) { area };
               mountingHoles = null;
            }
         }
         catch( Exception ex )
         {
            Logging.Log( this, ex );
         }
      }


      /// <summary>Activates the passed fields based on the passed roof area and roof holes.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <param name="creaseSurface2">Crease roof surface (x-z coordinate plane).</param>
      /// <param name="creaseHoles2">Crease roof holes (x-z coordinate plane).</param>
      /// <param name="elementHoles">Out. Element holes that result from border row of modules.</param>
      public void CalculateModules( BaseSolarPanelProperties panelProps, Poly2 creaseSurface2,
         Poly2List creaseHoles2, out Poly2List elementHoles )
      {
         elementHoles = null;
         double plantWidth = GetPlantWidth( panelProps, false );
         double plantHeight = GetPlantHeight( panelProps, false );
         Vector2 offset = new Vector2();

         Poly2 modulePoly = Poly2.CreateShapeRectangular( panelProps.Width, panelProps.Height );
         // for all modules
         double[] distFactor = new double[] { distanceY, distanceX, distanceY, distanceX }; // back off distances for holes at the borders

         for( int x = 0; x < countX; ++x )
         {
            for( int y = 0; y < countY; ++y )
            {
               // create module poly
               Poly2 modulePoly2 = (Poly2)modulePoly.Clone();

               // translate module poly
               offset.x = -0.5 * plantWidth + panelProps.Width * ( x + 0.5 ) + distanceX * x + plantOffset.x;
               offset.y = -0.5 * plantHeight + panelProps.Height * ( y + 0.5 ) + distanceY * y + plantOffset.y;
               modulePoly2.Translate( offset );

               // check if it fits onto the roof crease poly
               bool set = modulePoly2.IsInside( creaseSurface2, true, true ) && !modulePoly2.IsIntersecting( creaseSurface2 );

               if( set )
               {
                  // check holes
                  foreach( Poly2 hole in creaseHoles2 )
                  {
                     // The third test catches a hole that lies wholly inside a module, which
                     // neither of the first two tests reports.
                     if( modulePoly2.IsInside( hole ) || modulePoly2.IsIntersecting( hole ) || hole.IsInside( modulePoly2 ) )
                     {
                        set = false;

                        break;
                     }
                  }
               }

               // The flags are edited as an int because FlagSet works on ints and the enum is cast
               // back afterwards.
               int newFlags = (int)mountingGrid[x, y];

               // Only the no-module bit is changed; other flags such as a user-set element stay in
               // the field.
               if( set ) // set if inside area polygon and not in inside holes
                  FlagSet.RemoveFlag( ref newFlags, NoModuleFlag );
               else // if the area isn't filled by maximum solar panels and no panel can be placed there because it doesn't fit
                  FlagSet.SetFlag( ref newFlags, NoModuleFlag );

               mountingGrid[x, y] = (MountingGridFieldFlags)newFlags;

               // create additional holes for incompletely filled rows and columns
               if( !set )
               {
                  // Each empty field becomes a hole for the mounting area, grown on its four edges
                  // by the module gaps, in the order y, x, y, x, so rails stop at the gap.
                  if( modulePoly2.MoveEdgesParallelEx( distFactor ) )
                  {
                     if( elementHoles == null )
                        elementHoles = new Poly2List();

                     elementHoles.Add( modulePoly2 );
                  }
               }
            }
         }
      }


      /// <summary>Calculates the mounting result.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <param name="rafterAxes">Axes of rafters.</param>
      /// <param name="parentDepthOffset">Additional perpendicular offset to crease parent.</param>
      /// <param name="transformation">Local coordinate system transformation.</param>
      public void ComputeMountingResult( BaseSolarPanelProperties panelProps, Line3List rafterAxes,
         double parentDepthOffset, Matrix4 transformation )
      {
         if( ( panelProps == null ) || ( rafterAxes == null ) || ( transformation == null ) )
            return;

         try
         {
            Matrix4 m = transformation.Inverse();

            // The result is cleared first so an early return leaves no stale rails or anchors.
            mountingResult.Clear();

            if( !mountingData.HasMountingConstruction )
               return;

            if( mountingAreas == null )
               return;

            Line3List current = rafterAxes.Copy();
            current.Transform( m );

            // calculate basic positions
            foreach( Poly2 currentPoly in mountingAreas )
            {
               // Each area stores its bounding box in its tag for the steps below.
               currentPoly.Tag = currentPoly.GetBBox(); // save bbox

               // Vertical axes come first because horizontal axes, anchors and clamps build on
               // them.
               mountingResult.ComputeVerticalAxes( currentPoly, this, panelProps, current );
               mountingResult.ComputeHorizontalAxes( currentPoly, this, panelProps );
               mountingResult.ComputeAnchorPositions( currentPoly, this, panelProps, current, parentDepthOffset );
               mountingResult.ComputeModuleClampPositions( this, panelProps );
               mountingResult.ComputeRailClampPositions( this, panelProps );
            }

            // Real values are worked out once after all areas are added.
            mountingResult.ComputeRealValues();
         }
         catch( Exception ex )
         {
            Logging.Log( this, ex );
         }
      }

      #endregion Calculations

      #region Private methods

      /// <summary>
      /// Copies the values of this plant properties to the passed plant properties.
      /// </summary>
      /// <param name="destination">The destination.</param>
      /// <param name="skipSubProperties">
      /// True if only the basic values have to be copied, without the display properties, the mounting data and the grid.
      /// </param>
      private void CopyPlantValuesTo( BaseSolarPlantProperties destination, bool skipSubProperties )
      {
         if( !skipSubProperties )
         {
            destination.elementLineProps.CopyValuesFrom( elementLineProps );
            destination.mountingLineProps.CopyValuesFrom( mountingLineProps );
            destination.anchorLineProps.CopyValuesFrom( anchorLineProps );

            // Mounting data of the same identifier is copied into the existing object; a different
            // system is given a fresh copy.
            if( destination.MountingData.Identifier.Equals( mountingData.Identifier ) )
               destination.mountingData.CopyValuesFrom( mountingData );
            else
               destination.mountingData = new RoofMountingData( mountingData );

            destination.mountingResult.CopyValuesFrom( mountingResult );
            // The copied result is tied to the destination's mounting data instead of the
            // source's.
            destination.mountingResult.devSetMountingData( destination.mountingData );
            destination.elementFillProps.CopyValuesFrom( elementFillProps );
            destination.areaLineProps.CopyValuesFrom( areaLineProps );
            destination.areaFillProps.CopyValuesFrom( areaFillProps );
            destination.holeLineProps.CopyValuesFrom( holeLineProps );
            destination.holeFillProps.CopyValuesFrom( holeFillProps );
         }

         destination.objectName = objectName;
         destination.countX = countX;
         destination.countY = countY;
         destination.distanceX = distanceX;
         destination.distanceY = distanceY;

         // Values are copied into the destination's own vector so the two objects share no offset.
         plantOffset.CopyValuesTo( destination.plantOffset );

         destination.areaBorder = areaBorder;
         destination.maxModules = maxModules;
         destination.startEdge = startEdge;
         destination.extendedPlantProperties = extendedPlantProperties;
         destination.allowBuildingAtBorderArea = allowBuildingAtBorderArea;

         // Runs after the mounting data is copied or replaced so the system matches it.
         destination.mountingData.UpdateSystem();
         destination.firstRafterIndex = FirstRafterIndex;
         destination.lastRafterIndex = LastRafterIndex;
         destination.fixOffset = fixOffset;

         if( !skipSubProperties )
         {
            // The grid is cloned when sizes differ, otherwise copied field by field into the
            // existing array.
            if( ( destination.mountingGrid == null ) || ( ( destination.CountX != destination.mountingGrid.GetLength( 0 ) ) || ( destination.CountY != destination.mountingGrid.GetLength( 1 ) ) ) )
               destination.mountingGrid = (MountingGridFieldFlags[,])mountingGrid.Clone();
            else
            {
               for( int x = 0; x < countX; ++x )
               {
                  for( int y = 0; y < countY; ++y )
                     destination.mountingGrid[x, y] = mountingGrid[x, y];
               }
            }
         }
      }


      /// <summary>
      /// Adapt grid properties after changing number of modules. Changes will
      /// be omitted if the grid size didn't change.
      /// </summary>
      private void AdaptGrid()
      {
         // Old flags are kept for the overlap of old and new size; new fields start at zero, which
         // means they take a module.
         int oldCountX = mountingGrid.GetLength( 0 );
         int oldCountY = mountingGrid.GetLength( 1 );

         // Unchanged size keeps the array object, so references held by callers stay valid.
         if( ( oldCountX == countX ) && ( oldCountY == countY ) )
            return;

         // grid size has changed
         MountingGridFieldFlags[,] newGrid = new MountingGridFieldFlags[countX, countY];

         for( int x = 0; x < oldCountX; ++x )
         {
            if( x >= countX )
               break;

            for( int y = 0; y < oldCountY; ++y )
            {
               if( y >= countY )
                  break;

               newGrid[x, y] = mountingGrid[x, y];
            }
         }

         mountingGrid = newGrid;
      }


      /// <summary>Activates the passed fields based on the passed roof area and roof holes.</summary>
      /// <param name="panelProps">Properties of the panel build on the roof crease.</param>
      /// <param name="plantArea">Crease surface.</param>
      /// <param name="plantHoles">Crease holes.</param>
      /// <param name="transformation">Local coordinate system transformation</param>
      private void ActivateFields( BaseSolarPanelProperties panelProps, Poly3 plantArea, Poly3List plantHoles, Matrix4 transformation )
      {
         if( plantArea == null || plantHoles == null || transformation == null ||
            panelProps == null )
            return;

         Matrix4 m = transformation.Inverse();
         Poly3 plantArea3 = new Poly3( plantArea );
         plantArea3.Transform( m );
         Poly2 plantArea2 = new Poly2( plantArea3, Util.AxisType.XZ );
         Poly3List plantHoles3 = plantHoles.Copy();
         plantHoles3.Transform( m );
         Poly2List plantHoles2 = new Poly2List( plantHoles3 );

         double plantWidth = GetPlantWidth( panelProps, false );
         double plantHeight = GetPlantHeight( panelProps, false );
         double panelWidth = panelProps.Width;
         double panelHeight = panelProps.Height;
         Poly2 modulePoly = Poly2.CreateShapeRectangular( panelWidth, panelHeight );
         Vector2 offset = new Vector2();

         // for all modules
         for( int x = 0; x < countX; ++x )
         {
            for( int y = 0; y < countY; ++y )
            {
               // translate module poly
               offset.x = -0.5 * plantWidth + panelWidth * ( x + 0.5 ) + distanceX * x;
               offset.y = -0.5 * plantHeight + panelHeight * ( y + 0.5 ) + distanceY * y;

               Poly2 modulePoly2 = (Poly2)modulePoly.Clone();
               modulePoly2.Translate( offset );

               // check if it fits onto the roof crease poly
               bool set = true;

               if( !modulePoly2.IsInside( plantArea2 ) || modulePoly2.IsIntersecting( plantArea2 ) )
                  set = false;

               if( set )
               {
                  // check holes
                  foreach( Poly2 hole in plantHoles2 )
                  {
                     if( modulePoly2.IsInside( hole ) || modulePoly2.IsIntersecting( hole ) )
                     {
                        set = false;

                        break;
                     }
                  }
               }

               int newFlags = (int)mountingGrid[x, y];

               if( set )
                  FlagSet.RemoveFlag( ref newFlags, NoModuleFlag );
               else
                  FlagSet.SetFlag( ref newFlags, NoModuleFlag );

               mountingGrid[x, y] = (MountingGridFieldFlags)newFlags;
            }
         }
      }

      #endregion Private methods
   }
}
