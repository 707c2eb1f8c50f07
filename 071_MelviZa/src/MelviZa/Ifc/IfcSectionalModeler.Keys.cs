namespace MelviZa.Ifc
{
    /// <summary>
    /// The section modeler's names: the IFC element types it tells apart (the IFC keyword that GetIfcKeyword reads),
    /// and the blocks and layer it makes.
    /// </summary>
    public partial class IfcSectionalModeler
    {
        internal const string strIfcBeam = IfcKeys.Entites.IfcBeam;
        internal const string strIfcBuildingElementProxy = IfcKeys.Entites.IfcBuildingElementProxy;
        internal const string strIfcColumn = IfcKeys.Entites.IfcColumn;
        internal const string strIfcCurtainWall = "IfcCurtainWall";
        internal const string strIfcDoor = IfcKeys.Entites.IfcDoor;
        internal const string strIfcFurnishingElement = IfcKeys.Entites.IfcFurnishingElement;
        internal const string strIfcMember = "IfcMember";
        internal const string strIfcOpeningElement = "IfcOpeningElement";
        internal const string strIfcPlate = IfcKeys.Entites.IfcPlate;
        internal const string strIfcSlab = IfcKeys.Entites.IfcSlab;
        internal const string strIfcSlabStandardCase = IfcKeys.Entites.IfcSlabStandardCase;
        internal const string strIfcSpace = IfcKeys.Entites.IfcSpace;
        internal const string strIfcStair = IfcKeys.Entites.IfcStair;
        internal const string strIfcWall = IfcKeys.Entites.IfcWall;
        internal const string strIfcWallStandardCase = IfcKeys.Entites.IfcWallStandardCase;
        internal const string strIfcWindow = IfcKeys.Entites.IfcWindow;
        // groups named by the model's author rather than IFC types
        internal const string strIfcCoveringCOLLECTORS = "IfcCoveringCOLLECTORS";
        internal const string strIfcCurtainWallCOLLECTOR = "IfcCurtainWallCOLLECTOR";
        internal const string strIfcInventory = "IfcInventory";
        internal const string strIfcMechanical = "IfcMechanical";
        internal const string strIfcElectrical = "IfcElectrical";

        /// <summary>Section blocks: the model finds a section by this part of its block name.</summary>
        internal const string strSectionBlockName = IfcModel.CustomKeys.Sectional;
        /// <summary>The block of the thermal material table: the model finds it by this name.</summary>
        internal const string strGlobalThermalMaterialTableBlockName = IfcModel.CustomKeys.MaterialTable;
        internal static string strSectionalLayerNamePlural
        {
            get { return A.Resources.strSectionalLayerNamePlural; }
        }
    }
}
