using System;

namespace Torvolio.PrilaZo.IO {

    /// <summary>
    /// Unknown and Custom sit at 98 and 99, apart from the sequential range, so new types can be
    /// added before them without overlap.
    /// </summary>
    public enum CyFileType {
        Any,
        Document,
        Object,
        Image,
        Material,
        Graphics2D,
        Pattern,
        Report,
        ReportTemplate,
        Text,
        Video,
        ObjectGroups,
        Railings,
        Fences,
        PowerSymbols,
        Texture,
        Mesh,
        Scene,
        Cyg,
        Characteristical,
        Symbol,
        Export,
        GraphicalBaseObject,
        ViewMap,
        AEC,
        DrawIdent,
        NC_ROOF,
        BrasaVelLibrary,
        SceneNode,
        MeshData,
        None,
        GenericData,
        Unknown = 98,
        Custom = 99,
        // The other names the program's files give file types, each a type of its own (but the names at the end). The numbers before
        // Unknown do not hold them all, so they follow Custom; custom file type IDs come after the last of them.
        All = 100,
        Archicad,
        ArchicadScene,
        BinaryFile,
        BitmapFile,
        Cg2FileExtension3,
        Common,
        Component2D,
        Configuration,
        CustomData,
        CyAsciiFile,
        CyCore,
        cyFence,
        CyFile,
        cyFile,
        CyGroup,
        CYN,
        cyObjectGroup,
        CyObjectGroupFile,
        cyProfile,
        cyProject,
        cyRailing,
        CYX,
        DAT,
        DirectX,
        DwgDxfFile,
        FillPatternText,
        G3DFileType,
        Geometry,
        Group,
        IGES,
        Import,
        InteriorObjects,
        LineStyleText,
        MacroHandledFile,
        Map,
        MaterialFile,
        MaterialText,
        Mesh_3D,
        Model3D,
        ModelData,
        NoFile,
        Object3D,
        ObjectFile,
        ObjectsD3D,
        ObjectSineVisuFile,
        ObjGroup,
        Other,
        Profile,
        Project,
        Raster,
        Registered,
        RGBTexture,
        SceneNode3DFile,
        Script,
        Sweep,
        Symbol3D,
        Symbol_2D,
        SymbolFile,
        SymbolFile2D,
        SymbolFile3D,
        Template,
        TextFile,
        TextureData,
        TORVOLIO3D,
        TriangularGrid,
        Undefined,
        V2DObject,
        Visu,
        // Names that the callers show to be the same file type as another: the same statement in two
        // versions of a file, or a value, names one type under both names.
        // The document, symbol, report, report template, library and object group loaders/writers are registered
        // under one name of each pair by 003_TorvolioZenlaFen/src/MDIParent.ViewsAndUndoLists.cs:385-403 and under the other by its
        // version 075_TorvolioZenlaFen/src/MDIParent.ViewsAndUndoLists.cs:457-475 (and 065_BrivelinZenlaFen/src/MDIParent.ViewsAndUndoLists.cs:655-662,
        // 002_BrivelinZenlaFen/src/MDIParent.ViewsAndUndoLists.cs:72-93).
        CyDocument = Document,
        Ficus2DDocument = Document,
        Cy2DSymbol = Symbol,
        Ficus2DSymbol = Symbol,
        CyExport = Report,
        CyExportTemplate = ReportTemplate,
        CyLibrary = BrasaVelLibrary,
        Library3D = BrasaVelLibrary,
        CyObjectGroup = ObjectGroup,
        // 060_Torvolio/src/Torvolio/CaltaRa/AECManager.cs:272 gives the object group category of ObjectGroup the
        // file type ID 11, the number of ObjectGroups (a register is found by its file type's number).
        ObjectGroup = ObjectGroups,
        // 056_BrivelinCyCore/src/DocumentManager.cs:614 makes the preview info of a document file from the
        // register of TORVOLIODocument, 056_BrivelinCyCore/src/Serialization/DocumentLoader.cs:78 from Document.
        TORVOLIODocument = Document,
        // 060_Torvolio/src/Torvolio/CaltaRa/AECManager.cs:171-182: "Railings, fences and symbols already have registry
        // entries" (Railings and Fences of this enum) when it fills the registers of BarRailing and BarFence.
        BarRailing = Railings,
        BarFence = Fences,
        // 003_TorvolioZenlaFen/src/MDIParent.cs:356-360 reads the catalog folders from these registers where its
        // version 075_TorvolioZenlaFen/src/MDIParent.ToolStatesAndStatusPanels.cs:294-297 (and 065's, 002's MDIParent.ToolStatesAndStatusPanels.cs) reads them from
        // Object (Occ), Texture, Material and Graphics2D (Graphic2D).
        CyObjectFile = Object,
        Occ = Object,
        CyTextureFile = Texture,
        CyMaterialFile = Material,
        CyGraphics2DFile = Graphics2D,
        Graphic2D = Graphics2D,
        // 053_Torvolio/src/Torvolio/PlugIns/Converter/ConvControl.cs:1469,1478 sets a dropped file as a texture when
        // its type is Bitmap, its version 041_Torvolio/src/Brivelin/PlugIns/Converter/ConvControl.cs:2551,2559 when Image.
        Bitmap = Image,
        // 019_TorvolioCyCatalog/src/Catalog.cs (1380-1390, 2698-2711, 2738-2748) names the catalog's files by the names
        // on the left where its version 019_TorvolioCyCatalog/src/Brivelin/CyCatalog/Catalog.cs (786-800, 2005-2020,
        // 2061-2075) names them by those on the right.
        cyObject = DwgDxfFile,
        // The catalog's textures are the files of Texture (CyTextureFile): its register holds the texture loader and the
        // catalog's texture folders, and IOManager.GetTypeOfFile names a texture file by it.
        cyTexture = Texture,
        cyMaterial = MaterialText,
        cySymbol = MacroHandledFile,
        cyUnknown = Other,
        // 003_TorvolioZenlaFen/src/MDIParentForm.cs:120 asks XFLR5 whether the program opens a file passed to it,
        // its versions 075_TorvolioZenlaFen/src/MDIParent.FormEvents.cs:109 CyDoc, 002_BrivelinZenlaFen/src/MDIParent.FormEvents.cs:97 Any.
        XFLR5 = Any,
        CyDoc = Any,
        // 060_Torvolio/src/Torvolio/CaltaRa/AECCategory.cs:97 finds a custom category's register by its ID when
        // its file type is FileType_CustomType, as 039_Torvolio/src/Torvolio/PrilaZo/IO/FileTypeCategory.cs:116
        // does when it is Custom.
        FileType_CustomType = Custom,
        // 063_Torvolio/src/Torvolio/CyGUI/CyFileDialog.cs:82,101: a file type with an ID is passed as Unknown;
        // CyOpenFileDialog.cs:81 and CySaveFileDialog.cs:72 pass it as UserDefined, and CyFileDialog.cs:148 hands
        // it on to FavListBox.Initialize, which reads it as Plugin (FavListBox.cs:73,77).
        UserDefined = Unknown,
        Plugin = Unknown,
    }
}
