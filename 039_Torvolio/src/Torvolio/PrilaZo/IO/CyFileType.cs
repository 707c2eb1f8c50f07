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
        // named by the ACP loader
        Archicad,
        ArchicadScene,
        CyCore,
        ObjectSineVisuFile,
        Unknown = 98,
        Custom = 99,
    }
}
