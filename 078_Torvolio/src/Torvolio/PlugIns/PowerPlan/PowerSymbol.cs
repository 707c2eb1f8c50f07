/*
 * Represents a power-plan item, such as a socket, switch, radiator or boiler, as a plan symbol
 * drawn from a list of 2D vector objects, with an optional 3D model node that follows its
 * position. A symbol that sits on a wall carries wall info: the wall segment, an index within its
 * wall group, a distance from the wall, a vertical flag, a stacking height and the GUIDs of the
 * other group members. ChangeWallInfo keeps these links and indices consistent when a member is
 * added or deleted, then may move the symbol and restack heights.
 * CalculateXOffsetForSockets(PowerSymbol) computes Pos3D for horizontal rows, and CreateVisuObject
 * reads wall info, Pos3D and stacking height to place the 3D node. Property edits run through
 * OnApplyingData, which takes a size snapshot, and then OnAppliedData, which drops the node so the
 * next 3D or section insert rebuilds it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyCore.Cursors;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.Serialization;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.IO;
using Torvolio.CyVisu.Public;
using Torvolio.PlugIns.PowerPlan.Properties;
using Torvolio.PlugIns.PowerPlan.Tools;
using PowerPlacement;

namespace Torvolio.PlugIns.PowerPlan
{
    /// <summary>
    /// A symbol is made up of v2d objects. The property class is a SymbolProperties class.
    /// </summary>
    [Serializable]   // Necessary, because we derive from an object, which is itself serializable.
    public class PowerSymbol : BSymbol, ISerializable, IVisuObjectProvider, ICollisionControlProvider
    {
        // Members
        #region Members
        private readonly PowerSymbolType type;
        /// <summary>
        /// Insert3DRep only builds and inserts the 3D model while this is true; it is copied by the
        /// copy constructor and serialized under "isPlaced".
        /// </summary>
        private bool placed;
        /// <summary>
        /// Loaded 3D model, or null until CreateVisuObject succeeds; OnAppliedData resets it to
        /// null, and Move shifts it in x and y together with the symbol.
        /// </summary>
        private ISceneNode node;
        /// <summary>
        /// Null while the symbol is not attached to a wall; ChangeWallInfo returns at once in that
        /// case, and Reshape and CreateVisuObject skip their wall-dependent steps.
        /// </summary>
        private PowerSymbolWallInfo wallInfo;
        /// <summary>
        /// Width and height snapshot taken in OnApplyingData, so OnAppliedData can tell whether the
        /// applied properties changed the size.
        /// </summary>
        private Vector2 size;
        /// <summary>
        /// Height divided by width of the 2D bounding box, used by Reshape to keep the aspect
        /// ratio; it is not serialized and Reshape recomputes it on each call.
        /// </summary>
        private double ratio;
        /// <summary>
        /// Offset added to the model position in CreateVisuObject; only the vertical-stack branch
        /// resets and accumulates it.
        /// </summary>
        private Vector3 rep3DOffset = new Vector3();
        /// <summary>
        /// Fixed z height recorded in OnApplyingData after the base class has applied the new data.
        /// </summary>
        private double oldPosZ;
        /// <summary>
        /// For multi-sockets, the signed x distance of a steep line in the symbol from the
        /// bounding-box centre; it is kept by the copy constructor and serialized.
        /// </summary>
        private double offsetCenter;
        #endregion

        #region Constructors 
        /// <summary>
        /// Either scales the given vector objects to the property size or copies their size into
        /// the properties, then computes the socket offset; the object3D string only decides
        /// whether a 3D model is built, and the model path itself comes from the properties.
        /// </summary>
        public PowerSymbol(Document doc, V2DObjectList v2DObjectList, string symbolFile, PowerSymbolType powerSymbolType, BRoom parentRoom, PowerSymbolProperties powerSymbolProperties, string object3D, bool scaleToProps = false) 
            : base(doc, v2DObjectList, symbolFile, powerSymbolProperties)
        {
            // The type is readonly, so it can only be set in the constructors.
            type = powerSymbolType;
            if (parentRoom != null)
            {
                // A non-null parent room becomes a reference of this symbol; with null no room is
                // linked.
                AddReferenceTo(parentRoom);
            }

            PowerSymbolProperties props = PowerProps;
            V2DBoundingBox bounds = v2DObjects.GetBoundingBox();
            // Uses the vector objects' own bounding box; with doubles a zero width gives infinity
            // or NaN here instead of an exception.
            ratio = bounds.Height / bounds.Width;
            // The scale factor fits the longer side of the vector objects to the matching
            // property. For example, bounds of 20 by 10 with a property width of 40 give a factor
            // of 2 and a new size of 40 by 20.
            if (scaleToProps)
            {
                // Adapt size, in case the original v2d objects are much too big/small
                double ratio;
                if (bounds.Width < bounds.Height)
                {
                    ratio = props.Height / bounds.Height;
                }
                else
                {
                    ratio = props.Width / bounds.Width;
                }
                // Runs without undo, and Reshape may still adjust one side when the properties
                // keep the aspect ratio.
                Reshape(bounds.Width * ratio, bounds.Height * ratio, false);
            }
            else
            {
                // Without scaling, the properties take over the actual size of the vector objects,
                // so width and height match the drawing.
                props.Width = bounds.Width;
                props.Height = bounds.Height;
            }
            
            // Needs the bounds taken before any reshape, because it measures lines against the
            // bounding box min x and width.
            CalculateXOffsetForSockets(bounds);
            if (!string.IsNullOrEmpty(object3D))
            {
                // Builds the model at once only when a model name was passed; otherwise
                // Insert3DRep or Insert2DRep builds it on demand.
                CreateVisuObject();
            }
        }

        /// <summary>
        /// Only the Socket2, Socket3 and Socket4 types are measured; other types leave offsetCenter
        /// unchanged.
        /// </summary>
        private void CalculateXOffsetForSockets(V2DBoundingBox bounds)
        {
            if (type == PowerSymbolType.Socket2 ||
                type == PowerSymbolType.Socket3 ||
                type == PowerSymbolType.Socket4)
            {
                // If several steep lines exist, the last one in list order sets the value; with
                // none, offsetCenter keeps its earlier value.
                foreach (V2DObject v2d in v2DObjects)
                {
                    V2DLine line = v2d as V2DLine;
                    if (line != null)
                    {
                        // A slope above 10000 treats the line as vertical in practice.
                        if (line.Line.Slope > 10000)
                        {
                            // The distance from the left edge minus half the width gives the
                            // signed offset from the centre. For example, min x 0, width 30 and a
                            // line at x 10 give 10 - 15 = -5.
                            offsetCenter = Util.Abs(line.Line.p1.x - bounds.min.x) - bounds.Width / 2;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copy constructor
        /// </summary>
        public PowerSymbol(PowerSymbol source)
            : base(source) 
        {
            // The copy gets its own wall info object, so later index or link changes on one symbol
            // do not alter the other's wall info.
            type = source.PowerSymbolType;
            if (source.wallInfo != null)
            {
                wallInfo = new PowerSymbolWallInfo(source.WallInfo);
            }
            // The 3D node, size snapshot and stacking offset are not copied, so the copy builds
            // its own model when it is first inserted.
            placed = source.placed;
            ratio = source.ratio;
            offsetCenter = source.offsetCenter;
            // Pos3D is copied as a new vector instead of shared, so moving one symbol's 3D
            // position leaves the other's unchanged.
            if (source.Pos3D != null)
                Pos3D = new Vector2(source.Pos3D);
        }

        /// <summary>
        /// Constructor for deserialization
        /// </summary>
        protected PowerSymbol(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Keys must match those written in GetObjectData; if one read throws, the fields after
            // it keep their default values and the error is only logged.
            try
            {
                // The enum is stored boxed and read back through the Int32 conversion before the
                // cast.
                type = (PowerSymbolType)info.GetInt32("PowerSymbolType");
                // A stored null, or a value of another type, leaves wallInfo null, which means the
                // symbol is not on a wall.
                wallInfo = info.GetValue("wallInfo", typeof(PowerSymbolWallInfo)) as PowerSymbolWallInfo;
                Pos3D = (Vector2)info.GetValue("Pos3D", typeof(Vector2));
                placed = info.GetBoolean("isPlaced");
                offsetCenter = info.GetDouble("offsetCenter");
            }
            catch (Exception ex)
            {
                // Logging replaces the exception, so a partly read symbol is still created and
                // used.
                Logging.Log(this, "PowerSymbol deserialization", ex, LoggingType.Error);
            }
        }
        #endregion

        // Properties
        #region Properties

        public PowerSymbolType PowerSymbolType => type;

        /// <summary>
        /// Property says whether object is placed (true) or if it has to be placed (false)
        /// </summary>
        public bool IsPlaced
        {
            // Plain flag access, with no side effect on the 3D model; the next Insert3DRep call
            // reads it.
            get { return placed; }
            set { placed = value; }
        }

        /// <summary>
        /// Changes additional information about the wall
        /// </summary>
        /// <param name="otherSymbol">Other symbol that is added</param>
        /// <param name="reason"></param>
        /// <param name="otherIndex">Indez in your fellow's structure</param>
        /// <remarks>Depending on the reason different changes are done.
        /// In case of adding: other symbol is added to the list and its index is set
        /// to the other symbols index. All indices of all items in our list with an
        /// different symol are increased by 1, then our items index is increased by 1.
        /// In case of deleting: the item is removed and all indices are decreased by one.
        /// In case of size change: nothing is done (indices are not changed, thous sizes
        /// are not taken into account.</remarks>
        public void ChangeWallInfo(PowerSymbol otherSymbol, PowerSymbolChangeReason reason, int otherIndex)
        {
            // Without wall info on this symbol nothing happens, and otherSymbol is left untouched
            // as well.
            if (wallInfo == null)
            {
                return;
            }

            // Only a size change starts with rearranging set; AddVertical and Delete turn it on
            // when they shift this symbol's index.
            bool rearrange = (reason == PowerSymbolChangeReason.SizeChanged);
            switch (reason)
            {
                // Adding into a horizontal row: the group is marked horizontal and positions along
                // the wall are recomputed afterwards.
                case PowerSymbolChangeReason.AddHorizontal:
                    wallInfo.Vertical = false;
                    // Both distances run from this symbol's translation to the two wall ends.
                    double dist1 = transformation.ExtractTranslate().GetDistanceTo(new Vector3(wallInfo.Seg.p1));
                    double dist2 = transformation.ExtractTranslate().GetDistanceTo(new Vector3(wallInfo.Seg.p2));
                    // refPos becomes the wall end nearer to this symbol and dist1 its distance.
                    // For example, 2 from p1 and 5 from p2 give refPos p1 and dist1 2.
                    Vector2 refPos = (dist1 < dist2) ? wallInfo.Seg.p1 : wallInfo.Seg.p2;
                    if (dist1 > dist2)
                        dist1 = dist2;

                    // The other symbol gets wall info on the same segment, using its own fixed z
                    // height, before it is compared and indexed.
                    if (otherSymbol.WallInfo == null)
                    {
                        otherSymbol.wallInfo =
                            new PowerSymbolWallInfo(wallInfo.Seg, otherSymbol.PowerProps.FixedPosition.z);
                    }
                    // If the other symbol is nearer to that wall end than this one, it takes this
                    // symbol's index, and this symbol and every member with a higher index move up
                    // by one. For example, with members at 0, 1 and 2 and this one at 1, the other
                    // gets 1, this one 2 and the former 2 becomes 3.
                    if (otherSymbol.transformation.ExtractTranslate().GetDistanceTo(new Vector3(refPos)) < dist1)
                    {
                        int tmpIndex = wallInfo.Index;
                        otherSymbol.wallInfo.Index = tmpIndex;
                        wallInfo.Index = tmpIndex + 1;
                        foreach (Guid otherItemGuid in wallInfo.OtherSymbols)
                        {
                            // A null Foil, or a GUID missing from its list, gives null, and that
                            // member is skipped.
                            PowerSymbol psym = Foil?.BaseObjectList[otherItemGuid] as PowerSymbol;
                            if (psym != null)
                            {
                                if (psym.wallInfo.Index > tmpIndex)
                                    psym.wallInfo.Index++;

                                // Each existing member and the new symbol are linked both ways.
                                psym.wallInfo.OtherSymbols.Add(otherSymbol.ObjectGuid);
                                otherSymbol.wallInfo.OtherSymbols.Add(psym.ObjectGuid);
                            }
                        }
                    }
                    if (otherSymbol.WallInfo == null)
                    {
                        otherSymbol.wallInfo =
                            new PowerSymbolWallInfo(wallInfo.Seg, otherSymbol.PowerProps.FixedPosition.z);
                    }
                    // Whatever index the branch above assigned, the other symbol ends up with the
                    // caller's otherIndex.
                    otherSymbol.wallInfo.Index = otherIndex;
                    // The Contains checks keep repeated calls from adding the two direct links
                    // twice.
                    if (!otherSymbol.wallInfo.OtherSymbols.Contains(ObjectGuid))
                        otherSymbol.wallInfo.OtherSymbols.Add(ObjectGuid);
                    if (!wallInfo.OtherSymbols.Contains(otherSymbol.ObjectGuid))
                        wallInfo.OtherSymbols.Add(otherSymbol.ObjectGuid);
                    otherSymbol.wallInfo.Vertical = false;

                    // Recomputes the Pos3D of every row member, now including the new symbol.
                    CalculateXOffsetForSockets(otherSymbol);
                    break;
                // Adding into a vertical stack: a member at or above the insertion index moves up
                // one place and must be moved away from the wall.
                case PowerSymbolChangeReason.AddVertical:
                    wallInfo.Vertical = true;
                    // For example, this symbol at index 2 and otherIndex 1 makes this symbol index
                    // 3.
                    if (wallInfo.Index >= otherIndex)
                    {
                        wallInfo.Index++;
                        rearrange = true;
                    }

                    // The new symbol takes this symbol's vertical flag and segment values, and
                    // starts one full symbol height further from the wall than this symbol.
                    if (otherSymbol.WallInfo == null)
                    {
                        otherSymbol.wallInfo = new PowerSymbolWallInfo(wallInfo.Seg, otherSymbol.PowerProps.FixedPosition.z);
                    }
                    otherSymbol.wallInfo.Vertical = wallInfo.Vertical;
                    otherSymbol.wallInfo.Index = otherIndex;
                    otherSymbol.wallInfo.Seg.CopyValuesFrom(wallInfo.Seg);
                    otherSymbol.wallInfo.Distance = wallInfo.Distance + v2DObjects.GetBoundingBox().Height;
                    if (!otherSymbol.wallInfo.OtherSymbols.Contains(ObjectGuid))
                        otherSymbol.wallInfo.OtherSymbols.Add(ObjectGuid);

                    // So Sockets are placed correctly next to each other
                    BBox2 otherBounds = otherSymbol.V2DObjects.GetBoundingBox();
                    foreach (V2DObject v2d in otherSymbol.V2DObjects)
                    {
                        V2DLine line = v2d as V2DLine;
                        if (line != null)
                        {
                            if (line.Line.Slope > 10000)
                            {
                                double ownDist = Util.Abs(line.Line.p1.x - otherBounds.min.x);
                                otherSymbol.WallInfo.OffsetAsWallGroup = otherBounds.Width/2 - ownDist;
                                // The shift, made without undo, uses the negated OffsetAsWallGroup
                                // of this symbol, not the value just set on the other symbol.
                                otherSymbol.Move(new Vector3(-wallInfo.OffsetAsWallGroup, 0, 0), false);
                            }
                        }
                    }

                    // Every existing member except this one gets a link to the new symbol, and the
                    // new symbol a link back; members that already know it are skipped.
                    foreach (Guid otherItemGuid in wallInfo.OtherSymbols)
                    {
                        PowerSymbol psym = Foil?.BaseObjectList[otherItemGuid] as PowerSymbol;
                        if (psym != null && psym != this && !psym.wallInfo.OtherSymbols.Contains(otherSymbol.ObjectGuid))
                        {
                            psym.wallInfo.OtherSymbols.Add(otherSymbol.ObjectGuid);
                            if (!otherSymbol.wallInfo.OtherSymbols.Contains(psym.ObjectGuid))
                                otherSymbol.wallInfo.OtherSymbols.Add(psym.ObjectGuid);
                        }
                    }

                    // This symbol is linked last, so the loop above does not treat the new symbol
                    // as an existing member.
                    if (!wallInfo.OtherSymbols.Contains(otherSymbol.ObjectGuid))
                        wallInfo.OtherSymbols.Add(otherSymbol.ObjectGuid);
                    break;
                // Deleting: members above the removed index move down one place, and vertical
                // members are moved.
                case PowerSymbolChangeReason.Delete:
                    // Index 0 never decrements. For example, with members 0 to 3 and index 1
                    // removed, 2 becomes 1 and 3 becomes 2.
                    if (wallInfo.Index > 0 && wallInfo.Index >= otherIndex)
                    {
                        wallInfo.Index--;
                        if (wallInfo.Vertical)
                            rearrange = true;
                    }
                    // Removes the deleted symbol's GUID from every linked member, then from this
                    // list, and clears the deleted symbol's own links.
                    foreach (Guid thisGuid in wallInfo.OtherSymbols)
                    {
                        PowerSymbol f = Document.FindBaseObjectByGuid(thisGuid) as PowerSymbol;
                        if (f != null && f.wallInfo.OtherSymbols.Contains(otherSymbol.ObjectGuid))
                            f.wallInfo.OtherSymbols.Remove(otherSymbol.ObjectGuid);
                    }
                    if (wallInfo.OtherSymbols.Contains(otherSymbol.ObjectGuid))
                        wallInfo.OtherSymbols.Remove(otherSymbol.ObjectGuid);
                    otherSymbol.WallInfo.OtherSymbols.Clear();
                    otherSymbol.wallInfo.Vertical = false;
                    break;
                // A size change alters no index here; rearranging happens only because it was set
                // at the start.
                case PowerSymbolChangeReason.SizeChanged:
                    break;
            }

            // Changing size, that does not indicate, that position has to be changed.
            if (rearrange)
            {
                // The distance from the wall is half this symbol's height plus the full heights of
                // all members with a lower index. For example, an own height of 8 and lower
                // members of 10 and 6 give 4 + 16 = 20.
                wallInfo.Distance = v2DObjects.GetBoundingBox().Height/2;
                foreach (Guid thisGuid in wallInfo.OtherSymbols)
                {
                    PowerSymbol f = Document.FindBaseObjectByGuid(thisGuid) as PowerSymbol;
                    if (f != null)
                    {
                        if (f.WallInfo.Index < wallInfo.Index)
                            wallInfo.Distance += f.V2DObjects.GetBoundingBox().Height;
                    }
                }

                // We do not move it along the wall normal, but along the intersecting line
                // because of 45° walls.
                Vector2 p1 = new Vector2(transformation.ExtractTranslate());
                // The line runs from the foot point on the wall to the current centre and is
                // lengthened at the centre end until its length equals Distance. A centre lying on
                // the wall gives a zero move.
                Vector2 p2 = wallInfo.Seg.PerpendicularPoint(p1);
                Line2 moveing = new Line2(p2, p1);
                if (moveing.Length > 0.00001)
                    moveing.Extend(0, wallInfo.Distance - moveing.Length);
                // The symbol is taken out of the view manager before the move and inserted again
                // after it, so the view holds it at its new position; the move itself creates
                // undo.
                Document.ViewManRemove(this, false);
                Move(new Vector3(moveing.p2) - transformation.ExtractTranslate(), true);
                Document.ViewManInsert(this, false);

                // The stored distance is measured again from the actual position, so it matches
                // the real placement rather than the target value.
                p1 = new Vector2(transformation.ExtractTranslate());
                p2 = wallInfo.Seg.PerpendicularPoint(p1);
                wallInfo.Distance = p1.GetDistanceTo(p2);
            }
            // Restacks the heights of the whole group, sorted by index, whenever the group is
            // vertical.
            if (WallInfo.Vertical)
            {
                List<PowerSymbol> symbols = new List<PowerSymbol> { this };
                foreach (Guid thisGuid in wallInfo.OtherSymbols)
                {
                    PowerSymbol f = Document.FindBaseObjectByGuid(thisGuid) as PowerSymbol;
                    if (f != null)
                    {
                        symbols.Add(f);
                    }
                }
                symbols.Sort((a, b) => a.WallInfo.Index.CompareTo(b.WallInfo.Index));

                // Moving up sockets that are above the place of the new symbol.
                double maxHeight = 0;
                // The anchor is the member with the largest fixed z height, the first one on a
                // tie; if no height is above zero, the lowest-index member is the anchor. The
                // anchor keeps its own fixed height as PositionZ.
                int index = 0;
                for (int i = 0; i < symbols.Count; i++)
                {
                    if (symbols[i].PowerProps.FixedPosition.z > maxHeight)
                    {
                        maxHeight = symbols[i].PowerProps.FixedPosition.z;
                        index = i;
                    }
                }
                symbols[index].WallInfo.PositionZ = symbols[index].PowerProps.FixedPosition.z;
                // Members above the anchor stack upward: the previous PositionZ plus half of the
                // previous member's model height plus half of this member's total height. For
                // example, 100 + 8/2 + 16/2 = 112 for a Socket2 with a model height of 8.
                for (int i = index+1; i < symbols.Count; i++)
                {
                    if (!symbols[i].PowerProps.PlaceSettings.HasFlag(PowerItemPlaceSettings.NoObject3D))
                    {
                        symbols[i].WallInfo.PositionZ = symbols[i - 1].WallInfo.PositionZ + symbols[i - 1].PowerProps.Object3DSize.z / 2 +
                                                        symbols[i].real3DSizeZ / 2;
                    }
                }
                // Members below the anchor are placed downward from their upper neighbour's
                // PositionZ. Members without a 3D object keep their PositionZ.
                for (int i = index-1; i > -1; i--)
                {
                    // For example, an anchor at 100 with a total height of 8 and a member below
                    // with a total height of 8 puts that member at 100 - 4 - 4 = 92.
                    if (!symbols[i].PowerProps.PlaceSettings.HasFlag(PowerItemPlaceSettings.NoObject3D))
                    {
                        symbols[i].WallInfo.PositionZ = symbols[i + 1].WallInfo.PositionZ - symbols[i + 1].real3DSizeZ / 2 -
                                                        symbols[i].real3DSizeZ / 2;
                    }
                }
            }
        }

        /// <summary>
        /// Number of units built into one item for the stacking height: 2 to 4 for multi-sockets, 2
        /// or 3 for multi-switches, otherwise 1.
        /// </summary>
        private int GetMultiInstalls()
        {
            switch (PowerSymbolType)
            {
                case PowerSymbolType.Socket2:
                    return 2;
                case PowerSymbolType.Socket3:
                    return 3;
                case PowerSymbolType.Socket4:
                    return 4;
                case PowerSymbolType.Switch2:
                    return 2;
                case PowerSymbolType.Switch3:
                    return 3;
                default:
                    return 1;
            }
        }

        /// <summary>
        /// Total height of a stacked item; for example, a Socket3 with a model height of 8 gives
        /// 24.
        /// </summary>
        private double real3DSizeZ => PowerProps.Object3DSize.z * GetMultiInstalls();

        /// <summary>
        /// Position of symbol along wall normal, because with diagonal walls the position changes with increasing
        /// index, maybe even decreasing. so we need to store the position instead of recalculate it everytime.
        /// </summary>
        public Vector2 Pos3D { get; set; }

        /// <summary>
        /// A new GUID makes the clone a distinct document object, while the copy constructor brings
        /// over the wall links of the source.
        /// </summary>
        public override object Clone()
        {
            PowerSymbol copy = new PowerSymbol(this) { objectGuid = Guid.NewGuid() };
            return copy;
        }

        #endregion

        #region Methods 
        public override object CloneUndo()
        {
            // Unlike Clone, no new GUID is assigned here, so the undo copy stands for the same
            // object.
            return new PowerSymbol(this);
        }

        /// <summary>
        /// The keys written here are the ones read by the deserialization constructor; ratio, size
        /// and the 3D node are not stored.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Serialize any new values for future versions of the itemssss
            base.GetObjectData(info, context);

            info.AddValue("PowerSymbolType", PowerSymbolType);
            info.AddValue("wallInfo", wallInfo);
            info.AddValue("Pos3D", Pos3D);
            info.AddValue("isPlaced", placed);
            info.AddValue("offsetCenter", offsetCenter);
        }

        /// <summary>
        /// Gets the description for this type
        /// </summary>
        /// <param name="nameCase">The case in the future laguages, where the name is used</param>
        /// <returns>The object type description</returns>
        public override string GetTypeName(TypeNameCase nameCase)
        {
            // Singular, plural and genitive come from the plug-in's resources; every other case
            // uses the base text.
            switch (nameCase)
            {
                case TypeNameCase.Singular:
                    return Resources.strPowerSymbolSingular;
                case TypeNameCase.Plural:
                    return Resources.strPowerSymbolPlural;
                case TypeNameCase.Genitive:
                    return Resources.strPowerSymbolGenitive;
                default:
                    return base.GetTypeName(nameCase);
            }
        }
        /// <summary>
        /// Returns a customized cursor depending on the mutation
        /// </summary>
        /// <returns>The cursor object</returns>
        public override Cursor GetMutationCursor(Modifications modification, Tool tool, Vector3 refPoint)
        {
            // Every modification gets the same power-item cursor, built from the tool, this symbol
            // and the reference point.
            return new CursorPowerItem(tool, this, refPoint);
        }

        /// <summary>
        /// Gets a tool to mutate this object. The tool returned is derived from the tool
        /// this object was created by. However, you have to modify the behaviour of this
        /// tool to your needs.
        /// </summary>
        /// <param name="modification">Modification to perform</param>
        /// <param name="flags">State flags to create the tool in. The tool has to choose
        /// from this state, what the user requests.</param>
        /// <returns>A Tool derived from the original creation tool.</returns>
        public override Tool GetMutationTool(Modifications modification)
        {
            ToolMove.ToolMoveFlags flags = ToolMove.ToolMoveFlags.FinishOnMouseUp; // the views' drag asks for the move tool

            if (flags.HasFlag(ToolMove.ToolMoveFlags.UndefinedMove))
                return null;

            // Move, Copy
            flags |= ToolMove.ToolMoveFlags.ConstrainedRotationToWall;

            // Move, resize and copy all use the wall-snapping move tool with rotation constrained
            // to the wall; every other modification falls back to the base tool.
            if (modification.HasFlag(Modifications.Move) ||
                modification.HasFlag(Modifications.Resize) ||
                modification.HasFlag(Modifications.Copy))
                return new WallSnapMoveTool(Document, Foil, flags, this);

            return base.GetMutationTool(modification);
        }

        public override void Delete(bool createUndoEntry)
        {
            // The base delete runs first; the wall info then removes this symbol through RemoveMe.
            base.Delete(createUndoEntry);
            if (wallInfo != null)
            {
                wallInfo.RemoveMe(this);
            }
        }

        /// <summary>
        /// Necessary, since the Draw system does not register itself
        /// the system is forced to draw in black. However, in the future it should be possible
        /// to define line properties in the layout manager.
        /// </summary>
        public override void OnDeserializationFinished()
        {
            // After loading, every vector object with line properties gets the colour stored in
            // the power properties; objects without line properties are skipped.
            base.OnDeserializationFinished();

            PowerSymbolProperties powerProps = Props as PowerSymbolProperties;
            if (powerProps != null)
            {
                foreach (V2DObject o in v2DObjects)
                {
                    if (o.LineProps != null)
                        o.LineProps.LineColor = powerProps.LineColor;
                }
            }
        }

        /// <summary>
        /// Gets the symbol properties of the item
        /// </summary>
        public override SymbolProperties Props => Properties.GetTypedObject(typeof(PowerSymbolProperties)) as PowerSymbolProperties;

        /// <summary>
        /// The setter replaces the wall info alone and does not update links held by other symbols.
        /// </summary>
        public PowerSymbolWallInfo WallInfo
        {
            get { return wallInfo; }
            set { wallInfo = value; }
        }

        /// <summary>
        /// Gets an insertion creation tool that is appropriate for this objct.
        /// </summary>
        /// <param name="name">The name of the tool in the menu list</param>
        /// <returns>Always null</returns>
        public Tool GetInsertionTool(string name)
        {
            // Returning null means no insertion tool is offered for this object.
            return null;
        }

        /// <summary>
        /// Function, that stands for building the 3D representation, if this object in the ViewMan 3D CSG tree.
        /// </summary>
        public override void Insert3DRep(ViewMan3D viewMan)
        {
            // The 3D model is inserted only for placed items whose properties allow a 3D object.
            PowerSymbolProperties powerProps = Props as PowerSymbolProperties;
            if (powerProps != null 
                && placed
                && !powerProps.PlaceSettings.HasFlag(PowerItemPlaceSettings.NoObject3D)
                && placed)
            {
                // The model is built on first use; if loading fails, node stays null and nothing
                // is inserted.
                if (node == null)
                {
                    CreateVisuObject();
                }
                if (node == null)
                {
                    return;
                }
                // Selection and highlight state are copied onto the node on each insert, so the 3D
                // view matches the plan.
                viewMan.InsertVisualizationObject(this, node);
                node.Selectable = true;
                node.Selected = objectSelected;
                node.Highlighted = objectHighlighted;
            }
        }

        /// <summary>
        /// Draw the SubModel in 2D
        /// </summary>
        /// <param name="viewMan"></param>
        public override void Insert2DRep(ViewMan2D viewMan)
        {
            // Line colours are reset from the properties on every 2D insert, so a colour change
            // shows without reloading the symbol.
            foreach (V2DObject o in v2DObjects)
            {
                if (o.LineProps != null)
                    o.LineProps.LineColor = PowerProps.LineColor;
            }
            // derived viewman
            ViewManSection vman = viewMan as ViewManSection;
            // Section views draw the 3D model as a mesh instead of the 2D symbol and build the
            // model first if needed; other 2D views use the base drawing.
            if (vman != null)
            {
                if (node == null)
                {
                    CreateVisuObject();
                }
                // create mesh object
                vman.InsertMeshObject(this, node, new LineProperties(), Torvolio.CyCore.Hatchures.HatchFillProperties.Empty, V2DObjectBehaviorFlags.All);
            }
            else
            {
                base.Insert2DRep(viewMan);
            }
        }

        public override Poly2 GetPoly2D(ViewMan2D viewMan)
        {
            // In a section view with a loaded model, the outline comes from the model; otherwise
            // the base outline of the symbol is used.
            if ((viewMan is ViewManSection) && node != null)
            {
                return Torvolio.CyCore.Graphics3D.MeshObjectHelper.GetPoly2DFromVisuObject(viewMan, node);
            }

            return base.GetPoly2D(viewMan);
        }

        public ISceneNode GetVisualizationObject()
        {
            // Null until a model has been loaded.
            return node;
        }

        /// <summary>
        /// Move this object by the translation vector specified.
        /// </summary>
        /// <param name="translation">Translation vector</param>
        /// <param name="createUndoEntry">True, if undo has to be created</param>
        public override void Move(Vector3 translation, bool createUndoEntry)
        {
            // The model follows only in x and y; its height is set in CreateVisuObject, and a
            // symbol without a model only moves in 2D.
            base.Move(translation, createUndoEntry);
            node?.TransformControl.MoveBy(translation.x, translation.y, 0);
        }

        /// <summary>
        /// Gets the bounding rectangle of the v2d objects, transformed to the item's placement.
        /// </summary>
        public override IGeo3D GeometricData
        {
            get
            {
                // The local bounding box becomes a rectangle at its minimum corner and is then
                // transformed with the full matrix, so rotation is included.
                BBox2 bounds = v2DObjects.GetBoundingBox();
                Rect3 rect = new Rect3(new Vector3(bounds.min), bounds.Width, bounds.Height);
                rect.Transform(transformation.Matrix);
                return rect;
            }
        }

        /// <summary>
        /// Gets the 2D hit polygon, that is used for collision control.
        /// </summary>
        public Poly2 Contour
        {
            get
            {
                // The same box as a polygon in world coordinates, used for collision control.
                Poly2 collisionPoly = v2DObjects.GetBoundingBox().CreatePolygon();
                collisionPoly.Transform(Transformation.Matrix);
                return (Poly2)collisionPoly;
            }
        }

        /// <summary>
        /// Gets the power symbol properties of the item.
        /// </summary>
        public PowerSymbolProperties PowerProps => Props as PowerSymbolProperties;

        /// <summary>
        /// Gets or sets the visualization object
        /// </summary>
        public ISceneNode VisuObject
        {
            // Setting the node directly bypasses loading, scaling and placement in
            // CreateVisuObject.
            get { return node; }
            set { node = value; }
        }

        /// <summary>
        /// The type counts as a socket by the "Socket" prefix of its enum name, and radiators and
        /// boilers count as sockets too.
        /// </summary>
        public bool IsSocket => Enum
            .GetName(typeof(PowerSymbolType), type)
            .StartsWith("Socket")
                                || type == PowerSymbolType.Radiator
                                || type == PowerSymbolType.Boiler;

        /// <summary>
        /// The type counts as a switch by the "Switch" prefix of its enum name.
        /// </summary>
        public bool IsSwitch => Enum
            .GetName(typeof(PowerSymbolType), type)
            .StartsWith("Switch");

        /// <summary>
        /// Only a symbol alone on a wall can change direction, and only multi-sockets,
        /// multi-switches, radiators, boilers and other prefixed types other than plain Socket and
        /// Switch; OnAppliedData applies the same test.
        /// </summary>
        public bool DirectionChangeable => wallInfo != null &&    // Item on wall
                                           wallInfo.OtherSymbols.Count == 0 &&    // No other item on wall
                                           ((IsSocket && PowerSymbolType != PowerSymbolType.Socket) ||   // Socket but not Deckenauslass 
                                            (IsSwitch && PowerSymbolType != PowerSymbolType.Switch));    // or a Switch, but not Switch

        /// <summary>
        /// Read-only access to the value set by CalculateXOffsetForSockets(V2DBoundingBox).
        /// </summary>
        public double OffsetCenter => offsetCenter;
        #endregion 
        #region protected

        protected override void OnApplyingData(ApplyingDataCancelEventArgs cancelEventArgs)
        {
            // The size is taken before the base class applies the new data, so OnAppliedData can
            // compare old and new.
            size = new Vector2(Props.Width, Props.Height);
            base.OnApplyingData(cancelEventArgs);
            // Read after the base call, so it holds the newly applied height.
            oldPosZ = PowerProps.FixedPosition.z;
        }

        protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
        {
            // Dropping the model makes the next 3D or section insert rebuild it with the new
            // properties.
            node = null;
            // Only a change above 0.00001 reshapes; for example, 20 to 20.000001 does not.
            if ((Math.Abs(size.x - Props.Width) > 0.00001 || Math.Abs(size.y - Props.Height) > 0.00001))
            {
                Reshape(Props.Width, Props.Height, true);
            }

            PowerSymbolProperties props = Props as PowerSymbolProperties;
            if (props != null)
            {
                // fileName is updated only when loading succeeds, so a failed load is tried again
                // on the next apply.
                if (fileName != props.SymbolFile)
                {
                    if (UpdateV2dObjects())
                    {
                        fileName = props.SymbolFile;
                    }
                }

                // Unless the transfer setting is Object, the symbol is passed to
                // PowerPlan.CopyPowerSymbolProps.
                if (props.TransferSettings != PowerRepTransferSettings.Object)
                {
                    PowerPlan.CopyPowerSymbolProps(this);
                }

                // A symbol alone on a wall takes its vertical flag from the horizontal property,
                // under the same type rule as DirectionChangeable.
                if (wallInfo != null && wallInfo.OtherSymbols.Count == 0)  // Item on wall and no other item on wall
                {
                    if ((IsSocket && type != PowerSymbolType.Socket) ||   // Socket but not Deckenauslass 
                        (IsSwitch && type != PowerSymbolType.Switch))    // or a Switch, but not Switch
                    {
                        wallInfo.Vertical = !props.IsHorizontal;
                    }
                }
            }
        }

        /// <summary>
        /// Loads the symbol file named in the properties against the default vector-object paths;
        /// on success it replaces all vector objects and recolours them.
        /// </summary>
        public bool UpdateV2dObjects()
        {
            PowerSymbolProperties props = Props as PowerSymbolProperties;
            if (props != null)
            {
                SymbolLoader loader = new SymbolLoader();
                V2DObjectList list = loader.Load(IOManager.IORegistry[CyFileType.V2DObject].DefaultPaths.GetAbsolutePath(props.SymbolFile));
            
                // A failed load keeps the current vector objects and returns false.
                if (list != null)
                {
                    v2DObjects.Clear();
                    v2DObjects.AddRange(list);
                    
                    foreach (V2DObject o in v2DObjects)
                    {
                        if (o.LineProps != null)
                            o.LineProps.LineColor = props.LineColor;
                    }

                    return true;
                }
            }
            return false;
        }

        #endregion
        #region private

        /// <summary>
        /// Loads, sizes and places the 3D model: otherPowerSymbols, when given, replaces the lookup
        /// of group members, and foil selects the story used for the base height.
        /// </summary>
        public void CreateVisuObject(BaseObjectCollList otherPowerSymbols = null, BFoil foil = null)
        {
            // The group node carries this object's GUID; the loaded model becomes its child, while
            // the node field holds the model itself.
            IGroupNode root = SceneManager.CreateGroupNode();

            root.GUID = ObjectGuid;
            PowerSymbolProperties powerProps = PowerProps;
            
            // With the NoObject3D setting nothing is loaded and node keeps its current value.
            if (!powerProps.PlaceSettings.HasFlag(PowerItemPlaceSettings.NoObject3D))
            {
                // translation and scale info
                Vector3 trans = new Vector3();
                Vector3 scale = new Vector3();
                Vector3 shear = new Vector3(), angle = new Vector3();
                // Only the translation and the z angle of the decomposed transform are used below.
                Matrix4.Decompose(transformation.Matrix, scale, trans, angle, shear);

                V2DBoundingBox bounds = V2DObjects.GetBoundingBox();
                
                // load item and center bounding box around root node:
                node = SceneManager.LoadSceneNode(IOManager.IORegistry[CyFileType.ModelData].DefaultPaths.GetAbsolutePath(powerProps.Object3D));

                if (node == null)
                {
                    // If the absolute path fails, the relative form of the stored name is tried;
                    // when that loads, the properties keep the relative name for later loads.
                    string triedRelative = IOManager.IORegistry[CyFileType.ModelData].DefaultPaths
                        .TryGetRelativePath(powerProps.Object3D);
                    if (triedRelative != null)
                    {
                        node = SceneManager.LoadSceneNode(IOManager.IORegistry[CyFileType.ModelData].DefaultPaths
                            .GetAbsolutePath(triedRelative));
                        if (node != null)
                        {
                            powerProps.Object3D = triedRelative;
                        }
                    }
                }

                Vector3 extends;
                if (node != null)
                {
                    // Centring makes the model's origin its centre, which the positions below
                    // assume.
                    node.HardCenterObject();

                    // extends (for box scaling):
                    extends = node.GetWorldExtends();
                    // On first load the stored size takes the model's extents; later loads scale
                    // each axis to the stored size. For example, extents 10, 4, 10 and size 8, 4,
                    // 12 scale by 0.8, 1 and 1.2.
                    if (powerProps.Object3DSize == null || powerProps.Object3DSize.NearEqual(Vector3.zeroVector))
                    {
                        powerProps.Object3DSize = new Vector3(extends);
                    }
                    else
                    {
                        if (!powerProps.Object3DSize.NearEqual(extends))
                        {
                            node.TransformControl.ScaleBy(
                                powerProps.Object3DSize.x / extends.x, 
                                powerProps.Object3DSize.y / extends.y, 
                                powerProps.Object3DSize.z / extends.z);
                            extends = node.GetWorldExtends();
                        }
                    }
                    root.AddChild(node);
                }
                else
                {
                    extends = new Vector3();
                }

                // Without a model the method stops here and node stays null.
                if (node == null)
                {
                    return;
                }

                // Center symbol on wall and set up height.
                double ownOffset = extends.y / 2 - bounds.Height / 2 - extends.y / 2;

                if (foil == null)
                    foil = Foil;
                BStory story = AECManager.GetStoryFromFoil(Document, foil);
                // The base height is the story level plus its floor height preset, or 0 when no
                // story belongs to the foil.
                double height = (story != null) ? story.Props.Level + story.Props.FloorHeightPreset : 0;
                
                if (powerProps.PlaceSettings.HasFlag(PowerItemPlaceSettings.SnapOnWall))
                {
                    if (wallInfo?.Seg != null)
                    {
                        // The line runs from the wall foot point to the symbol centre; its wall
                        // end is adjusted by the model depth and then gives the base x and y.
                        Vector2 posOnWall = wallInfo.Seg.PerpendicularPoint(new Vector2(trans));
                        Line2 moveOnWall = new Line2(posOnWall, new Vector2(trans));
                        if (moveOnWall.Length > 0.00001)
                            moveOnWall.Extend(-extends.y, 0);                        

                        if (wallInfo == null) return;
                        double height2 = PowerProps.FixedPosition.z;
                        List<PowerSymbol> symbols = new List<PowerSymbol>();
                        bool skip = false;
                        // With SnapOnOther, the members come either all from otherPowerSymbols,
                        // where an element of another type makes the cast throw, or from the
                        // document's linked members with a lower index.
                        if (powerProps.PlaceSettings.HasFlag(PowerItemPlaceSettings.SnapOnOther))
                        {
                            if (WallInfo != null)
                            {
                                if (wallInfo.Seg != null && wallInfo.OtherSymbols.Count > 0)
                                {
                                    if (otherPowerSymbols != null)
                                    {
                                        foreach (IBaseObject otherO in otherPowerSymbols)
                                        {
                                            PowerSymbol symbol = (PowerSymbol) otherO;
                                            symbols.Add(symbol);
                                        }
                                    }
                                    else
                                    { 
                                        foreach (Guid thisGuid in wallInfo.OtherSymbols)
                                        {
                                            PowerSymbol p = Document.FindBaseObjectByGuid(thisGuid) as PowerSymbol;
                                            if (p != null)
                                            {
                                                // Only the document lookup raises height2 to the
                                                // largest fixed height in the group; with
                                                // otherPowerSymbols given it stays this symbol's own
                                                // height.
                                                if (p.PowerProps.FixedPosition.z > height2)
                                                {
                                                    height2 = p.PowerProps.FixedPosition.z;
                                                }

                                                if (p.WallInfo.Index < wallInfo.Index)
                                                {
                                                    symbols.Add(p);
                                                }
                                            }
                                        }
                                    }
                                }
                            }

                            // For vertical groups the offset is rebuilt from zero by walking each
                            // lower index in turn; members without a model get one built first.
                            if (wallInfo.Vertical)
                            {
                                int index = 0;
                                rep3DOffset.CopyValuesFrom(Vector3.zeroVector);
                                while (index < wallInfo.Index)
                                {
                                    PowerSymbol p = symbols.Find(s => (s.wallInfo != null) && (s.wallInfo.Index == index));
                                    if (p != null)
                                    {
                                        if (p.node == null)
                                        {
                                            p.CreateVisuObject();
                                        }
                                        if (wallInfo.Vertical)
                                        {
                                            rep3DOffset.z += p.PowerProps.Object3DSize.z / 2 + extends.z / 2 +
                                                             wallInfo.PositionZ;
                                            if (index > 0)
                                            {
                                                rep3DOffset.z += PowerProps.Object3DSize.z;
                                            }
                                        }
                                        else
                                        {
                                            rep3DOffset.x += p.PowerProps.Object3DSize.x / 2 + extends.x / 2;
                                        }
                                    }
                                    index++;
                                }
                            }
                            else
                            {
                                // A horizontal row member with a stored Pos3D is placed there, at
                                // the story base plus height2, and skips the general placement
                                // below.
                                if (Pos3D != null)
                                {
                                    node.TransformControl.MoveTo(Pos3D.x, Pos3D.y, height + height2);
                                    skip = true;
                                }
                            }
                        }
                        // General placement: the wall-adjusted point plus the stacking offset in x
                        // and y, at the story base plus PositionZ inside a group or the fixed
                        // height when alone.
                        if (!skip) node.TransformControl.MoveTo(
                            moveOnWall.p1.x + rep3DOffset.x, 
                            moveOnWall.p1.y + rep3DOffset.y, 
                            height + (WallInfo.OtherSymbols.Count > 0 ? WallInfo.PositionZ : powerProps.FixedPosition.z));
                    }
                    else
                    {
                        // SnapOnWall without a wall segment, like the branch without SnapOnWall,
                        // uses the symbol's own position shifted by half its height and the fixed
                        // height.
                        node.TransformControl.MoveTo(trans.x, trans.y - ownOffset, height + powerProps.FixedPosition.z);
                    }
                }
                else
                {
                    node.TransformControl.MoveTo(trans.x, trans.y - ownOffset, height + powerProps.FixedPosition.z);
                }

                // The model is turned about the vertical axis through its bounding-sphere centre
                // by the plan's z angle, so it faces the same way as the symbol.
                if (wallInfo?.Seg == null || wallInfo.Seg.GetDirection().IsNegative())
                {
                    node.TransformControl.Rotate(node.WorldBounds.SphereCenter, Vector3.unitZ, angle.z);
                }
                else
                {
                    node.TransformControl.Rotate(node.WorldBounds.SphereCenter, Vector3.unitZ, angle.z);
                }
            }
        }



        /// <summary>
        /// Computes Pos3D for each member of a horizontal row, starting from the wall end nearest
        /// to any member and spacing the members by half model widths.
        /// </summary>
        private void CalculateXOffsetForSockets(PowerSymbol otherSymbol)
        {
            List<PowerSymbol> symbols = new List<PowerSymbol> {this};
            foreach (Guid thisGuid in wallInfo.OtherSymbols)
            {
                PowerSymbol symbol = Document.FindBaseObjectByGuid(thisGuid) as PowerSymbol;
                if (symbol != null)
                {
                    symbols.Add(symbol);
                }
            }

            // maxDist ends as the smallest distance from any member to either wall end, and
            // nearestPoint as that end.
            double maxDist = double.MaxValue;
            Vector2 nearestPoint = new Vector2();
            foreach (PowerSymbol s in symbols)
            {
                Vector3 vpos = s.transformation.ExtractTranslate();
                double dist = vpos.GetDistanceTo(new Vector3(wallInfo.Seg.p1));
                if (dist < maxDist)
                {
                    maxDist = dist;
                    nearestPoint.x = wallInfo.Seg.p1.x;
                    nearestPoint.y = wallInfo.Seg.p1.y;
                }
                dist = vpos.GetDistanceTo(new Vector3(wallInfo.Seg.p2));
                if (dist < maxDist)
                {
                    maxDist = dist;
                    nearestPoint.x = wallInfo.Seg.p2.x;
                    nearestPoint.y = wallInfo.Seg.p2.y;
                }
            }

            bool writeUp = false;
            // Members are ordered by distance from the nearest wall end, so each one is placed
            // after its neighbour nearer to that end.
            symbols.Sort((a, b) => new Vector2(a.transformation.ExtractTranslate()).GetDistanceTo(nearestPoint).CompareTo(new Vector2(b.transformation.ExtractTranslate()).GetDistanceTo(nearestPoint)));
            Vector2 pos = new Vector2();
            for (int i = 0; i < symbols.Count; i++)
            {
                PowerSymbol ps = symbols[i];
                if (i == 0)
                {
                    // The first member's Pos3D lies on the line from its centre to the wall, at
                    // the wall end shifted by half its model depth; pos keeps the foot point on
                    // the wall.
                    Vector2 vpos = new Vector2(ps.Transformation.ExtractTranslate());
                    pos = wallInfo.Seg.PerpendicularPoint(vpos);
                    Line2 line = new Line2(vpos, ps.wallInfo.Seg.PerpendicularPoint(vpos));
                    line.Extend(0, -ps.PowerProps.Object3DSize.y / 2);
                    ps.Pos3D = line.p2;
                    // writeUp is set when that foot point is closer to p2 than maxDist, and it
                    // picks which wall end the following spacing is measured from.
                    writeUp = pos.GetDistanceTo(wallInfo.Seg.p2) < maxDist;
                }
                else
                {
                    // Centre spacing is half the previous model width plus half of the current
                    // member's model width. For example, widths of 8 and 6 give 7.
                    double width = symbols[i - 1].PowerProps.Object3DSize.x / 2 + ps.PowerProps.Object3DSize.x / 2;

                    if (writeUp)
                    {
                        // Counting from p2, the next point on the wall lies one spacing further
                        // on; pos keeps that point on the wall, and Pos3D is set half the model
                        // depth off the wall.
                        ps.Pos3D = ps.wallInfo.Seg.CreateCollinearPoint(pos.GetDistanceTo(wallInfo.Seg.p2) - width);
                        pos.CopyValuesFrom(ps.Pos3D);
                        ps.Pos3D = ps.wallInfo.Seg.CreatePerpendicularPointInDistance(ps.Pos3D.GetDistanceTo(ps.wallInfo.Seg.p2), ps.PowerProps.Object3DSize.y / 2);
                    }
                    else
                    {
                        // Counting from p1, the next point on the wall lies one spacing further on
                        // and pos keeps it; the wall normal through it is extended both ways to
                        // find the foot of the member's centre, and Pos3D lies half the model
                        // depth from there.
                        ps.Pos3D = ps.wallInfo.Seg.CreateCollinearPoint(pos.GetDistanceTo(wallInfo.Seg.p1) + width);
                        pos.CopyValuesFrom(ps.Pos3D);
                        Vector2 pos2 = ps.wallInfo.Seg.CreatePerpendicularPointInDistance(ps.Pos3D.GetDistanceTo(ps.wallInfo.Seg.p1), ps.PowerProps.Object3DSize.y / 2);
                        Line2 line = new Line2(ps.Pos3D, pos2);
                        line.Extend(1000, 1000);
                        Vector2 vpos = new Vector2(ps.Transformation.ExtractTranslate());
                        Vector2 spos = line.PerpendicularPoint(vpos);
                        Line2 line2 = new Line2(ps.Pos3D, spos);
                        line2.Extend(-ps.PowerProps.Object3DSize.y / 2, 0);
                        ps.Pos3D = line2.p1;
                    }
                }
            }
        }
        /// <summary>
        /// Changes size
        /// </summary>
        /// <param name="newWidth">New width</param>
        /// <param name="newHeight">New height</param>
        /// <param name="undo">True if undo possible</param>
        public void Reshape(double newWidth, double newHeight, bool undo)
        {
            // The aspect ratio is taken from the current vector objects, not from the stored
            // field.
            PowerSymbolProperties props = PowerProps;
            BBox2 bounds = v2DObjects.GetBoundingBox();
            ratio = bounds.Height/bounds.Width;

            // With a fixed aspect ratio, one side is derived from the other: KeepWidth derives the
            // height, otherwise the width follows. For example, a ratio of 0.5 and a width of 40
            // give a height of 20.
            if (props.KeepAspectRatio)
            {
                if (props.KeepWidth)
                {
                    newHeight = (newWidth)*ratio;
                }
                else
                {
                    newWidth = newHeight/ratio;
                }
            }
            // Both rectangles are centred on the current translation: the first has the current
            // box size and the second the requested size.
            Vector3 oldLoc = transformation.ExtractTranslate();
            Vector3 newLoc = new Vector3(oldLoc.x - bounds.Width / 2, oldLoc.y - bounds.Height / 2, oldLoc.z);
            Vector3 oldLocation = new Vector3(oldLoc.x - newWidth / 2, oldLoc.y - newHeight / 2, oldLoc.z);
            BaseObjectEventDataReshaped eventData = new BaseObjectEventDataReshaped(new Rect3(newLoc, bounds.Width, bounds.Height), new Rect3(oldLocation, newWidth, newHeight));

            Reshape(eventData, undo);
        }

        /// <summary>
        /// Reshapes this object given the ReshapeData describing the membership of vertex
        /// indices within the main and second bounding box hull.
        /// </summary>
        /// <param name="reshapeData"></param>
        /// <param name="createUndoEntry"></param>
        public override void Reshape(BaseObjectEventDataReshaped reshapeData, bool createUndoEntry)
        {
            // After the base reshape, a symbol on a wall is moved along the line from its wall
            // foot point by half the height change, so its side facing the wall keeps its
            // distance.
            base.Reshape(reshapeData, createUndoEntry);
           
            if (wallInfo?.Seg != null)
            {
                Rect3 r1 = reshapeData.oldGeo as Rect3;
                Rect3 r2 = reshapeData.newGeo as Rect3;
                if (r1 != null && r2 != null)
                {
                    // For example, a height going from 10 to 14 moves the centre 2 further out;
                    // with a centre 5 from the wall, the near edge stays on the wall.
                    double heightChange = (r2.Height - r1.Height) / 2;
                    if (Math.Abs(heightChange) > 0.00001)
                    {
                        Vector3 vpos = Transformation.ExtractTranslate();
                        Vector2 pos = wallInfo.Seg.PerpendicularPoint(new Vector2(Transformation.ExtractTranslate()));
                        Line2 line = new Line2(pos, new Vector2(vpos));
                        line.Extend(0, heightChange);
                        // The z coordinate is kept, and the move creates undo.
                        Move(new Vector3(line.p2.x, line.p2.y, vpos.z) - vpos, true);
                    }
                }
            }
        }

        /// <summary>
        /// Returns true, if object is permitted to be modified in a certain manner
        /// </summary>
        /// <param name="modification"></param>
        /// <returns></returns>
        public override bool IsMutableBy(Modifications modification)
        {
            // Only the exact raw value 32768 is refused here; every other value, including
            // combinations, is decided by the base class.
            if ((int)modification == 32768)
                return false;
            return base.IsMutableBy(modification);
        }
        #endregion
    }
}
