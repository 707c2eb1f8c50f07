/*
 * Holds one room's electrical equipment settings for a power plan and turns them into drawable
 * power symbols and candidate installation points. The settings are mostly counts of sockets,
 * switches, lamps, appliances and control functions, plus mounting heights and distances. The
 * counts come in from a configuration category through LoadFromConfig, from another instance
 * through the copy methods, or from a serialization stream, and go back out through SaveToConfig
 * and GetObjectData. CreatePowerSymbols builds a new symbol list from the counts, UpdateSymbols
 * brings an existing list in line with changed counts, and ChangeItemCount moves one count up or
 * down, never below zero. CreateInstallationPoints derives socket points near the ends of the
 * room's wall segments and switch points beside doors, then drops points that fall inside a door
 * opening.
 */
using App.PowerZones;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.Serialization;
using Color = System.Drawing.Color;

namespace Torvolio.PlugIns.PowerPlan
{
   /// <summary>
   /// Die Klasse <see cref="RoomPowerEquipment"/> speichert die Stromdaten eines Konstruktionsraums. 
   /// </summary>
   [Serializable]
   public class RoomPowerEquipment : ICopyable<RoomPowerEquipment>, ISerializable
   {
      /// <summary>
      /// liste von möglichen einbaupunkten
      /// </summary>
      internal List<PowerZone> InstallationPoints = new List<PowerZone>();

      /// <summary>
      /// stellt die elektrische symboleigenschaft dar
      /// </summary>
      private PowerSymbolProperties powerSymbolProps;
      /// <summary>
      /// schlüssel zum wiederauffinden von räumen
      /// </summary>
      private string roomKey;

      /// <summary>
      /// zweiter schlüssel
      /// </summary>
      private string roomKey2;
      /// <summary>
      /// standardhöhe der steckdosen
      /// </summary>
      private const double DefaultSocketHeight = 0.3;

      /// <summary>
      /// höhe der steckdose für die dunstabzugshaube
      /// </summary>
      private const double CookingHoodSocketHeight = 0.9;

      /// <summary>
      /// standardhöhe der wandleuchten
      /// </summary>
      private const double DefaultLampWallHeight = 1.8;
      /// <summary>
      ///  standardabstand der steckdosen vom wandende
      /// </summary>
      private const double DefaultSocketEdgeDistance = 0.3;

      /// <summary>
      ///  standardhöhe der schalter
      /// </summary>
      private const double DefaultSwitchHeight = 1.05;

      /// <summary>
      /// standardabstand der schalter von der tür
      /// </summary>
      private const double DefaultSwitchDoorDistance = 0.05;

      /// <summary>
      /// wird verwendet um die deckenauslässe neuanzulegen
      /// </summary>
      private const double CeilingOutletHeight = 2.5749999999999997;
      /// <summary>
      /// ruft den benutzerdefinierten Raumnamen ab oder legt ihn fest
      /// </summary>
      internal string RoomName { get; set; }
      /// <summary>
      /// ruft die Kennung des Raums ab oder legt sie fest
      /// </summary>
      internal System.Guid RoomGuid { get; private set; } = System.Guid.Empty;

      /// <summary>
      /// stellt die anzahl der allgemeinen geräte dar
      /// </summary>
      internal int CommonDevice { get; set; }
      /// <summary>
      /// ruft die anzahl der geschirrspüler ab oder legt sie fest
      /// </summary>
      internal int Dishwasher { get; set; }
      /// <summary>
      /// ruft die anzahl der kühl-gefrier-kombinationen ab oder legt sie fest
      /// </summary>
      internal int FridgeFreezer { get; set; } = 1;
      /// <summary>
      /// Ruft die Anzahl der Kühlgeräte ab oder legt sie fest
      /// </summary>
      internal int CoolingDevice { get; set; } = 1;
      /// <summary>
      /// ruft die anzahl der mikrowelle ab oder legt sie fest
      /// </summary>
      internal int Microwave { get; set; }
      /// <summary>
      /// ruft die anzahl der waschmaschinen ab oder legt sie fest
      /// </summary>
      internal int WashingMachine { get; set; }
      /// <summary>
      /// ruft die anzahl der wäschetrockner ab oder legt sie fest
      /// </summary>
      internal int ClothesDryer { get; set; }
      /// <summary>
      /// ruft die anzahl der elektroherde ab oder legt sie fest
      /// </summary>
      internal int ElectricCooker { get; set; } = 1;
      /// <summary>
      /// ruft die anzahl der backöfen ab oder legt sie fest
      /// </summary>
      internal int Oven { get; set; } = 1;
      /// <summary>
      ///stellt die anzahl der im Bauplan darzustellenden Leuchten dar
      /// </summary>
      internal int Lamp { get; set; } = 1;
      /// <summary>
      /// ruft die anzahl der boiler ab oder legt sie fest
      /// </summary>
      internal int LUK { get; set; }
      /// <summary>
      /// steuert die anzahl der steckdosen
      /// </summary>
      internal int SocketsluK { get; set; }
      /// <summary>
      /// ruft die anzahl der heizkörper ab oder legt sie fest
      /// </summary>
      internal int RuK { get; set; } = 1;
      /// <summary>
      /// steuert die anzahl der steckdosen
      /// </summary>
      internal int SocketsRuK { get; set; }
      /// <summary>
      /// ruft die anzahl der steckdosen für das telefon ab oder legt sie fest
      /// </summary>
      internal int SocketPhone { get; set; }
      /// <summary>
      /// ruft die anzahl der gefriergeräte ab oder legt sie fest
      /// </summary>
      internal int Freezer { get; set; } = 1;
      /// <summary>
      /// Ruft die Anzahl der Steckdosen für die Dunstabzugshaube ab oder setzt sie.
      /// </summary>
      internal int SocketCookingHood { get; set; } = 1;
      /// <summary>
      /// ruft die anzahl der steckdosen für den lüfter ab oder setzt sie fest
      /// </summary>
      internal int SocketFan { get; set; }
      /// <summary>
      /// ruft die anzahl der dimmer ab oder legt sie fest
      /// </summary>
      internal int Dim { get; set; }
      /// <summary>
      /// ruft den dim-status ab oder legt ihn fest
      /// </summary>
      internal int DimState { get; set; }
      /// <summary>
      /// ruft die zu verwendenden szenen ab oder setzt sie
      /// </summary>
      internal int Scenes { get; set; }
      /// <summary>
      /// ruft die anzahl der bewegungsmelder ab oder legt sie fest
      /// </summary>
      internal int MotionDetectors { get; set; }
      /// <summary>
      /// ruft die anzahl der präsenzmelder ab oder legt sie fest
      /// </summary>
      internal int Presence { get; set; }
      /// <summary>
      /// ruft die anzahl der sperren ab oder legt sie fest
      /// </summary>
      internal int Lock { get; set; }
      /// <summary>
      ///ruft die anzahl der schaltbaren heizgeräte ab oder legt sie fest.
      /// </summary>
      internal int SwitchableHeatingDevice { get; set; }
      /// <summary>
      ///ruft die Anzahl der schaltbaren Warmwasserbereiter ab oder legt sie fest.
      /// </summary>
      internal int SwitchableWarmWater { get; set; }
      /// <summary>
      ///ruft die anzahl der schaltbaren waschmaschinen ab oder legt sie fest.
      /// </summary>
      internal int SwitchableWashingMachine { get; set; }
      /// <summary>
      /// ruft die anzahl der schaltbaren geschirrspüler ab oder legt sie fest
      /// </summary>
      internal int SwitchableDishWasher { get; set; }
      /// <summary>
      /// ruft die anzahl der schaltbaren wäschetrockner ab oder legt sie fest
      /// </summary>
      internal int SwitchableDryer { get; set; }
      /// <summary>
      /// ruft die anzahl der schaltbaren gefriergeräte ab oder legt sie fest
      /// </summary>
      internal int SwitchableFreezer { get; set; }
      /// <summary>
      /// ruft die anzahl der sonnenschutz-bewegungsfunktionen ab oder legt sie fest
      /// </summary>
      internal int SunProtectionMovement { get; set; }
      /// <summary>
      /// ruft die sollposition des sonnenschutzes ab oder legt sie fest
      /// </summary>
      internal int SunProtectionSetPos { get; set; }
      /// <summary>
      /// ruft die Position des Sonnenschutzes ab oder setzt sie.
      /// </summary>
      internal int SunProtectionPos { get; set; }
      /// <summary>
      /// ruft die Sonnenschutzsperre ab oder legt sie fest
      /// </summary>
      internal int SunProtectionLock { get; set; }
      /// <summary>
      /// ruft die sonnenschutzszene ab oder legt sie fest
      /// </summary>
      internal int SunProtectionScene { get; set; }
      /// <summary>
      /// ruft die anzahl der temperaturregelungen ab oder legt sie fest
      /// </summary>
      internal int TemperatureControl { get; set; }
      /// <summary>
      ///  ruft die anzahl der ventilsteuerungen ab oder legt sie fest
      /// </summary>
      internal int ValveControl { get; set; }
      /// <summary>
      /// ruft den co2-sensor ab oder legt ihn fest
      /// </summary>
      internal int CO2Sensor { get; set; }
      /// <summary>
      /// ruft die klima-fenstersensoren ab oder legt sie fest
      /// </summary>
      internal int ClimateWindowSensor { get; set; }
      /// <summary>
      /// ruft die anzahl der steckdosen vom typ 4 ab oder legt sie fest
      /// </summary>
      internal int Socket4 { get; set; }
      /// <summary>
      /// ruft die anzahl der steckdosen vom typ 3 ab oder legt sie fest
      /// </summary>
      internal int Socket3 { get; set; } = 1;
      /// <summary>
      /// ruft die anzahl der steckdosen vom typ 2 ab oder legt sie fest
      /// </summary>
      internal int Socket2 { get; set; } = 2;
      /// <summary>
      /// ruft die anzahl der steckdosen vom typ 1 ab oder legt sie fest
      /// </summary>
      internal int Socket1 { get; set; } = 1;

      /// <summary>
      /// ruft die anzahl der rollladenantriebe ab oder legt sie fest
      /// </summary>
      internal int ShutterDrives { get; set; }
      /// <summary>
      /// ruft die klima-anwesenheitserkennung ab oder setzt sie
      /// </summary>
      internal int ClimatePresence { get; set; }
      /// <summary>
      /// ruft die Feueralarmanlage ab oder legt sie fest
      /// </summary>
      internal int FireAlarm { get; set; }
      /// <summary>
      /// ruft den sicherheitsdetektor ab oder legt ihn fest
      /// </summary>
      internal int SecurityPresenceTest { get; set; }
      /// <summary>
      /// ruft die anzahl der sicherheits-präsenzmelder ab oder legt sie fest
      /// </summary>
      internal int SecurityPresence { get; set; }
      /// <summary>
      /// ruft die anzahl der sicherheits-bewegungsmelder ab oder legt sie fest
      /// </summary>
      internal int SecurityMotion { get; set; }
      /// <summary>
      /// ruft die fenstersensoren ab oder legt sie fest.
      /// </summary>
      internal int SecurityWindowSensor { get; set; }
      /// <summary>
      ///ruft die anzahl der wandleuchten ab oder legt sie fest
      /// </summary>
      internal int LampWall { get; set; }
      /// <summary>
      /// ruft die bügelstation ab oder legt sie fest
      /// </summary>
      internal int SocketIroningStation { get; set; }
      /// <summary>
      /// ruft den schalter ab oder legt ihn fest
      /// </summary>
      internal int Switch { get; set; } = 1;
      /// <summary>
      ///establishes or returns the switch2
      /// </summary>
      internal int Switch2 { get; set; }
      /// <summary>
      /// ruft den umschalter 3 ab oder legt ihn fest
      /// </summary>
      internal int Switch3 { get; set; }
      /// <summary>
      ///ruft die warmwasser-steckdose ab oder setzt sie fest
      /// </summary>
      internal int SocketWW { get; set; }
      /// <summary>
      ///ruft die höhe der steckdosen ab oder legt sie fest
      /// </summary>
      internal double HeightSockets { get; set; } = DefaultSocketHeight;
      /// <summary>
      ///Ruft die Distanz vom Wandende ab oder legt sie fest
      /// </summary>
      internal double DistanceSocketsEdge { get; set; } = DefaultSocketEdgeDistance;
      /// <summary>
      /// ruft die höhe der schalter ab oder legt sie fest
      /// </summary>
      internal double HeightSwitches { get; set; } = DefaultSwitchHeight;
      /// <summary>
      /// ruft die distanz der schalter von der türwand ab oder legt sie fest
      /// </summary>
      internal double DistanceSwitchesDoor { get; set; } = DefaultSwitchDoorDistance;
      /// <summary>
      ///ruft die höhe der wandleuchte ab oder legt sie fest
      /// </summary>
      internal double HeightLampWall { get; set; } = DefaultLampWallHeight;
      /// <summary>
      /// ruft die linienfarbe ab oder setzt sie fest
      /// </summary>
      internal Color LineColor { get; set; } = PowerPlanProperties.DefaultColor;
      /// <summary>
      /// ruft die Größe der Symbole ab oder setzt sie fest
      /// </summary>
      internal Vector2 SymbolSize { get; set; } = new Vector2(0.3, 0.3);

      /// <summary>
      /// ruft den raum-schlüssel ab oder legt ihn fest
      /// </summary>
      internal string RoomKey { get => roomKey; set => roomKey = value; }
      /// <summary>
      /// ruft den zweiten raum-schlüssel ab oder legt ihn fest
      /// </summary>
      internal string RoomKey2 { get => roomKey2; set => roomKey2 = value; }
      /// <summary>
      /// LoadFromConfig and SaveToConfig leave this string alone, but it is serialized, copied,
      /// compared by value in Equals and folded into GetHashCode, where a null value resets the
      /// hash.
      /// </summary>
      internal string PowerEquipmentType { get; set; }

      /// <summary>
      /// Die PowerSymbolProperties-Eigenschaft ruft die <see cref="Torvolio.PlugIns.PowerPlan.PowerSymbolProperties"/> Eigenschaft ab und legt sie fest.
      /// </summary>
      /// <value>The properties.</value>
      public PowerSymbolProperties PowerSymbolProps
      {
         // May hold null; CopyAllValuesTo handles a null on either side by replacing the
         // destination's reference instead of copying into it.
         get { return powerSymbolProps; }
         set { powerSymbolProps = value; }
      }

      /// <summary>
      /// constructor
      /// </summary>
      public RoomPowerEquipment(string roomName, string roomKey, string roomKey2)
      {
         // Only the name and both keys are set. Every count and distance keeps its initializer:
         // for example, Socket2 starts at 2 and HeightSwitches at 1.05. InstallationPoints starts
         // empty.
         RoomName = roomName;
         RoomKey = roomKey;
         RoomKey2 = roomKey2;
      }

      /// <summary>
      /// Initializes a new instance.
      /// </summary>
      /// <param name="info">Info.</param>
      /// <param name="context">Context.</param>
      public RoomPowerEquipment(SerializationInfo info, StreamingContext context)
      {
         // Walks the entries that are actually present instead of asking for each name. A stream
         // that lacks an entry leaves that member at its initializer value (Lamp stays 1, for
         // instance) instead of throwing, and entries with unknown names fall through the switch
         // without effect.
         SerializationInfoEnumerator enumerator = info.GetEnumerator();
         while (enumerator.MoveNext())
         {
            // Read all values from serialization info.
            switch (enumerator.Name)
            {
               // Each case reads the value under the name it was found under. These names are the
               // keys GetObjectData writes, so renaming one needs the same change in both places.
               case "CommonDevice":
                  CommonDevice = info.GetInt32("CommonDevice");
                  break;
               case "Lamp":
                  Lamp = info.GetInt32("Lamp");
                  break;
               case "LampWall":
                  LampWall = info.GetInt32("LampWall");
                  break;
               case "LUK":
                  LUK = info.GetInt32("LUK");
                  break;
               case "SocketsluK":
                  SocketsluK = info.GetInt32("SocketsluK");
                  break;
               case "RuK":
                  RuK = info.GetInt32("RuK");
                  break;
               case "SocketsRuK":
                  SocketsRuK = info.GetInt32("SocketsRuK");
                  break;
               case "Freezer":
                  Freezer = info.GetInt32("Freezer");
                  break;
               case "SocketCookingHood":
                  SocketCookingHood = info.GetInt32("SocketCookingHood");
                  break;
               case "SocketFan":
                  SocketFan = info.GetInt32("SocketFan");
                  break;
               case "Dim":
                  Dim = info.GetInt32("Dim");
                  break;
               case "DimState":
                  DimState = info.GetInt32("DimState");
                  break;
               case "Scenes":
                  Scenes = info.GetInt32("Scenes");
                  break;
               case "MotionDetectors":
                  MotionDetectors = info.GetInt32("MotionDetectors");
                  break;
               case "Presence":
                  Presence = info.GetInt32("Presence");
                  break;
               case "Lock":
                  Lock = info.GetInt32("Lock");
                  break;
               case "SwitchableHeatingDevice":
                  SwitchableHeatingDevice = info.GetInt32("SwitchableHeatingDevice");
                  break;
               case "SwitchableWarmWater":
                  SwitchableWarmWater = info.GetInt32("SwitchableWarmWater");
                  break;
               case "SwitchableWashingMachine":
                  SwitchableWashingMachine = info.GetInt32("SwitchableWashingMachine");
                  break;
               case "SwitchableDishWasher":
                  SwitchableDishWasher = info.GetInt32("SwitchableDishWasher");
                  break;
               case "SwitchableDryer":
                  SwitchableDryer = info.GetInt32("SwitchableDryer");
                  break;
               case "SwitchableFreezer":
                  SwitchableFreezer = info.GetInt32("SwitchableFreezer");
                  break;
               case "SunProtectionMovement":
                  SunProtectionMovement = info.GetInt32("SunProtectionMovement");
                  break;
               case "SunProtectionSetPos":
                  SunProtectionSetPos = info.GetInt32("SunProtectionSetPos");
                  break;
               case "SunProtectionPos":
                  SunProtectionPos = info.GetInt32("SunProtectionPos");
                  break;
               case "SunProtectionLock":
                  SunProtectionLock = info.GetInt32("SunProtectionLock");
                  break;
               case "SunProtectionScene":
                  SunProtectionScene = info.GetInt32("SunProtectionScene");
                  break;
               case "TemperatureControl":
                  TemperatureControl = info.GetInt32("TemperatureControl");
                  break;
               case "ValveControl":
                  ValveControl = info.GetInt32("ValveControl");
                  break;
               case "CO2Sensor":
                  CO2Sensor = info.GetInt32("CO2Sensor");
                  break;
               case "ClimateWindowSensor":
                  ClimateWindowSensor = info.GetInt32("ClimateWindowSensor");
                  break;
               case "FireAlarm":
                  FireAlarm = info.GetInt32("FireAlarm");
                  break;
               case "SecurityPresenceTest":
                  SecurityPresenceTest = info.GetInt32("SecurityPresenceTest");
                  break;
               case "SecurityPresence":
                  SecurityPresence = info.GetInt32("SecurityPresence");
                  break;
               case "SecurityMotion":
                  SecurityMotion = info.GetInt32("SecurityMotion");
                  break;
               case "SecurityWindowSensor":
                  SecurityWindowSensor = info.GetInt32("SecurityWindowSensor");
                  break;
               case "Socket4":
                  Socket4 = info.GetInt32("Socket4");
                  break;
               case "Socket3":
                  Socket3 = info.GetInt32("Socket3");
                  break;
               case "Socket2":
                  Socket2 = info.GetInt32("Socket2");
                  break;
               case "Socket1":
                  Socket1 = info.GetInt32("Socket1");
                  break;
               case "ClimatePresence":
                  ClimatePresence = info.GetInt32("ClimatePresence");
                  break;
               case "HeightSockets":
                  // Heights and distances come back as doubles. If an entry is absent, the member
                  // keeps its default; for example, HeightSockets stays 0.3.
                  HeightSockets = info.GetDouble("HeightSockets");
                  break;
               case "DistanceSocketsEdge":
                  DistanceSocketsEdge = info.GetDouble("DistanceSocketsEdge");
                  break;
               case "HeightSwitches":
                  HeightSwitches = info.GetDouble("HeightSwitches");
                  break;
               case "DistanceSwitchesDoor":
                  DistanceSwitchesDoor = info.GetDouble("DistanceSwitchesDoor");
                  break;
               case "SocketIroningStation":
                  SocketIroningStation = info.GetInt32("SocketIroningStation");
                  break;
               case "Dishwasher":
                  Dishwasher = info.GetInt32("Dishwasher");
                  break;
               case "FridgeFreezer":
                  FridgeFreezer = info.GetInt32("FridgeFreezer");
                  break;
               case "CoolingDevice":
                  CoolingDevice = info.GetInt32("CoolingDevice");
                  break;
               case "Microwave":
                  Microwave = info.GetInt32("Microwave");
                  break;
               case "ElectricCooker":
                  ElectricCooker = info.GetInt32("ElectricCooker");
                  break;
               case "WashingMachine":
                  WashingMachine = info.GetInt32("WashingMachine");
                  break;
               case "ClothesDryer":
                  ClothesDryer = info.GetInt32("ClothesDryer");
                  break;
               case "Oven":
                  Oven = info.GetInt32("Oven");
                  break;
               case "Switch":
                  Switch = info.GetInt32("Switch");
                  break;
               case "Switch2":
                  Switch2 = info.GetInt32("Switch2");
                  break;
               case "Switch3":
                  Switch3 = info.GetInt32("Switch3");
                  break;
               case "SocketWW":
                  SocketWW = info.GetInt32("SocketWW");
                  break;
               case "PowerEquipmentType":
                  PowerEquipmentType = info.GetString("PowerEquipmentType");
                  break;
               case "RoomGuid":
                  // RoomGuid has a private setter. In this class it changes only here, in
                  // CopyAllValuesTo and in CreatePowerSymbols.
                  RoomGuid = (System.Guid)info.GetValue("RoomGuid", typeof(System.Guid));
                  break;
               case "SymbolSize":
                  // Vector2 and Color are stored as objects, so they are fetched with GetValue and
                  // the expected type, then cast back.
                  SymbolSize = (Vector2)info.GetValue("SymbolSize", typeof(Vector2));
                  break;
               case "LineColor":
                  LineColor = (Color)info.GetValue("LineColor", typeof(Color));
                  break;
               case "HeightLampWall":
                  HeightLampWall = info.GetDouble("HeightLampWall");
                  break;
               // The two keys are stored under their lower-case field names, while the room name
               // uses the property name; the writer in GetObjectData uses the same spellings.
               case "roomKey":
                  roomKey = info.GetString("roomKey");
                  break;
               case "RoomName":
                  RoomName = info.GetString("RoomName");
                  break;
               case "roomKey2":
                  roomKey2 = info.GetString("roomKey2");
                  break;
            }
         }
      }

      /// <summary>
      /// constructor
      /// </summary>
      public RoomPowerEquipment(RoomPowerEquipment source)
      {
         // Starts from the field initializers, then overwrites them with source's values. Because
         // this instance has no symbol properties yet, CopyAllValuesTo gives it a new
         // PowerSymbolProperties built from source's, or null. A null source throws
         // NullReferenceException.
         source.CopyValuesTo(this);
      }

      /// <summary>
      /// constructor
      /// </summary>
      public RoomPowerEquipment()
      {
         // Takes the name and both keys from the first room of the first entry in
         // PowerPlan.equipmentTypes. The null-conditional operators yield null for all three when
         // that entry or its first room is null; the counts keep their initializers either way.
         RoomName = PowerPlan.equipmentTypes[0]?.Rooms[0]?.RoomName;
         RoomKey = PowerPlan.equipmentTypes[0]?.Rooms[0]?.RoomKey;
         RoomKey2 = PowerPlan.equipmentTypes[0]?.Rooms[0]?.RoomKey2;
      }

      #region Methods

      /// <summary>
      /// Copies every persisted setting onto destination. SocketPhone and
      /// InstallationPoints are not copied, so the destination keeps its own values for them.
      /// </summary>
      private void CopyAllValuesTo(RoomPowerEquipment destination)
      {
         // Copies the counts one by one. A new count property has to be added here, in
         // GetObjectData, in the serialization constructor and in Equals and GetHashCode to keep
         // all of them in step.
         destination.CommonDevice = CommonDevice;
         destination.Lamp = Lamp;
         destination.LampWall = LampWall;
         destination.LUK = LUK;
         destination.SocketsluK = SocketsluK;
         destination.RuK = RuK;
         destination.SocketsRuK = SocketsRuK;
         destination.Freezer = Freezer;
         destination.SocketCookingHood = SocketCookingHood;
         destination.SocketFan = SocketFan;
         destination.Dim = Dim;
         destination.DimState = DimState;
         destination.Scenes = Scenes;
         destination.MotionDetectors = MotionDetectors;
         destination.Presence = Presence;
         destination.Lock = Lock;
         destination.SwitchableHeatingDevice = SwitchableHeatingDevice;
         destination.SwitchableWarmWater = SwitchableWarmWater;
         destination.SwitchableWashingMachine = SwitchableWashingMachine;
         destination.SwitchableDishWasher = SwitchableDishWasher;
         destination.SwitchableDryer = SwitchableDryer;
         destination.SwitchableFreezer = SwitchableFreezer;
         destination.SunProtectionMovement = SunProtectionMovement;
         destination.SunProtectionSetPos = SunProtectionSetPos;
         destination.SunProtectionPos = SunProtectionPos;
         destination.SunProtectionLock = SunProtectionLock;
         destination.SunProtectionScene = SunProtectionScene;
         destination.TemperatureControl = TemperatureControl;
         destination.ValveControl = ValveControl;
         destination.CO2Sensor = CO2Sensor;
         destination.ClimateWindowSensor = ClimateWindowSensor;
         destination.FireAlarm = FireAlarm;
         destination.SecurityPresenceTest = SecurityPresenceTest;
         destination.SecurityPresence = SecurityPresence;
         destination.SecurityMotion = SecurityMotion;
         destination.SecurityWindowSensor = SecurityWindowSensor;
         destination.Socket4 = Socket4;
         destination.Socket3 = Socket3;
         destination.Socket2 = Socket2;
         destination.Socket1 = Socket1;
         destination.ClimatePresence = ClimatePresence;
         // The doubles are copied exactly, although Equals looks at only three of them and only to
         // within 1E-05.
         destination.HeightSockets = HeightSockets;
         destination.DistanceSocketsEdge = DistanceSocketsEdge;
         destination.HeightSwitches = HeightSwitches;
         destination.DistanceSwitchesDoor = DistanceSwitchesDoor;
         destination.SocketIroningStation = SocketIroningStation;
         destination.Dishwasher = Dishwasher;
         destination.FridgeFreezer = FridgeFreezer;
         destination.CoolingDevice = CoolingDevice;
         destination.Microwave = Microwave;
         destination.WashingMachine = WashingMachine;
         destination.ClothesDryer = ClothesDryer;
         destination.ElectricCooker = ElectricCooker;
         destination.Oven = Oven;
         destination.Switch = Switch;
         destination.Switch2 = Switch2;
         destination.Switch3 = Switch3;
         destination.SocketWW = SocketWW;
         destination.PowerEquipmentType = PowerEquipmentType;
         // RoomGuid is copied too, so a copy refers to the same room until CreatePowerSymbols is
         // called with a different room.
         destination.RoomGuid = RoomGuid;
         destination.LineColor = LineColor;
         destination.SymbolSize = SymbolSize;
         destination.HeightLampWall = HeightLampWall;

         // When both sides hold properties, the destination's object is kept and CopyValuesFrom is
         // called on it, cast to CyDialogData, with the source properties, so holders of that
         // reference see the result. Otherwise the destination's reference is replaced by a new
         // object built from the source's, or by null.
         if (destination.powerSymbolProps == null || powerSymbolProps == null)
         {
            // equipment read from the power plan file has no symbol properties yet (the wizard gives them)
            destination.powerSymbolProps = powerSymbolProps != null ? new PowerSymbolProperties(powerSymbolProps) : null;
         }
         else
         {
            ((CyDialogData)destination.powerSymbolProps).CopyValuesFrom(powerSymbolProps);
         }

         // Name and keys are copied last, so a copy made through the source-taking constructor
         // starts with the same room identity.
         destination.roomKey = roomKey;
         destination.RoomName = RoomName;
         destination.roomKey2 = roomKey2;
      }

      /// <summary>
      /// Copies all values from this instance to the specified destination instance.
      /// </summary>
      /// <param name="destination">The destination instances which values are to be overwritten.</param>
      public void CopyValuesTo(RoomPowerEquipment destination)
      {
         // Both CopyValuesFrom and the copying constructor end up here, so all three copy paths
         // share one list of copied members and one set of exclusions.
         CopyAllValuesTo(destination);
      }
      /// <summary>
      /// Copies the values from source instance to this instance.
      /// </summary>
      /// <param name="source">The source instances whose values are to be copied.</param>
      public void CopyValuesFrom(RoomPowerEquipment source)
      {
         // The call is reversed: source writes into this instance. The same exclusions apply, and
         // a null source throws.
         source.CopyValuesTo(this);
      }

      /// <summary>
      /// Gets the object data.
      /// </summary>
      /// <param name="info">Info.</param>
      /// <param name="context">Context.</param>
      public void GetObjectData(SerializationInfo info, StreamingContext context)
      {
         // Write properties to info serialization.
         info.AddValue("CommonDevice", CommonDevice);
         // Writes one entry per persisted member under the names the serialization constructor
         // switches on. The order of AddValue calls does not affect reading, because the reader
         // matches entries by name.
         info.AddValue("Lamp", Lamp);
         info.AddValue("LampWall", LampWall);
         info.AddValue("LUK", LUK);
         info.AddValue("SocketsluK", SocketsluK);
         info.AddValue("RuK", RuK);
         info.AddValue("SocketsRuK", SocketsRuK);
         info.AddValue("Freezer", Freezer);
         info.AddValue("SocketCookingHood", SocketCookingHood);
         info.AddValue("SocketFan", SocketFan);
         info.AddValue("Dim", Dim);
         info.AddValue("DimState", DimState);
         info.AddValue("Scenes", Scenes);
         info.AddValue("MotionDetectors", MotionDetectors);
         info.AddValue("Presence", Presence);
         info.AddValue("Lock", Lock);
         info.AddValue("SwitchableHeatingDevice", SwitchableHeatingDevice);
         info.AddValue("SwitchableWarmWater", SwitchableWarmWater);
         info.AddValue("SwitchableWashingMachine", SwitchableWashingMachine);
         info.AddValue("SwitchableDishWasher", SwitchableDishWasher);
         info.AddValue("SwitchableDryer", SwitchableDryer);
         info.AddValue("SwitchableFreezer", SwitchableFreezer);
         info.AddValue("SunProtectionMovement", SunProtectionMovement);
         info.AddValue("SunProtectionSetPos", SunProtectionSetPos);
         info.AddValue("SunProtectionPos", SunProtectionPos);
         info.AddValue("SunProtectionLock", SunProtectionLock);
         info.AddValue("SunProtectionScene", SunProtectionScene);
         info.AddValue("TemperatureControl", TemperatureControl);
         info.AddValue("ValveControl", ValveControl);
         info.AddValue("CO2Sensor", CO2Sensor);
         info.AddValue("ClimateWindowSensor", ClimateWindowSensor);
         info.AddValue("FireAlarm", FireAlarm);
         info.AddValue("SecurityPresenceTest", SecurityPresenceTest);
         info.AddValue("SecurityPresence", SecurityPresence);
         info.AddValue("SecurityMotion", SecurityMotion);
         info.AddValue("SecurityWindowSensor", SecurityWindowSensor);
         info.AddValue("ClimatePresence", ClimatePresence);
         info.AddValue("Socket1", Socket1);
         info.AddValue("Socket2", Socket2);
         info.AddValue("Socket3", Socket3);
         info.AddValue("Socket4", Socket4);
         info.AddValue("HeightSockets", HeightSockets);
         info.AddValue("DistanceSocketsEdge", DistanceSocketsEdge);
         info.AddValue("HeightSwitches", HeightSwitches);
         info.AddValue("DistanceSwitchesDoor", DistanceSwitchesDoor);
         info.AddValue("SocketIroningStation", SocketIroningStation);
         info.AddValue("Dishwasher", Dishwasher);
         info.AddValue("FridgeFreezer", FridgeFreezer);
         info.AddValue("CoolingDevice", CoolingDevice);
         info.AddValue("Microwave", Microwave);
         info.AddValue("WashingMachine", WashingMachine);
         info.AddValue("ClothesDryer", ClothesDryer);
         info.AddValue("ElectricCooker", ElectricCooker);
         info.AddValue("Oven", Oven);
         info.AddValue("Switch", Switch);
         info.AddValue("Switch2", Switch2);
         info.AddValue("Switch3", Switch3);
         info.AddValue("SocketWW", SocketWW);
         // The whole list object is added. The serialization constructor has no case for this
         // name, so an instance read back starts with an empty InstallationPoints list.
         // SocketPhone and powerSymbolProps are not written at all.
         info.AddValue("InstallationPoints", InstallationPoints);
         info.AddValue("PowerEquipmentType", PowerEquipmentType);
         info.AddValue("RoomGuid", RoomGuid);
         info.AddValue("LineColor", LineColor);
         info.AddValue("SymbolSize", SymbolSize);
         info.AddValue("HeightLampWall", HeightLampWall);
         // The keys are written from the fields, null included, and the reader assigns the fields
         // directly as well.
         info.AddValue("roomKey", roomKey);
         info.AddValue("RoomName", RoomName);
         info.AddValue("roomKey2", roomKey2);
      }

      /// <summary>
      /// Reads each count from the subcategory named by its key inside selectedOrDefaultCat, taking
      /// the option named by generalRoomType. A missing subcategory, a missing option or an option
      /// that is not a value list yields 0, so every count listed here is overwritten.
      /// CommonDevice, Socket4, SocketWW, SocketPhone and all heights and distances are not read
      /// and keep their values.
      /// </summary>
      internal void LoadFromConfig(CyConfigCategory selectedOrDefaultCat, string generalRoomType)
      {
         // Socket1 uses the key Sockets with no digit, while Socket2 and Socket3 use Sockets2 and
         // Sockets3; SaveToConfig writes the same keys.
         Socket1 = ReadItemCount(selectedOrDefaultCat, "Sockets", generalRoomType);
         Socket2 = ReadItemCount(selectedOrDefaultCat, "Sockets2", generalRoomType);
         Socket3 = ReadItemCount(selectedOrDefaultCat, "Sockets3", generalRoomType);
         Switch = ReadItemCount(selectedOrDefaultCat, "Switch", generalRoomType);
         Switch2 = ReadItemCount(selectedOrDefaultCat, "Switch2", generalRoomType);
         Switch3 = ReadItemCount(selectedOrDefaultCat, "Switch3", generalRoomType);
         Lamp = ReadItemCount(selectedOrDefaultCat, "Lamp", generalRoomType);
         LampWall = ReadItemCount(selectedOrDefaultCat, "LampWall", generalRoomType);
         // The configuration key is LUK in capitals, unlike the item name luK that
         // CreatePowerSymbols uses for the same count.
         LUK = ReadItemCount(selectedOrDefaultCat, "LUK", generalRoomType);
         SocketsluK = ReadItemCount(selectedOrDefaultCat, "SocketsluK", generalRoomType);
         RuK = ReadItemCount(selectedOrDefaultCat, "RuK", generalRoomType);
         SocketsRuK = ReadItemCount(selectedOrDefaultCat, "SocketsRuK", generalRoomType);
         Freezer = ReadItemCount(selectedOrDefaultCat, "Freezer", generalRoomType);
         SocketCookingHood = ReadItemCount(selectedOrDefaultCat, "SocketCookingHood", generalRoomType);
         SocketFan = ReadItemCount(selectedOrDefaultCat, "SocketFan", generalRoomType);
         Dim = ReadItemCount(selectedOrDefaultCat, "Dim", generalRoomType);
         DimState = ReadItemCount(selectedOrDefaultCat, "DimState", generalRoomType);
         Scenes = ReadItemCount(selectedOrDefaultCat, "Scenes", generalRoomType);
         MotionDetectors = ReadItemCount(selectedOrDefaultCat, "MotionDetectors", generalRoomType);
         Presence = ReadItemCount(selectedOrDefaultCat, "Presence", generalRoomType);
         Lock = ReadItemCount(selectedOrDefaultCat, "Lock", generalRoomType);
         SwitchableHeatingDevice = ReadItemCount(selectedOrDefaultCat, "SwitchableHeatingDevice", generalRoomType);
         SwitchableWarmWater = ReadItemCount(selectedOrDefaultCat, "SwitchableWarmWater", generalRoomType);
         SwitchableWashingMachine = ReadItemCount(selectedOrDefaultCat, "SwitchableWashingMachine", generalRoomType);
         SwitchableDishWasher = ReadItemCount(selectedOrDefaultCat, "SwitchableDishWasher", generalRoomType);
         SwitchableDryer = ReadItemCount(selectedOrDefaultCat, "SwitchableDryer", generalRoomType);
         SwitchableFreezer = ReadItemCount(selectedOrDefaultCat, "SwitchableFreezer", generalRoomType);
         SunProtectionMovement = ReadItemCount(selectedOrDefaultCat, "SunProtectionMovement", generalRoomType);
         SunProtectionSetPos = ReadItemCount(selectedOrDefaultCat, "SunProtectionSetPos", generalRoomType);
         SunProtectionPos = ReadItemCount(selectedOrDefaultCat, "SunProtectionPos", generalRoomType);
         SunProtectionLock = ReadItemCount(selectedOrDefaultCat, "SunProtectionLock", generalRoomType);
         SunProtectionScene = ReadItemCount(selectedOrDefaultCat, "SunProtectionScene", generalRoomType);
         TemperatureControl = ReadItemCount(selectedOrDefaultCat, "TemperatureControl", generalRoomType);
         ValveControl = ReadItemCount(selectedOrDefaultCat, "ValveControl", generalRoomType);
         CO2Sensor = ReadItemCount(selectedOrDefaultCat, "CO2Sensor", generalRoomType);
         ClimateWindowSensor = ReadItemCount(selectedOrDefaultCat, "ClimateWindowSensor", generalRoomType);
         ClimatePresence = ReadItemCount(selectedOrDefaultCat, "ClimatePresence", generalRoomType);
         FireAlarm = ReadItemCount(selectedOrDefaultCat, "FireAlarm", generalRoomType);
         SecurityPresenceTest = ReadItemCount(selectedOrDefaultCat, "SecurityPresenceTest", generalRoomType);
         SecurityPresence = ReadItemCount(selectedOrDefaultCat, "SecurityPresence", generalRoomType);
         SecurityMotion = ReadItemCount(selectedOrDefaultCat, "SecurityMotion", generalRoomType);
         SecurityWindowSensor = ReadItemCount(selectedOrDefaultCat, "SecurityWindowSensor", generalRoomType);
         SocketIroningStation = ReadItemCount(selectedOrDefaultCat, "SocketIroningStation", generalRoomType);
         Dishwasher = ReadItemCount(selectedOrDefaultCat, "Dishwasher", generalRoomType);
         FridgeFreezer = ReadItemCount(selectedOrDefaultCat, "FridgeFreezer", generalRoomType);
         CoolingDevice = ReadItemCount(selectedOrDefaultCat, "CoolingDevice", generalRoomType);
         Microwave = ReadItemCount(selectedOrDefaultCat, "Microwave", generalRoomType);
         WashingMachine = ReadItemCount(selectedOrDefaultCat, "WashingMachine", generalRoomType);
         ClothesDryer = ReadItemCount(selectedOrDefaultCat, "ClothesDryer", generalRoomType);
         Oven = ReadItemCount(selectedOrDefaultCat, "Oven", generalRoomType);
         ElectricCooker = ReadItemCount(selectedOrDefaultCat, "ElectricCooker", generalRoomType);
      }

      /// <summary>
      /// Stores the room name in the option Name and each count in the option UserType of the
      /// subcategory named by its key, using the two-argument indexers. LoadFromConfig reads a
      /// count from the option named by its room type argument, so a saved value comes back through
      /// it when that argument is UserType.
      /// </summary>
      internal void SaveToConfig(CyConfigCategory roomConfig, string selectedRoomType)
      {
         // Each count that LoadFromConfig reads is written under the same key. Socket4 has no key.
         roomConfig.Options["Name", true].Value = RoomName;

         // Writes follow the same order as the reads in LoadFromConfig, so a key missing on one
         // side is easy to spot when adding a count.
         WriteItemCount(roomConfig, "Sockets", Socket1);
         WriteItemCount(roomConfig, "Sockets2", Socket2);
         WriteItemCount(roomConfig, "Sockets3", Socket3);
         WriteItemCount(roomConfig, "Switch", Switch);
         WriteItemCount(roomConfig, "Switch2", Switch2);
         WriteItemCount(roomConfig, "Switch3", Switch3);
         WriteItemCount(roomConfig, "Lamp", Lamp);
         WriteItemCount(roomConfig, "LampWall", LampWall);
         WriteItemCount(roomConfig, "LUK", LUK);
         WriteItemCount(roomConfig, "SocketsluK", SocketsluK);
         WriteItemCount(roomConfig, "RuK", RuK);
         WriteItemCount(roomConfig, "SocketsRuK", SocketsRuK);
         WriteItemCount(roomConfig, "Freezer", Freezer);
         WriteItemCount(roomConfig, "SocketCookingHood", SocketCookingHood);
         WriteItemCount(roomConfig, "SocketFan", SocketFan);
         WriteItemCount(roomConfig, "Dim", Dim);
         WriteItemCount(roomConfig, "DimState", DimState);
         WriteItemCount(roomConfig, "Scenes", Scenes);
         WriteItemCount(roomConfig, "MotionDetectors", MotionDetectors);
         WriteItemCount(roomConfig, "Presence", Presence);
         WriteItemCount(roomConfig, "Lock", Lock);
         WriteItemCount(roomConfig, "SwitchableHeatingDevice", SwitchableHeatingDevice);
         WriteItemCount(roomConfig, "SwitchableWarmWater", SwitchableWarmWater);
         WriteItemCount(roomConfig, "SwitchableWashingMachine", SwitchableWashingMachine);
         WriteItemCount(roomConfig, "SwitchableDishWasher", SwitchableDishWasher);
         WriteItemCount(roomConfig, "SwitchableDryer", SwitchableDryer);
         WriteItemCount(roomConfig, "SwitchableFreezer", SwitchableFreezer);
         WriteItemCount(roomConfig, "SunProtectionMovement", SunProtectionMovement);
         WriteItemCount(roomConfig, "SunProtectionSetPos", SunProtectionSetPos);
         WriteItemCount(roomConfig, "SunProtectionPos", SunProtectionPos);
         WriteItemCount(roomConfig, "SunProtectionLock", SunProtectionLock);
         WriteItemCount(roomConfig, "SunProtectionScene", SunProtectionScene);
         WriteItemCount(roomConfig, "TemperatureControl", TemperatureControl);
         WriteItemCount(roomConfig, "ValveControl", ValveControl);
         WriteItemCount(roomConfig, "CO2Sensor", CO2Sensor);
         WriteItemCount(roomConfig, "ClimateWindowSensor", ClimateWindowSensor);
         WriteItemCount(roomConfig, "ClimatePresence", ClimatePresence);
         WriteItemCount(roomConfig, "FireAlarm", FireAlarm);
         WriteItemCount(roomConfig, "SecurityPresenceTest", SecurityPresenceTest);
         WriteItemCount(roomConfig, "SecurityPresence", SecurityPresence);
         WriteItemCount(roomConfig, "SecurityMotion", SecurityMotion);
         WriteItemCount(roomConfig, "SecurityWindowSensor", SecurityWindowSensor);
         WriteItemCount(roomConfig, "SocketIroningStation", SocketIroningStation);
         WriteItemCount(roomConfig, "Dishwasher", Dishwasher);
         WriteItemCount(roomConfig, "FridgeFreezer", FridgeFreezer);
         WriteItemCount(roomConfig, "CoolingDevice", CoolingDevice);
         WriteItemCount(roomConfig, "Microwave", Microwave);
         WriteItemCount(roomConfig, "WashingMachine", WashingMachine);
         WriteItemCount(roomConfig, "ClothesDryer", ClothesDryer);
         WriteItemCount(roomConfig, "Oven", Oven);
         WriteItemCount(roomConfig, "ElectricCooker", ElectricCooker);
      }

      private void WriteItemCount(CyConfigCategory roomConfig, string key, int value)
      {
         // Both lookups use the indexer form with true as second argument: the category named by
         // the key, then its option named UserType.
         roomConfig.Categories[key, true].Options["UserType", true].Value = value;
      }

      /// <summary>
      /// key1 selects the item subcategory and key2 the option inside it; LoadFromConfig passes the
      /// room type name as key2. Example: key1 Lamp with an option of type ValueList whose Value is
      /// 2 returns 2, and with no Lamp subcategory the result is 0.
      /// </summary>
      private int ReadItemCount(CyConfigCategory selectedOrDefaultCat, string key1, string key2)
      {
         int count = 0;
         // This one-argument lookup is treated as returning null for an absent name, which the
         // next check turns into a count of 0.
         CyConfigCategory config = selectedOrDefaultCat.Categories[key1];
         if (config == null)
         {
            return 0;
         }

         CyConfigOption cyConfigOption = config.Options[key2];
         // Options of any other value type are ignored, and count stays at 0.
         if (cyConfigOption != null && cyConfigOption.ValueType == CyConfigValueType.ValueList)
         {
            count = (int)cyConfigOption.Value;
         }

         return count;
      }

      /// <summary>
      /// Builds a new list in a fixed order: one block per item, with as many clones as that item's
      /// count. Items with a zero count, or whose symbol file is missing or fails to load,
      /// contribute nothing. Dim, the sunshade, climate and security counts, SocketPhone,
      /// SocketsluK and SocketsRuK are not turned into symbols here.
      /// </summary>
      internal List<PowerSymbol> CreatePowerSymbols(BRoom room, Document doc)
      {
         if (room != null)
         {
            // A null room leaves RoomGuid as it was, and the null room is still handed on to each
            // symbol.
            RoomGuid = room.ObjectGuid;
         }

         List<PowerSymbol> list = new List<PowerSymbol>();
         PowerItemPlaceSettings generalPlaceSettings = PowerItemPlaceSettings.SnapOnOther | PowerItemPlaceSettings.SnapOnWall | PowerItemPlaceSettings.OnlyOnWall;
         AddSymbols("Socket1", list, Socket1, room, generalPlaceSettings, doc);
         AddSymbols("Socket2", list, Socket2, room, generalPlaceSettings, doc);
         AddSymbols("Socket3", list, Socket3, room, generalPlaceSettings, doc);
         AddSymbols("Socket4", list, Socket4, room, generalPlaceSettings, doc);
         AddSymbols("SocketIroningStation", list, SocketIroningStation, room, generalPlaceSettings, doc);
         AddSymbols("SocketFan", list, SocketFan, room, generalPlaceSettings, doc);
         AddSymbols("SocketCookingHood", list, SocketCookingHood, room, generalPlaceSettings, doc);
         // CommonDevice and Lamp get SnapNowhere and LampWall gets only OnlyOnWall; every other
         // item gets the combined flags above.
         AddSymbols("CommonDevice", list, CommonDevice, room, PowerItemPlaceSettings.SnapNowhere, doc);
         // The item name luK is one that AddSymbols maps to the Boiler type by name; the count
         // comes from LUK.
         AddSymbols("luK", list, LUK, room, generalPlaceSettings, doc);
         AddSymbols("Oven", list, Oven, room, generalPlaceSettings, doc);
         // AddSymbols maps the item name RuK to the Radiator type by name.
         AddSymbols("RuK", list, RuK, room, generalPlaceSettings, doc);
         AddSymbols("Freezer", list, Freezer, room, generalPlaceSettings, doc);
         AddSymbols("Dishwasher", list, Dishwasher, room, generalPlaceSettings, doc);
         AddSymbols("FridgeFreezer", list, FridgeFreezer, room, generalPlaceSettings, doc);
         AddSymbols("CoolingDevice", list, CoolingDevice, room, generalPlaceSettings, doc);
         AddSymbols("Lamp", list, Lamp, room, PowerItemPlaceSettings.SnapNowhere, doc);
         AddSymbols("LampWall", list, LampWall, room, PowerItemPlaceSettings.OnlyOnWall, doc);
         AddSymbols("Microwave", list, Microwave, room, generalPlaceSettings, doc);
         AddSymbols("Switch", list, Switch, room, generalPlaceSettings, doc);
         AddSymbols("Switch2", list, Switch2, room, generalPlaceSettings, doc);
         AddSymbols("Switch3", list, Switch3, room, generalPlaceSettings, doc);
         AddSymbols("SocketWW", list, SocketWW, room, generalPlaceSettings, doc);
         AddSymbols("ClothesDryer", list, ClothesDryer, room, generalPlaceSettings, doc);
         AddSymbols("WashingMachine", list, WashingMachine, room, generalPlaceSettings, doc);
         AddSymbols("ElectricCooker", list, ElectricCooker, room, generalPlaceSettings, doc);
         return list;
      }

      /// <summary>
      /// Looks up the item by name in PowerPlan.PowerItemList, resolves its symbol file, builds one
      /// PowerSymbol and appends count clones of it to symbols. Any exception inside is swallowed,
      /// including the one that follows when no item has the name and powerItemInfo is null. The
      /// list then keeps whatever had been added before the exception.
      /// </summary>
      internal void AddSymbols(string itemName, List<PowerSymbol> symbols, int count, BRoom room, PowerItemPlaceSettings generalPlaceSettings, Document doc)
      {
         // Zero returns before any file access. A negative count passes this test and does all the
         // loading, but then adds nothing because the loop at the end needs count greater than 0;
         // UpdateSymbolsOfType relies on this when it passes a negative difference.
         if (count == 0)
         {
            return;
         }

         try
         {
            // The name match uses string equality, so it is exact and case-sensitive: luK and LUK
            // are different names.
            PowerItemInfo powerItemInfo = PowerPlan.PowerItemList.Find(delegate (PowerItemInfo pi)
            {
               return pi.Name == itemName;
            });
            // Path.Combine with a single element returns that element, so text is the absolute
            // path of the item's symbol file.
            string text = Path.Combine(new string[1]
            {
               IOManager.IORegistry[CyFileType.SymbolFile].DefaultPaths.GetAbsolutePath(powerItemInfo.File)
            });
            // A missing symbol file skips the item without adding anything.
            if (!File.Exists(text))
            {
               return;
            }

            // Other item names that are not PowerSymbolType members fall back to CommonDevice. "luK" and
            // "RuK" are examples of names that do not match their Boiler and Radiator types by
            // spelling, so they are mapped explicitly.
            PowerSymbolType result;
            if (powerItemInfo.Name == "luK")
            {
               result = PowerSymbolType.Boiler;
            }
            else if (powerItemInfo.Name == "RuK")
            {
               result = PowerSymbolType.Radiator;
            }
            else if (!Enum.TryParse(powerItemInfo.Name, out result))
            {
               result = PowerSymbolType.CommonDevice;
            }

            // A PowerSymbolProperties is created from the room's powerSymbolProps for each item.
            // The item's files, its default height and its placement flags are then set on it by
            // symbol type.
            PowerSymbolProperties powerSymbolProperties = new PowerSymbolProperties(powerSymbolProps);
            powerSymbolProperties.SymbolFile = powerItemInfo.File;
            powerSymbolProperties.Object3D = powerItemInfo.Object3D;
            // This is the SetDefaultPosZ of PowerSymbolProperties, not the private method of the
            // same name in this class; it receives the resolved type and this instance.
            powerSymbolProperties.SetDefaultPosZ(result, this);
            powerSymbolProperties.SetPlaceSettings(result);
            // The 3D object path is resolved even when it will not be used; the guarded block
            // below decides whether it is loaded.
            string absolutePath = IOManager.IORegistry[CyFileType.SceneNode3DFile].DefaultPaths.GetAbsolutePath(powerSymbolProperties.Object3D);
            try
            {
               // The size comes from the world extents of the loaded scene node, but only when the
               // placement flags allow a 3D object and the file exists. A failure while loading is
               // caught, and Object3DSize keeps its previous value.
               if (!powerSymbolProperties.PlaceSettings.HasFlag(PowerItemPlaceSettings.NoObject3D) && File.Exists(absolutePath))
               {
                  powerSymbolProperties.Object3DSize = new Vector3(CyVisu.Public.SceneManager.LoadSceneNode(absolutePath).GetWorldExtends());
               }
            }
            catch
            {
            }

            // The symbol drawing is loaded once per item, and the room and the resolved type are
            // handed to the symbol.
            PowerSymbol powerSymbol = new PowerSymbol(doc, new SymbolLoader().Load(text), text, result, room, powerSymbolProperties, powerItemInfo.Object3D, scaleToProps: true);
            // Every drawing part that has line properties takes the room's LineColor; parts
            // without them keep their own colors.
            foreach (V2DObject v2DObject in powerSymbol.V2DObjects)
            {
               if (v2DObject.LineProps != null)
               {
                  v2DObject.LineProps.LineColor = LineColor;
               }
            }

            powerSymbol.DrawingPriority = 112;
            // Each pass adds one Clone of the prepared symbol, so a count of 3 gives three list
            // entries and leaves count at 0. The prepared symbol itself is not added.
            for (; count > 0; count--)
            {
               symbols.Add((PowerSymbol)powerSymbol.Clone());
            }
         }
         catch
         {
         }
      }

      /// <summary>
      /// Sets FixedPosition.z by symbol type: 0.9 for the cooking hood socket, HeightLampWall for
      /// wall lamps, 1.05 for the three switch types, 2.575 for ceiling lamps and 0.3 for every
      /// other type. These literals equal CookingHoodSocketHeight, DefaultSwitchHeight,
      /// CeilingOutletHeight and DefaultSocketHeight, so a changed HeightSwitches or HeightSockets
      /// has no effect here.
      /// </summary>
      private void SetDefaultPosZ(PowerSymbolType powerSymbolType, PowerSymbolProperties psp)
      {
         switch (powerSymbolType)
         {
            case PowerSymbolType.SocketCookingHood:
               psp.FixedPosition.z = 0.90000000000000002;
               break;
            case PowerSymbolType.LampWall:
               psp.FixedPosition.z = HeightLampWall;
               break;
            case PowerSymbolType.Switch:
               psp.FixedPosition.z = 1.05;
               break;
            case PowerSymbolType.Switch2:
               psp.FixedPosition.z = 1.05;
               break;
            case PowerSymbolType.Switch3:
               psp.FixedPosition.z = 1.05;
               break;
            case PowerSymbolType.Lamp:
               psp.FixedPosition.z = 2.5749999999999997;
               break;
            // Microwave is the only type that leaves z as it was.
            case PowerSymbolType.Microwave:
               break;
            default:
               psp.FixedPosition.z = 0.29999999999999999;
               break;
         }
      }

      /// <summary>
      /// Brings an existing symbol list in line with the current counts, item by item, in the same
      /// order as CreatePowerSymbols, and changes the list in place. Symbols are matched by
      /// PowerSymbolType, so symbols of types not listed here stay untouched.
      /// </summary>
      internal void UpdateSymbols(List<PowerSymbol> symbols, BRoom room, Document doc)
      {
         PowerItemPlaceSettings generalPlaceSettings = PowerItemPlaceSettings.SnapOnOther | PowerItemPlaceSettings.SnapOnWall | PowerItemPlaceSettings.OnlyOnWall;
         // This second flag set goes to Oven, Freezer, Dishwasher, FridgeFreezer, CoolingDevice,
         // LampWall, Microwave, WashingMachine and ElectricCooker. CommonDevice uses the general
         // set here, unlike in CreatePowerSymbols.
         PowerItemPlaceSettings placeObjectsAboveCenterPowerSettings = PowerItemPlaceSettings.SnapOnWall | PowerItemPlaceSettings.NoObject3D;
         UpdateSymbolsOfType("Socket1", symbols, PowerSymbolType.Socket1, Socket1, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("Socket2", symbols, PowerSymbolType.Socket2, Socket2, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("Socket3", symbols, PowerSymbolType.Socket3, Socket3, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("Socket4", symbols, PowerSymbolType.Socket4, Socket4, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("SocketIroningStation", symbols, PowerSymbolType.SocketIroningStation, SocketIroningStation, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("SocketFan", symbols, PowerSymbolType.SocketFan, SocketFan, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("SocketCookingHood", symbols, PowerSymbolType.SocketCookingHood, SocketCookingHood, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("CommonDevice", symbols, PowerSymbolType.CommonDevice, CommonDevice, room, generalPlaceSettings, doc);
         // The item name luK is paired directly with the Boiler type, the same type AddSymbols
         // assigns to luK, so existing boiler symbols are counted against LUK.
         UpdateSymbolsOfType("luK", symbols, PowerSymbolType.Boiler, LUK, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("Oven", symbols, PowerSymbolType.Oven, Oven, room, placeObjectsAboveCenterPowerSettings, doc);
         UpdateSymbolsOfType("RuK", symbols, PowerSymbolType.Radiator, RuK, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("Freezer", symbols, PowerSymbolType.Freezer, Freezer, room, placeObjectsAboveCenterPowerSettings, doc);
         UpdateSymbolsOfType("Dishwasher", symbols, PowerSymbolType.Dishwasher, Dishwasher, room, placeObjectsAboveCenterPowerSettings, doc);
         UpdateSymbolsOfType("FridgeFreezer", symbols, PowerSymbolType.FridgeFreezer, FridgeFreezer, room, placeObjectsAboveCenterPowerSettings, doc);
         UpdateSymbolsOfType("CoolingDevice", symbols, PowerSymbolType.CoolingDevice, CoolingDevice, room, placeObjectsAboveCenterPowerSettings, doc);
         UpdateSymbolsOfType("Lamp", symbols, PowerSymbolType.Lamp, Lamp, room, PowerItemPlaceSettings.SnapNowhere, doc);
         UpdateSymbolsOfType("LampWall", symbols, PowerSymbolType.LampWall, LampWall, room, placeObjectsAboveCenterPowerSettings, doc);
         UpdateSymbolsOfType("Microwave", symbols, PowerSymbolType.Microwave, Microwave, room, placeObjectsAboveCenterPowerSettings, doc);
         UpdateSymbolsOfType("Switch", symbols, PowerSymbolType.Switch, Switch, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("Switch2", symbols, PowerSymbolType.Switch2, Switch2, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("Switch3", symbols, PowerSymbolType.Switch3, Switch3, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("SocketWW", symbols, PowerSymbolType.SocketWW, SocketWW, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("ClothesDryer", symbols, PowerSymbolType.ClothesDryer, ClothesDryer, room, generalPlaceSettings, doc);
         UpdateSymbolsOfType("WashingMachine", symbols, PowerSymbolType.WashingMachine, WashingMachine, room, placeObjectsAboveCenterPowerSettings, doc);
         UpdateSymbolsOfType("ElectricCooker", symbols, PowerSymbolType.ElectricCooker, ElectricCooker, room, placeObjectsAboveCenterPowerSettings, doc);
      }

      /// <summary>
      /// Matches existing symbols only by type and brings their number to count. Example: with 5
      /// existing and a count of 2, the last 3 matches are removed, and AddSymbols is then called
      /// with 2 - 5 = -3, which adds nothing. With 2 existing and a count of 5, nothing is removed
      /// and 3 new symbols are appended to the end of symbols.
      /// </summary>
      private void UpdateSymbolsOfType(string itemName, List<PowerSymbol> symbols, PowerSymbolType symbolType, int count, BRoom room, PowerItemPlaceSettings generalPlaceSettings, Document doc)
      {
         if (count == 0)
         {
            // A count of zero removes every symbol of the type; the item name, room and flags are
            // not consulted.
            symbols.RemoveAll((PowerSymbol c) => c.PowerSymbolType == symbolType);
            return;
         }

         List<PowerSymbol> list = symbols.FindAll((PowerSymbol s) => s.PowerSymbolType == symbolType);
         if (list.Count == 0)
         {
            // With no symbol of this type yet, count new ones are created, just as
            // CreatePowerSymbols would create them.
            AddSymbols(itemName, symbols, count, room, generalPlaceSettings, doc);
            return;
         }

         // The count before trimming is saved because list shrinks in the loop; the number to add
         // is count minus that saved value.
         int count2 = list.Count;
         // The list.Count > 0 guard matters when count is negative: the loop then empties list and
         // stops instead of indexing past its start.
         while (list.Count > count && list.Count > 0)
         {
            // The last match is removed from both lists on each pass so they stay in step; Remove
            // on symbols drops the first element equal to that symbol.
            symbols.Remove(list[list.Count - 1]);
            list.Remove(list[list.Count - 1]);
         }

         AddSymbols(itemName, symbols, count - count2, room, generalPlaceSettings, doc);
      }

      /// <summary>
      /// Fills InstallationPoints for a room with a point at the contour center, socket points near
      /// both ends of each wall segment, and a switch point beside each door on a wall side that
      /// borders the room. It then removes points that lie in a door opening. With
      /// initInstallationPoints false, a list that already has points is kept as is; with true, the
      /// list is rebuilt. An empty list is built regardless of the flag.
      /// </summary>
      internal void CreateInstallationPoints(BRoom room, double ceilingHeight, bool initInstallationPoints)
      {
         // Because of this early return, later changes to heights or distances reach existing
         // points only through a call with initInstallationPoints true.
         if (InstallationPoints.Count > 0 && !initInstallationPoints)
         {
            return;
         }

         if (initInstallationPoints)
         {
            InstallationPoints.Clear();
         }

         Poly2 contour = room.Contour;
         // The room's segments are fetched once and used both for the socket points and to decide
         // which wall side borders the room.
         WallSegmentList wallSegments = room.GetWallSegments();
         // The center point carries the ceiling height, no wall segment and false as its last
         // argument, like the socket points; only switch points pass true.
         InstallationPoints.Add(new PowerZone(new Vector3(contour.GetCenter()), ceilingHeight, null, false));
         for (int i = 0; i < wallSegments.Count; i++)
         {
            WallSegment wallSegment = wallSegments[i];
            // The first candidate lies DistanceSocketsEdge from the segment start and the second
            // the same distance before its end. With the default 0.3, a segment 1.0 long gives
            // positions 0.3 and 0.7 along it. On a segment shorter than 0.3 the candidates fall
            // off the segment, and OnLineSegment rejects them.
            Vector2 startPoint = wallSegment.CreateCollinearPoint(DistanceSocketsEdge);
            // The height is absolute: the story level, plus the story's Props.FloorHeightPreset,
            // plus HeightSockets.
            Vector3 position = new Vector3(startPoint, room.Story.Level + room.Story.Props.FloorHeightPreset + HeightSockets);
            if (startPoint.OnLineSegment(wallSegment.p1, wallSegment.p2))
            {
               InstallationPoints.Add(new PowerZone(position, ceilingHeight, wallSegment, false));
            }

            // On a segment exactly 0.6 long with the default edge distance, both candidates land
            // on the same position 0.3, and both are added.
            Vector2 point = wallSegment.CreateCollinearPoint(wallSegment.Length - DistanceSocketsEdge);
            position = new Vector3(point, room.Story.Level + room.Story.Props.FloorHeightPreset + HeightSockets);
            if (point.OnLineSegment(wallSegment.p1, wallSegment.p2))
            {
               InstallationPoints.Add(new PowerZone(position, ceilingHeight, wallSegment, false));
            }
         }

         // Door handling looks only at walls that are BaseWall and at their children that are
         // BaseDoor; other objects are skipped.
         foreach (IBaseObject wall in room.GetWalls())
         {
            if (!(wall is BaseWall baseWall))
            {
               continue;
            }

            foreach (IAECElement child in baseWall.Children)
            {
               if (!(child is BaseDoor baseDoor))
               {
                  continue;
               }

               bool leftHinge = false;
               // Only the translation of the door's transformation is used, and the later steps
               // work with its 2D part.
               Vector3 doorPosition = baseDoor.Transformation.ExtractTranslate();
               // A line from the door position along its reference normal, as long as the 2D
               // distance from the contour center to the door. If its end lands outside the room
               // contour, leftHinge is set.
               Line3 line = new Line3(doorPosition, baseDoor.RefNormal, room.Contour.GetCenter().GetDistanceTo(new Vector2(doorPosition)));
               bool found = false;
               leftHinge = !room.Contour.IsPointInside(new Vector2(line.p2));
               WallSide wallSide = null;
               // Picks the wall side that borders the room by checking whether any segment of side
               // index 2 belongs to the room's segments, and only then side index 0. If neither
               // matches, wallSide stays null.
               foreach (WallSegment segment in baseWall.WallSides[2].Segments)
               {
                  found = wallSegments.Contains(segment);
                  if (found)
                  {
                     wallSide = baseWall.WallSides[2];
                     break;
                  }
               }

               if (!found)
               {
                  foreach (WallSegment segment2 in baseWall.WallSides[0].Segments)
                  {
                     found = wallSegments.Contains(segment2);
                     if (found)
                     {
                        wallSide = baseWall.WallSides[0];
                        break;
                     }
                  }
               }

               Vector2 ve = new Vector2(doorPosition);
               // With wallSide null, the comparison j < null is false, so the door adds no switch
               // point and removes nothing.
               for (int j = 0; j < wallSide?.Segments.Count; j++)
               {
                  WallSegment wallSegment2 = wallSide.Segments[j];
                  // Projects the door position onto the segment; segments whose span does not
                  // contain the projected point are skipped.
                  Vector2 perpendicularPoint = wallSegment2.PerpendicularPoint(ve);
                  if (!wallSegment2.OnLineSegmentEx(perpendicularPoint))
                  {
                     continue;
                  }

                  Line2 target = new Line2(wallSegment2);
                  // target is cut down to the door opening. Example: a segment 4.0 long, the
                  // projected point at 1.5 from p1 and a door 0.9 wide give offset = 1.5 - 0.45 =
                  // 1.05. The two negative amounts pull the start in by 1.05 and the end in by 4.0
                  // - 1.05 - 0.9 = 2.05, leaving 1.05 to 1.95, the door width centred on the
                  // projected point.
                  double offset = target.p1.GetDistanceTo(perpendicularPoint) - baseDoor.Width / 2.0;
                  target.Extend(0.0 - offset, 0.0 - (target.Length - offset) + baseDoor.Width);
                  // switchLine runs from the segment start to the projected point and is then
                  // lengthened or shortened by half the door width plus DistanceSwitchesDoor. With
                  // the numbers above and the default 0.05, its end lands at 2.0 when lengthened
                  // and at 1.0 when shortened, 0.05 beyond either edge of the opening.
                  Line2 switchLine = new Line2(wallSegment2.p1, perpendicularPoint);
                  if (wallSegment2.GetDirection().IsNegative())
                  {
                     // The test is true when either the door's own LeftHinge flag or the leftHinge
                     // computed above is set. The switch then goes beyond the projected point
                     // toward the segment end; otherwise it goes back toward the segment start.
                     if (baseDoor.OpeningObjectProps.LeftHinge || (!baseDoor.OpeningObjectProps.LeftHinge && leftHinge))
                     {
                        switchLine.Extend(0.0, baseDoor.Width / 2.0 + DistanceSwitchesDoor);
                     }
                     else
                     {
                        switchLine.Extend(0.0, -baseDoor.Width / 2.0 - DistanceSwitchesDoor);
                     }
                  }
                  else if (baseDoor.OpeningObjectProps.LeftHinge || (!baseDoor.OpeningObjectProps.LeftHinge && leftHinge))
                  {
                     switchLine.Extend(0.0, baseDoor.Width / 2.0 + DistanceSwitchesDoor);
                  }
                  else
                  {
                     switchLine.Extend(0.0, -baseDoor.Width / 2.0 - DistanceSwitchesDoor);
                  }

                  // The switch end has to lie on the segment and inside the room contour.
                  // Otherwise this segment adds no switch and also removes no points, because the
                  // continue skips the removal loop below.
                  if (!wallSegment2.OnLineSegmentEx(switchLine.p2) || !room.Contour.IsPointInside(switchLine.p2, true, true))
                  {
                     continue;
                  }

                  // The switch height uses the same absolute base as the socket points, plus
                  // HeightSwitches.
                  Vector3 switchPosition = new Vector3(switchLine.p2)
                  {
                     z = room.Story.Level + room.Story.Props.FloorHeightPreset + HeightSwitches
                  };
                  // The switch point is attached to the first segment of the chosen wall side that
                  // contains it, with true as its last argument. If no segment contains it, no
                  // point is added, but the removal below still runs.
                  for (int k = 0; k < wallSide.Segments.Count; k++)
                  {
                     WallSegment wallSegment3 = wallSide.Segments[k];
                     if (new Vector2(switchPosition).OnLineSegment(wallSegment3.p1, wallSegment3.p2))
                     {
                        InstallationPoints.Add(new PowerZone(switchPosition, ceilingHeight, wallSegment3, true));
                        break;
                     }
                  }

                  // Removes every point whose 2D position lies on the door opening, including
                  // sockets placed from other segments. Decrementing l after a removal keeps the
                  // loop from skipping the element that moves into the freed index. The switch
                  // point just added sits DistanceSwitchesDoor beyond an edge of the opening.
                  for (int l = 0; l < InstallationPoints.Count; l++)
                  {
                     PowerZone installationPoint = InstallationPoints[l];
                     if (target.OnLineSegmentEx(new Vector2(installationPoint.Position)))
                     {
                        InstallationPoints.Remove(InstallationPoints[l--]);
                     }
                  }
               }
            }
         }
      }
      #endregion

      #region Comparison

      /// <summary>
      /// Compares every count except SocketPhone, compares three of the distances to within 1E-05,
      /// and compares PowerEquipmentType by string value. HeightSockets, HeightLampWall, LineColor,
      /// SymbolSize, RoomGuid, the name, both keys, the symbol properties and InstallationPoints
      /// play no part, so two rooms with equal counts compare equal.
      /// </summary>
      public override bool Equals(object other)
      {
         RoomPowerEquipment roomPowerEquipment = other as RoomPowerEquipment;
         // Anything that is not a RoomPowerEquipment, null included, is unequal; a derived type
         // also passes the as cast.
         if (roomPowerEquipment == null)
         {
            return false;
         }

         return roomPowerEquipment.CommonDevice == CommonDevice && roomPowerEquipment.Lamp == Lamp && roomPowerEquipment.LampWall == LampWall && roomPowerEquipment.LUK == LUK && roomPowerEquipment.SocketsluK == SocketsluK && roomPowerEquipment.RuK == RuK && roomPowerEquipment.SocketsRuK == SocketsRuK && roomPowerEquipment.Freezer == Freezer && roomPowerEquipment.SocketCookingHood == SocketCookingHood && roomPowerEquipment.SocketFan == SocketFan && roomPowerEquipment.Dim == Dim && roomPowerEquipment.DimState == DimState && roomPowerEquipment.Scenes == Scenes && roomPowerEquipment.MotionDetectors == MotionDetectors && roomPowerEquipment.Presence == Presence && roomPowerEquipment.Lock == Lock && roomPowerEquipment.SwitchableHeatingDevice == SwitchableHeatingDevice && roomPowerEquipment.SwitchableWarmWater == SwitchableWarmWater && roomPowerEquipment.SwitchableWashingMachine == SwitchableWashingMachine && roomPowerEquipment.SwitchableDishWasher == SwitchableDishWasher && roomPowerEquipment.SwitchableDryer == SwitchableDryer && roomPowerEquipment.SwitchableFreezer == SwitchableFreezer && roomPowerEquipment.SunProtectionMovement == SunProtectionMovement && roomPowerEquipment.SunProtectionSetPos == SunProtectionSetPos && roomPowerEquipment.SunProtectionPos == SunProtectionPos && roomPowerEquipment.SunProtectionLock == SunProtectionLock && roomPowerEquipment.SunProtectionScene == SunProtectionScene && roomPowerEquipment.TemperatureControl == TemperatureControl && roomPowerEquipment.ValveControl == ValveControl && roomPowerEquipment.CO2Sensor == CO2Sensor && roomPowerEquipment.ClimateWindowSensor == ClimateWindowSensor && roomPowerEquipment.FireAlarm == FireAlarm && roomPowerEquipment.SecurityPresenceTest == SecurityPresenceTest && roomPowerEquipment.SecurityPresence == SecurityPresence && roomPowerEquipment.SecurityMotion == SecurityMotion && roomPowerEquipment.SecurityWindowSensor == SecurityWindowSensor && roomPowerEquipment.Socket4 == Socket4 && roomPowerEquipment.Socket3 == Socket3 && roomPowerEquipment.Socket2 == Socket2 && roomPowerEquipment.Socket1 == Socket1 && roomPowerEquipment.ClimatePresence == ClimatePresence && Math.Abs(roomPowerEquipment.DistanceSocketsEdge - DistanceSocketsEdge) < 1E-05 && Math.Abs(roomPowerEquipment.HeightSwitches - HeightSwitches) < 1E-05 && Math.Abs(roomPowerEquipment.DistanceSwitchesDoor - DistanceSwitchesDoor) < 1E-05 && roomPowerEquipment.SocketIroningStation == SocketIroningStation && roomPowerEquipment.Dishwasher == Dishwasher && roomPowerEquipment.FridgeFreezer == FridgeFreezer && roomPowerEquipment.CoolingDevice == CoolingDevice && roomPowerEquipment.Microwave == Microwave && roomPowerEquipment.WashingMachine == WashingMachine && roomPowerEquipment.ClothesDryer == ClothesDryer && roomPowerEquipment.ElectricCooker == ElectricCooker && roomPowerEquipment.Oven == Oven && roomPowerEquipment.Switch == Switch && roomPowerEquipment.Switch2 == Switch2 && roomPowerEquipment.Switch3 == Switch3 && roomPowerEquipment.SocketWW == SocketWW && roomPowerEquipment.PowerEquipmentType == PowerEquipmentType;
      }

      /// <summary>
      /// This hashes only the counts and the type string that Equals compares. The distances are
      /// left out because Equals compares them with a tolerance.
      /// </summary>
      public override int GetHashCode()
      {
         // Starts from 17 * 23 = 391, then each step multiplies by 23 and adds the next member's
         // hash, two members per line; an int's hash is its own value. With CommonDevice 0 and
         // Lamp 1, this line gives (391 + 0) * 23 + 1 = 8994.
         int hash = (unchecked(17 * 23) + CommonDevice.GetHashCode()) * 23 + Lamp.GetHashCode();
         hash = (hash * 23 + LampWall.GetHashCode()) * 23 + LUK.GetHashCode();
         hash = (hash * 23 + SocketsluK.GetHashCode()) * 23 + RuK.GetHashCode();
         hash = (hash * 23 + SocketsRuK.GetHashCode()) * 23 + Freezer.GetHashCode();
         hash = (hash * 23 + SocketCookingHood.GetHashCode()) * 23 + SocketFan.GetHashCode();
         hash = (hash * 23 + Dim.GetHashCode()) * 23 + DimState.GetHashCode();
         hash = (hash * 23 + Scenes.GetHashCode()) * 23 + MotionDetectors.GetHashCode();
         hash = (hash * 23 + Presence.GetHashCode()) * 23 + Lock.GetHashCode();
         hash = (hash * 23 + SwitchableHeatingDevice.GetHashCode()) * 23 + SwitchableWarmWater.GetHashCode();
         hash = (hash * 23 + SwitchableWashingMachine.GetHashCode()) * 23 + SwitchableDishWasher.GetHashCode();
         hash = (hash * 23 + SwitchableDryer.GetHashCode()) * 23 + SwitchableFreezer.GetHashCode();
         hash = (hash * 23 + SunProtectionMovement.GetHashCode()) * 23 + SunProtectionSetPos.GetHashCode();
         hash = (hash * 23 + SunProtectionPos.GetHashCode()) * 23 + SunProtectionLock.GetHashCode();
         hash = (hash * 23 + SunProtectionScene.GetHashCode()) * 23 + TemperatureControl.GetHashCode();
         hash = (hash * 23 + ValveControl.GetHashCode()) * 23 + CO2Sensor.GetHashCode();
         hash = (hash * 23 + ClimateWindowSensor.GetHashCode()) * 23 + FireAlarm.GetHashCode();
         hash = (hash * 23 + SecurityPresenceTest.GetHashCode()) * 23 + SecurityPresence.GetHashCode();
         hash = (hash * 23 + SecurityMotion.GetHashCode()) * 23 + SecurityWindowSensor.GetHashCode();
         hash = (hash * 23 + Socket4.GetHashCode()) * 23 + Socket3.GetHashCode();
         hash = (hash * 23 + Socket2.GetHashCode()) * 23 + Socket1.GetHashCode();
         hash = (hash * 23 + ClimatePresence.GetHashCode()) * 23 + SocketIroningStation.GetHashCode();
         hash = (hash * 23 + Dishwasher.GetHashCode()) * 23 + FridgeFreezer.GetHashCode();
         hash = (hash * 23 + CoolingDevice.GetHashCode()) * 23 + Microwave.GetHashCode();
         hash = (hash * 23 + WashingMachine.GetHashCode()) * 23 + ClothesDryer.GetHashCode();
         hash = (hash * 23 + ElectricCooker.GetHashCode()) * 23 + Oven.GetHashCode();
         hash = (hash * 23 + Switch.GetHashCode()) * 23 + Switch2.GetHashCode();
         hash = (hash * 23 + Switch3.GetHashCode()) * 23 + SocketWW.GetHashCode();
         // A null PowerEquipmentType makes the lifted sum null, and GetValueOrDefault then resets
         // hash to 0. This discards all earlier terms.
         hash = (hash * 23 + PowerEquipmentType?.GetHashCode()).GetValueOrDefault();
         return hash;
      }

      #endregion

      #region Item count
      /// <summary>
      /// Adds diff to the count that matches the symbol type and clamps the result at 0; for
      /// example, Lamp 1 with diff -3 becomes 0. Radiator changes RuK and Boiler changes LUK, the
      /// same pairs AddSymbols uses. Types without a case change nothing.
      /// </summary>
      public void ChangeItemCount(PowerSymbolType psPowerSymbolType, int diff)
      {
         switch (psPowerSymbolType)
         {
            case PowerSymbolType.Socket1:
               Socket1 = NotNegative(Socket1 + diff);
               break;
            case PowerSymbolType.Socket2:
               Socket2 = NotNegative(Socket2 + diff);
               break;
            case PowerSymbolType.Socket3:
               Socket3 = NotNegative(Socket3 + diff);
               break;
            case PowerSymbolType.Socket4:
               Socket4 = NotNegative(Socket4 + diff);
               break;
            case PowerSymbolType.SocketWW:
               SocketWW = NotNegative(SocketWW + diff);
               break;
            case PowerSymbolType.SocketFan:
               SocketFan = NotNegative(SocketFan + diff);
               break;
            case PowerSymbolType.SocketCookingHood:
               SocketCookingHood = NotNegative(SocketCookingHood + diff);
               break;
            // SocketPhone is counted here, but it is not serialized, copied or compared, so its
            // value stays with this instance.
            case PowerSymbolType.SocketPhone:
               SocketPhone = NotNegative(SocketPhone + diff);
               break;
            case PowerSymbolType.Radiator:
               RuK = NotNegative(RuK + diff);
               break;
            case PowerSymbolType.Boiler:
               LUK = NotNegative(LUK + diff);
               break;
            case PowerSymbolType.Lamp:
               Lamp = NotNegative(Lamp + diff);
               break;
            case PowerSymbolType.LampWall:
               LampWall = NotNegative(LampWall + diff);
               break;
            case PowerSymbolType.CommonDevice:
               CommonDevice = NotNegative(CommonDevice + diff);
               break;
            case PowerSymbolType.Oven:
               Oven = NotNegative(Oven + diff);
               break;
            case PowerSymbolType.ElectricCooker:
               ElectricCooker = NotNegative(ElectricCooker + diff);
               break;
            case PowerSymbolType.Freezer:
               Freezer = NotNegative(Freezer + diff);
               break;
            case PowerSymbolType.Dishwasher:
               Dishwasher = NotNegative(Dishwasher + diff);
               break;
            case PowerSymbolType.FridgeFreezer:
               FridgeFreezer = NotNegative(FridgeFreezer + diff);
               break;
            case PowerSymbolType.CoolingDevice:
               CoolingDevice = NotNegative(CoolingDevice + diff);
               break;
            case PowerSymbolType.Microwave:
               Microwave = NotNegative(Microwave + diff);
               break;
            case PowerSymbolType.Switch:
               Switch = NotNegative(Switch + diff);
               break;
            case PowerSymbolType.Switch2:
               Switch2 = NotNegative(Switch2 + diff);
               break;
            case PowerSymbolType.Switch3:
               Switch3 = NotNegative(Switch3 + diff);
               break;
            case PowerSymbolType.SocketWaterHeater:
               // Changes the same counter as the SocketWW case above, so both symbol types share
               // one count.
               SocketWW = NotNegative(SocketWW + diff);
               break;
            case PowerSymbolType.ClothesDryer:
               ClothesDryer = NotNegative(ClothesDryer + diff);
               break;
            case PowerSymbolType.WashingMachine:
               WashingMachine = NotNegative(WashingMachine + diff);
               break;
         }
      }

      /// <summary>
      /// Turns negative values into 0 and returns all other values unchanged.
      /// </summary>
      private int NotNegative(int value)
      {
         if (value < 0)
         {
            value = 0;
         }

         return value;
      }
      #endregion
   }
}
