/*
 * Holds the static state the AEC elements share and sets it up once at start. Initialize loads the
 * material database, builds the two marker materials and loads the AEC tables config, taking the
 * file in the culture folder if there is one and the embedded resource if not. It then reads the
 * user materials and registers base properties, object types and localized texts. For each AEC
 * file kind it fills a register in IOManager's registry with loaders, writers, default folders and
 * text formats, and stores the register's index in DocumentHandling, where the CustomXxxFileTypeID
 * properties read it back. When IOManager is initialized it adds catalog categories built from
 * those indices. A separate flag, switched and read through three small methods, tells whether
 * elements are clipped against each other.
 */
using Torvolio.CyCatalog;
using Torvolio.CyCore;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.Text;
using Torvolio.CyCore.Tools;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu;
using System;
using System.Drawing;
using System.IO;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Fence;
using Torvolio.CaltaRa.Elements.InternalCladding;
using Torvolio.CaltaRa.Elements.Layer;
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CaltaRa.Elements.Profile;
using Torvolio.CaltaRa.Elements.Railing;
using Torvolio.CaltaRa.Elements.SolidConstruction;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Elements.Wiring;
using Torvolio.CaltaRa.Materials;
using Torvolio.CaltaRa.Model;

namespace Torvolio.CaltaRa;

public sealed partial class AECManager
{
	/// <summary>
	/// Set only by Initialize and null before it runs.
	/// </summary>
	private static CyConfig aecTables;

	/// <summary>
	/// Whether the elements are clipped against each other; on until DisableClipping turns it off.
	/// </summary>
	private static bool clippingOn = true;

	/// <summary>
	/// Built by Initialize from the material set as default for window-construction glass, then
	/// colored green with transparency 0.2; null before Initialize.
	/// </summary>
	public static AECMaterial RowMarkerMaterial;

	/// <summary>
	/// A clone of RowMarkerMaterial, given a visual material of its own before it is colored blue,
	/// so it keeps the row marker's transparency of 0.2.
	/// </summary>
	public static AECMaterial ColumnMarkerMaterial;

	/// <summary>
	/// The same database object that Initialize reads first; the marker materials are created
	/// through this property.
	/// </summary>
	public static AECMaterialDatabase MaterialDatabase => AECManager.materialDatabase;

	public static AECMaterialContainer UserMaterials => AECManager.materialContainer;

	/// <summary>
	/// Null until Initialize has loaded the tables config.
	/// </summary>
	public static CyConfig AecTables => AECManager.aecTables;

	/// <summary>
	/// The seven IDs below are set only by Initialize. Layout, profile, solid construction, opening
	/// construction and bar arrangement are indices that IORegistry.Add returned for new registers;
	/// railing and fence are indices of registers that already existed, found with IndexOf.
	/// </summary>
	public static int CustomLayoutFileTypeID => AECManager.DocumentHandling.CustomLayoutFileTypeID;

	public static int CustomProfileFileTypeID => AECManager.DocumentHandling.CustomProfileFileTypeID;

	public static int CustomOpeningConstructionFileTypeID => AECManager.DocumentHandling.CustomOpeningConstructionFileTypeID;

	public static int CustomRailingFileTypeID => AECManager.DocumentHandling.CustomRailingFileTypeID;

	public static int CustomFenceFileTypeID => AECManager.DocumentHandling.CustomFenceFileTypeID;

	public static int CustomBarArrangementFileTypeID => AECManager.DocumentHandling.CustomBarArrangementFileTypeID;

	public static int CustomSolidConstructionFileTypeID => AECManager.DocumentHandling.CustomSolidConstructionFileTypeID;

	public static Categories SubtractionElements => AECManager.categories;

	public static Categories SubtractionObjects => AECManager.privateCategories;

	/// <summary>
	/// Private constructor: the class is used only through its static members.
	/// </summary>
	private AECManager()
	{
	}

	/// <summary>
	/// Returns true only when this call switched clipping off. If clipping is already off it
	/// changes nothing and returns false, so the caller that got true is the one that turned it
	/// off.
	/// </summary>
	public static bool DisableClipping()
	{
		if (AECManager.clippingOn)
		{
			AECManager.clippingOn = false;
			return true;
		}
		return false;
	}

	/// <summary>
	/// Nothing counts the DisableClipping calls, so a single call here turns clipping back on
	/// however many times it was disabled.
	/// </summary>
	public static void EnableClipping()
	{
		if (!AECManager.clippingOn)
		{
			AECManager.clippingOn = true;
		}
	}

	/// <summary>
	/// True from start until DisableClipping is called, and again after EnableClipping.
	/// </summary>
	public static bool ClippingEnabled()
	{
		return AECManager.clippingOn;
	}

	/// <summary>
	/// AecTables, both marker materials and every CustomXxxFileTypeID get their values here, so
	/// they can be used only after this has run. The steps run in a fixed order: materials first,
	/// then the tables, user materials, registrations, file registers and finally the categories,
	/// which read the IDs the registers produced.
	/// </summary>
	public static void Initialize()
	{
		// The database and its defaults are read before the row marker is made, because that
		// marker is created from a default material name.
		AECManager.materialDatabase.ReadDatabase();
		AECManager.materialDatabase.ReadDefaults();
		AECManager.RowMarkerMaterial = AECManager.MaterialDatabase.CreateMaterial(AECManager.MaterialDatabase.GetDefaultMaterialName("aecMatWindowConstructionGlass"), false, true);
		// The visual material is loaded first so that its color and transparency can be set on the
		// next lines.
		AECManager.RowMarkerMaterial.LoadVisuMaterial();
		AECManager.RowMarkerMaterial.VisuMaterial.BaseColor = new Color4(Color.Green);
		AECManager.RowMarkerMaterial.VisuMaterial.Transparency = 0.2;
		// Cloned after the green color and the transparency are set, so the column marker starts
		// with both of them.
		AECManager.ColumnMarkerMaterial = (AECMaterial)AECManager.RowMarkerMaterial.Clone();
		// Gives the copy a visual material of its own before the color change below, so the blue
		// goes on the copy.
		AECManager.ColumnMarkerMaterial.CloneVisuMaterial();
		AECManager.ColumnMarkerMaterial.VisuMaterial.BaseColor = new Color4(Color.Blue);
		// Path is the culture folder plus the resource file name and the config extension.
		string text = Path.Combine(GlobalConfig.AppCulturePath, Torvolio.CaltaRa.Resources.Strings.filAecTables + CyConfig.DefaultConfigExtension);
		if (File.Exists(text))
		{
			AECManager.aecTables = new CyConfig(text);
		}
		else
		{
			// Fallback when that file is missing: the same name, read from the embedded resources
			// instead of from disk.
			AECManager.aecTables = new CyConfig(Torvolio.CaltaRa.Resources.Strings.filAecTables, false, CyConfigStorageType.Resource);
		}
		AECManager.materialContainer.Read();
		AECManager.RegisterBaseProperties();
		AECManager.RegisterBaseObjectTypes();
		AECManager.CyAECLocalize();
		// Layout files get a new register with one loader, one writer and a folder made of the AEC
		// default path and the sub-folder from config key Catalog-SubPathAECLayouts, or Layouts if
		// the key is missing. Every register below calls UpdateSupportedFileTypes only after its
		// loaders and writers have been added.
		IORegister iORegister = new IORegister(Torvolio.CaltaRa.Resources.Strings.strLayoutFileDescription);
		iORegister.Loaders.Add(new LayoutLoader());
		iORegister.Writers.Add(new LayoutWriter());
		iORegister.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECLayouts", "Layouts"), PathFlags.Folder);
		iORegister.UpdateSupportedFileTypes();
		iORegister.FileDetailsFormat = Torvolio.CaltaRa.Resources.Strings.strLayoutDetailsFormat;
		iORegister.UnknownFormat = Torvolio.CaltaRa.Resources.Strings.strLayoutUnknown;
		// The ID returned by the registry is kept in DocumentHandling. The CustomXxxFileTypeID properties read
		// it from there, and the categories created further down are built from it.
		AECManager.DocumentHandling.CustomLayoutFileTypeID = IOManager.IORegistry.Add(iORegister);
		// Profile register, built the same way with the sub-folder from
		// Catalog-SubPathAECProfiles, or Profiles.
		IORegister iORegister2 = new IORegister(Torvolio.CaltaRa.Resources.Strings.strProfileFileDescription);
		iORegister2.Loaders.Add(new ProfileLoader());
		iORegister2.Writers.Add(new ProfileWriter());
		iORegister2.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECProfiles", "Profiles"), PathFlags.Folder);
		iORegister2.UpdateSupportedFileTypes();
		iORegister2.FileDetailsFormat = Torvolio.CaltaRa.Resources.Strings.strProfileDetailsFormat;
		iORegister2.UnknownFormat = Torvolio.CaltaRa.Resources.Strings.strProfileUnknown;
		AECManager.DocumentHandling.CustomProfileFileTypeID = IOManager.IORegistry.Add(iORegister2);
		// the roof mounting data find the profile files through the folders of Profile
		IOManager.IORegistry[CyFileType.Profile].DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECProfiles", "Profiles"), PathFlags.None);
		// Solid construction register, with its sub-folder from config key
		// Catalog-SubPathSolidConstructions, or Solids.
		IORegister iORegister3 = new IORegister(Torvolio.CaltaRa.Resources.Strings.strSolidFileDescription);
		iORegister3.Loaders.Add(new SolidConstructionLoader());
		iORegister3.Writers.Add(new SolidConstructionWriter());
		iORegister3.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathSolidConstructions", "Solids"), PathFlags.Folder);
		iORegister3.UpdateSupportedFileTypes();
		iORegister3.FileDetailsFormat = Torvolio.CaltaRa.Resources.Strings.strSolidDetailsFormat;
		iORegister3.UnknownFormat = Torvolio.CaltaRa.Resources.Strings.strSolidUnknown;
		AECManager.DocumentHandling.CustomSolidConstructionFileTypeID = IOManager.IORegistry.Add(iORegister3);
		// A single register covers both window and door constructions. It gets two default folders
		// and one ID, and the door and window construction categories below both use that ID.
		IORegister iORegister4 = new IORegister(Torvolio.CaltaRa.Resources.Strings.strOpeningConstructionFileDescription);
		iORegister4.Loaders.Add(new ConstructionLoader());
		iORegister4.Writers.Add(new ConstructionWriter());
		iORegister4.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECWindowConstructions", "WindowConstructions"), PathFlags.Folder);
		iORegister4.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECDoorConstructions", "DoorConstructions"), PathFlags.Folder);
		iORegister4.UpdateSupportedFileTypes();
		iORegister4.FileDetailsFormat = Torvolio.CaltaRa.Resources.Strings.strOpeningConstructionDetailsFormat;
		iORegister4.UnknownFormat = Torvolio.CaltaRa.Resources.Strings.strOpeningConstructionUnknown;
		AECManager.DocumentHandling.CustomOpeningConstructionFileTypeID = IOManager.IORegistry.Add(iORegister4);
		// Bar arrangement register, with its sub-folder from Catalog-SubPathAECBars, or Bars.
		IORegister iORegister5 = new IORegister(Torvolio.CaltaRa.Resources.Strings.strBarArrangementFileDescription);
		iORegister5.Loaders.Add(new BarArrangementLoader());
		iORegister5.Writers.Add(new BarArrangementWriter());
		iORegister5.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECBars", "Bars"), PathFlags.Folder);
		iORegister5.UpdateSupportedFileTypes();
		iORegister5.FileDetailsFormat = Torvolio.CaltaRa.Resources.Strings.strBarArrangementDetailsFormat;
		iORegister5.UnknownFormat = Torvolio.CaltaRa.Resources.Strings.strBarArrangementUnknown;
		AECManager.DocumentHandling.CustomBarArrangementFileTypeID = IOManager.IORegistry.Add(iORegister5);
		// Railings and fences do not get new registers. Loaders and writers are added to the
		// registers that already exist for BarRailing and BarFence, so their IDs come from IndexOf
		// and not from Add.
		IORegister iORegister6 = IOManager.IORegistry[CyFileType.BarRailing];
		iORegister6.Loaders.Add(new RailingLoader());
		iORegister6.Writers.Add(new RailingWriter());
		iORegister6.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECRailings", "Z-Railings"), PathFlags.Folder);
		iORegister6.UpdateSupportedFileTypes();
		iORegister6.FileDetailsFormat = Torvolio.CaltaRa.Resources.Strings.strRailingDetailsFormat;
		iORegister6.UnknownFormat = Torvolio.CaltaRa.Resources.Strings.strBarRailingUnknown;
		AECManager.DocumentHandling.CustomRailingFileTypeID = IOManager.IORegistry.IndexOf(iORegister6);
		IORegister iORegister7 = IOManager.IORegistry[CyFileType.BarFence];
		iORegister7.Loaders.Add(new FenceLoader());
		iORegister7.Writers.Add(new FenceWriter());
		iORegister7.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECFences", "Z-Fences"), PathFlags.Folder);
		iORegister7.UpdateSupportedFileTypes();
		iORegister7.FileDetailsFormat = Torvolio.CaltaRa.Resources.Strings.strFenceDetailsFormat;
		iORegister7.UnknownFormat = Torvolio.CaltaRa.Resources.Strings.strBarRailingUnknown;
		AECManager.DocumentHandling.CustomFenceFileTypeID = IOManager.IORegistry.IndexOf(iORegister7);
		// the catalog's railing and fence pages find these loaders in the registers of Cg2FileExtension3 and Visu
		IOManager.IORegistry[CyFileType.Cg2FileExtension3].Loaders.Add(iORegister6.Loaders[0]);
		IOManager.IORegistry[CyFileType.Visu].Loaders.Add(iORegister7.Loaders[0]);
		// the catalog names railing and fence files cyRailing and cyFence (IOManager.GetTypeOfFile)
		IOManager.IORegistry[CyFileType.cyRailing].Loaders.Add(iORegister6.Loaders[0]);
		IOManager.IORegistry[CyFileType.cyFence].Loaders.Add(iORegister7.Loaders[0]);
		// Power symbols go into the existing Symbol register. Its folder is the catalog path, then
		// the graphics sub-folder, then Elektro and the culture name: with no config value and
		// culture de-DE the sub-path is Elektro\Elektro\de-DE.
		IORegister iORegister8 = IOManager.IORegistry[CyFileType.Symbol];
		iORegister8.Loaders.Add(new PowerSymbolLoader());
		iORegister8.Writers.Add(new SymbolWriter());
		iORegister8.DefaultPaths.AddSplittedPath(GlobalConfig.CatalogPath, Path.Combine(GlobalConfig.GetExeConfigValue("Catalog-SubPathGraphics2D", "Elektro"), Path.Combine("Elektro", System.Windows.Forms.Application.CurrentCulture.Name)), PathFlags.Folder);
		// the power plan, the chimney and the line pages find their symbols' files through the registers of these file types
		foreach (CyFileType symbolFileType in new[] { CyFileType.SymbolFile, CyFileType.SymbolFile2D, CyFileType.V2DObject, CyFileType.Registered, CyFileType.Symbol3D, CyFileType.BinaryFile })
			IOManager.IORegistry[symbolFileType].DefaultPaths.AddSplittedPath(GlobalConfig.CatalogPath, Path.Combine(GlobalConfig.GetExeConfigValue("Catalog-SubPathGraphics2D", "Elektro"), Path.Combine("Elektro", System.Windows.Forms.Application.CurrentCulture.Name)), PathFlags.None);
		// Called after the loop, which only adds folders to the other symbol-related registers and
		// leaves this register's loaders and writers alone.
		iORegister8.UpdateSupportedFileTypes();
		iORegister8.FileDetailsFormat = Torvolio.CaltaRa.Resources.Strings.strPowerSymbolDetailsFormat;
		iORegister8.UnknownFormat = Torvolio.CaltaRa.Resources.Strings.strPowerSymbolUnknown;
		// Found with IndexOf like railing and fence; the PowerSymbols category below uses it.
		AECManager.DocumentHandling.CustomPowerSymbolfileTypeID = IOManager.IORegistry.IndexOf(iORegister8);
		// Without an initialized IOManager the registers above are still filled, but no category
		// is added and no category folder is entered in the catalog.
		if (IOManager.IsInitialized)
		{
			// CustomData categories take the custom file type ID of their register, while
			// DrawIdent categories take no ID. Door and window constructions share one ID and
			// differ only in folder.
			AECCategory aECCategory = new AECCategory(AECCategoryType.DoorConstructions, CyFileType.CustomData, AECManager.DocumentHandling.CustomOpeningConstructionFileTypeID);
			aECCategory.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECDoorConstructions", "DoorConstructions"), PathFlags.Folder);
			aECCategory.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory);
			AECCategory aECCategory2 = new AECCategory(AECCategoryType.Doors, CyFileType.DrawIdent);
			aECCategory2.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECDoors", "Doors"), PathFlags.Folder);
			aECCategory2.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory2);
			AECCategory aECCategory3 = new AECCategory(AECCategoryType.WindowConstructions, CyFileType.CustomData, AECManager.DocumentHandling.CustomOpeningConstructionFileTypeID);
			aECCategory3.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECWindowConstructions", "WindowConstructions"), PathFlags.Folder);
			aECCategory3.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory3);
			// Only some categories are also entered in Catalog.FileTypeCategoryFolders, keyed by
			// their default folder: window constructions, profiles, solids, railings, fences,
			// power symbols and object groups.
			Catalog.FileTypeCategoryFolders.Add(aECCategory3.DefaultPaths.GetDefaultPath(), aECCategory3);
			AECCategory aECCategory4 = new AECCategory(AECCategoryType.Windows, CyFileType.DrawIdent);
			aECCategory4.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECWindows", "Windows"), PathFlags.Folder);
			aECCategory4.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory4);
			AECCategory aECCategory5 = new AECCategory(AECCategoryType.RoofWindows, CyFileType.DrawIdent);
			aECCategory5.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECRoofWindows", "RoofWindows"), PathFlags.Folder);
			aECCategory5.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory5);
			// Layouts, profiles, solids, bar arrangements and object groups are added without the
			// ShowOnTheFly flag that the other categories get.
			AECCategory aECCategory6 = new AECCategory(AECCategoryType.Layouts, CyFileType.CustomData, AECManager.DocumentHandling.CustomLayoutFileTypeID);
			aECCategory6.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECLayouts", "Layouts"), PathFlags.Folder);
			IOManager.IOCategories.Add(aECCategory6);
			AECCategory aECCategory7 = new AECCategory(AECCategoryType.Profiles, CyFileType.CustomData, AECManager.DocumentHandling.CustomProfileFileTypeID);
			aECCategory7.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECProfiles", "Profiles"), PathFlags.Folder);
			IOManager.IOCategories.Add(aECCategory7);
			Catalog.FileTypeCategoryFolders.Add(aECCategory7.DefaultPaths.GetDefaultPath(), aECCategory7);
			// This folder comes from config key Catalog-SubPathAECSolids, while the solid register
			// used Catalog-SubPathSolidConstructions. Both fall back to Solids, so the two folders
			// match unless only one of the keys is set.
			AECCategory aECCategory8 = new AECCategory(AECCategoryType.SolidConstructions, CyFileType.CustomData, AECManager.DocumentHandling.CustomSolidConstructionFileTypeID);
			aECCategory8.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECSolids", "Solids"), PathFlags.Folder);
			IOManager.IOCategories.Add(aECCategory8);
			Catalog.FileTypeCategoryFolders.Add(aECCategory8.DefaultPaths.GetDefaultPath(), aECCategory8);
			AECCategory aECCategory9 = new AECCategory(AECCategoryType.BarArrangement, CyFileType.CustomData, AECManager.DocumentHandling.CustomBarArrangementFileTypeID);
			aECCategory9.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECBars", "Bars"), PathFlags.Folder);
			IOManager.IOCategories.Add(aECCategory9);
			AECCategory aECCategory10 = new AECCategory(AECCategoryType.Railings, CyFileType.CustomData, AECManager.DocumentHandling.CustomRailingFileTypeID);
			aECCategory10.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECRailings", "Z-Railings"), PathFlags.Folder);
			aECCategory10.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory10);
			Catalog.FileTypeCategoryFolders.Add(aECCategory10.DefaultPaths.GetDefaultPath(), aECCategory10);
			AECCategory aECCategory11 = new AECCategory(AECCategoryType.Fences, CyFileType.CustomData, AECManager.DocumentHandling.CustomFenceFileTypeID);
			aECCategory11.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECFences", "Z-Fences"), PathFlags.Folder);
			aECCategory11.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory11);
			Catalog.FileTypeCategoryFolders.Add(aECCategory11.DefaultPaths.GetDefaultPath(), aECCategory11);
			AECCategory aECCategory12 = new AECCategory(AECCategoryType.PowerSymbols, CyFileType.CustomData, AECManager.DocumentHandling.CustomPowerSymbolfileTypeID);
			// This is the same path that was built for the symbol registration above.
			aECCategory12.DefaultPaths.AddSplittedPath(GlobalConfig.CatalogPath, Path.Combine(GlobalConfig.GetExeConfigValue("Catalog-SubPathGraphics2D", "Elektro"), Path.Combine("Elektro", System.Windows.Forms.Application.CurrentCulture.Name)), PathFlags.Folder);
			aECCategory12.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory12);
			Catalog.FileTypeCategoryFolders.Add(aECCategory12.DefaultPaths.GetDefaultPath(), aECCategory12);
			AECCategory aECCategory13 = new AECCategory(AECCategoryType.SolarPanels, CyFileType.DrawIdent);
			aECCategory13.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECSolarPanels", "Solar"), PathFlags.Folder);
			aECCategory13.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory13);
			// The ObjectGroup register's supported types are updated just before the ObjectGroups
			// category is added.
			IOManager.IORegistry[CyFileType.ObjectGroup].UpdateSupportedFileTypes();
			AECCategory aECCategory14 = new AECCategory(AECCategoryType.ObjectGroups, CyFileType.MeshData, 11);
			aECCategory14.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECObjectGroups", "ObjectGroups"), PathFlags.Folder);
			IOManager.IOCategories.Add(aECCategory14);
			// The ObjectGroup register's details format is set to the plural object-groups text.
			IOManager.IORegistry[CyFileType.ObjectGroup].FileDetailsFormat = Torvolio.CaltaRa.Resources.Strings.strObjectGroupsPlural;
			AECCategory aECCategory15 = new AECCategory(AECCategoryType.Blinds, CyFileType.DrawIdent);
			aECCategory15.DefaultPaths.AddSplittedPath(GlobalConfig.AECPaths.GetDefaultPath(), GlobalConfig.GetExeConfigValue("Catalog-SubPathAECSolarPanels", "Solar"), PathFlags.Folder);
			aECCategory15.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory15);
			AECCategory aECCategory16 = new AECCategory(AECCategoryType.Fittings, CyFileType.DrawIdent);
			// Fittings and shutters sit under the general catalog path instead of the AEC default
			// path, with their sub-folders read from their own config keys.
			aECCategory16.DefaultPaths.AddSplittedPath(GlobalConfig.CatalogPath, GlobalConfig.GetExeConfigValue("Catalog-SubPathFittings", "Bauteile\\Fenster_Tueren\\Beschlaege"), PathFlags.Folder);
			aECCategory16.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory16);
			AECCategory aECCategory17 = new AECCategory(AECCategoryType.Shutters, CyFileType.DrawIdent);
			aECCategory17.DefaultPaths.AddSplittedPath(GlobalConfig.CatalogPath, GlobalConfig.GetExeConfigValue("Catalog-SubPathShutters", "Bauteile\\Fenster_Tueren\\Jalousien"), PathFlags.Folder);
			aECCategory17.Flags = FileTypeCategoryFlags.ShowOnTheFly;
			IOManager.IOCategories.Add(aECCategory17);
			// The categories that the plug-ins' pages and tools name, each its own, list the files of the category
			// beside them: its file type, folders and flags.
			foreach (AECCategoryType[] named in new[] {
				new[] { AECCategoryType.WindowLibrary, AECCategoryType.Windows }, new[] { AECCategoryType.GenericWindow, AECCategoryType.Windows },
				new[] { AECCategoryType.DoorLibrary, AECCategoryType.Doors }, new[] { AECCategoryType.WindowConstructionLibrary, AECCategoryType.WindowConstructions },
				new[] { AECCategoryType.WallLayout, AECCategoryType.Layouts }, new[] { AECCategoryType.Railing, AECCategoryType.Railings },
				new[] { AECCategoryType.Fence, AECCategoryType.Fences }, new[] { AECCategoryType.InteriorObjects, AECCategoryType.PowerSymbols },
				new[] { AECCategoryType.BuiltInElement, AECCategoryType.RoofWindows }, new[] { AECCategoryType.SDS2Data, AECCategoryType.RoofWindows },
				new[] { AECCategoryType.CATEGORY_SOLARPANEL, AECCategoryType.SolarPanels }, new[] { AECCategoryType.Plant, AECCategoryType.SolarPanels },
				new[] { AECCategoryType.SolarQuarivik, AECCategoryType.SolarPanels }, new[] { AECCategoryType.SolarPanelModule, AECCategoryType.SolarPanels },
				new[] { AECCategoryType.Profile, AECCategoryType.Profiles }, new[] { AECCategoryType.ProfileCategory, AECCategoryType.Profiles },
				new[] { AECCategoryType.CategoryPlantProfile, AECCategoryType.Profiles }, new[] { AECCategoryType.ProfileFrames, AECCategoryType.Profiles },
				new[] { AECCategoryType.erbin, AECCategoryType.Profiles }, new[] { AECCategoryType.CassettePartConstruction, AECCategoryType.WindowConstructions } })
			{
				// The category in named[1] must already be in IOCategories, which is why this loop
				// runs after all the categories above. The new category named[0] takes over its
				// file type, custom file type ID, every default path and its flags.
				IFileTypeCategory like = IOManager.IOCategories[named[1]];
				AECCategory category = new AECCategory(named[0], like.FileType, like.CustomFileTypeID);
				foreach (PathListItem path in like.DefaultPaths)
					category.DefaultPaths.Add(path);
				category.Flags = like.Flags;
				IOManager.IOCategories.Add(category);
			}
			// Placing an item from the ObjectGroups category uses ToolPlaceObjectGroup; the map is
			// keyed by the category object found in IOCategories.
			ToolPlaceObject.SpecializedToolTypes[IOManager.IOCategories[AECCategoryType.ObjectGroups]] = typeof(ToolPlaceObjectGroup);
			Catalog.FileTypeCategoryFolders.Add(aECCategory14.DefaultPaths.GetDefaultPath(), aECCategory14);
		}
		// This runs whether or not IOManager was initialized, so the null test covers the case
		// where no Profiles category exists.
		IFileTypeCategory iFileTypeCategory2 = IOManager.IOCategories[AECCategoryType.Profiles];
		if (iFileTypeCategory2 != null)
		{
			// Placing from the Profiles category uses ToolPlaceProfile.
			ToolPlaceObject.SpecializedToolTypes[iFileTypeCategory2] = typeof(ToolPlaceProfile);
		}
		// Terrain objects are left out when the text label tool detects objects.
		TextLabelTool.DetectionArgs.IgnoreTypes.Add(typeof(BaseTerrain));
		// Grid events are hooked up as the last step, once the materials, registers and categories
		// are in place.
		BaseGridElement.SetGridEvents();
	}

	/// <summary>
	/// Registers six base property objects with Application: internal cladding, layout properties
	/// tied to BaseInternalCladding, room, room label, room area and wire. Initialize calls it
	/// after reading the user materials and before registering the object types.
	/// </summary>
	private static void RegisterBaseProperties()
	{
		Application.RegisterBasePropertiesObject(new BaseInternalCladdingProperties(false));
		Application.RegisterBasePropertiesObject(new BaseLayoutProperties(typeof(BaseInternalCladding), 0, false));
		Application.RegisterBasePropertiesObject(new RoomProperties());
		Application.RegisterBasePropertiesObject(new RoomLabelProperties());
		Application.RegisterBasePropertiesObject(new RoomAreaProperties());
		Application.RegisterBasePropertiesObject(new WireProperties());
	}
}
