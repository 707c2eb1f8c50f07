using Torvolio.CyCore;
using Torvolio.CyCore.Editing;
using Torvolio.CyCore.Editing.AssignProperties;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Grids;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.UserInterface;
using Torvolio.CyGUI.UserInterface.Editors;
using Torvolio.CyGUI.UserInterface.Editors.PreviewOperations;
using Torvolio.CyGUI.UserInterface.Editors.PropertiesProviderProxies;
using Torvolio.CyGUI.Windows;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.MultiLineElements;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyVisu.Geo3D;
using Torvolio.CyCore.Properties;
using Torvolio.CyCore.Dimensioning;
using Torvolio.CyCore.Quantities;
using Torvolio.CyMath.Geo3D.Surfaces;
using Torvolio.CyMath.StaticMathLib;
using Torvolio.CySolid;
using Torvolio.CyVisu;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Wall.EditorToolAdditions;
using Torvolio.CaltaRa.Elements.Materials;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Repository;
using Torvolio.CaltaRa.Repository.Wall;
using Torvolio.CaltaRa.Elements.RoomSketch;
using Torvolio.CaltaRa.Intelligence.RoomSketch.RoomUtil;
using Torvolio.CaltaRa.Intelligence.RoomSketch;
using Torvolio.CaltaRa.Resources;
using Torvolio.CaltaRa.Exceptions;
using Torvolio.CaltaRa.Elements.Wall.BallLayers;

namespace Torvolio.CaltaRa.Elements
{
	public partial class BaseWall : AECElement, IAnchorPointsProvider, IMeasureIntersectionLinesProvider, IVolumeProvider, IAreaProvider, IChooseTargetOptionsProvider, ICustomTaskProvider, IReshapeable, ISnapable {
	}
}
