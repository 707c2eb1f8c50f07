/*
 * Reads a window or door construction from an INI-style .afm file and builds a Construction from
 * it, or supplies a preview made of the file's name and a same-named bitmap. Load reads the
 * general section first. It then reads the axes that form the raster, then the numbered dimension
 * sections, then picks the overall width and height out of those dimensions, then the frame, and
 * finally each numbered casement section with its type-specific extras. This order matters because
 * frame dimensions and mullions address raster nodes and the raster size, which exist only once
 * the axes are read. Lengths in the file, which the defaults describe in centimetres, are scaled
 * by 0.01 as they are read, and any exception during Load is logged and turns the result into
 * null.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;

using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo.IO;

using BrivelinLogging = Torvolio.PrilaZo.Logging;

namespace Brivelin.PlugIns.OpeningConstruction {
    /// <summary>
    /// Class for loading Window Construction Files (*.afm)
    /// </summary>
    public class AfmFileLoader : ILoaderPreviewProvider, ILoader, IConstructionLoader {

        #region [Section Names]

        /// <summary>
        /// These section and key strings must match the file text exactly, since every lookup
        /// passes them straight to the IniFile.
        /// </summary>
        private const string sectGeneral    = "Allgemeines";
        private const string sectAxes       = "Achsen";
        
        #endregion

        #region [Key Names]

        private const string keyName        = "Name";
        private const string keyBRH         = "BRH";
        private const string keyTuer        = "Tuer";

        private const string keyMasz        = "Masz";
        private const string keyLaenge      = "Laenge";
        /// <summary>
        /// Same text as keyNode; keyKnoten builds the numbered node keys of dimension sections,
        /// keyNode those of casement sections.
        /// </summary>
        private const string keyKnoten      = "Knoten";
        private const string keyFixed       = "Fixed";

        /// <summary>
        /// Used as a section name, not a key: the outer frame and its Z elements are read from a
        /// section with this name.
        /// </summary>
        private const string keyRahmen      = "Rahmen";
        private const string keyRahmendicke = "Rahmendicke";
        private const string keyRahmDefaults= "RahmenDefaults";

        private const string keyFluegel     = "Fluegel";
        private const string keyTyp         = "Typ";
        private const string keyZOffset     = "Z-Versatz";
        private const string keyNode        = "Knoten";
        private const string keyNodeAL      = "KnotenAL";
        private const string keyNodeAR      = "KnotenAR";
        private const string keyWithFrame   = "Mit Rahmen";
        private const string keyOeffSeite   = "OeffSeite";
        private const string keyGangart     = "Gangart";
        private const string keyHinge       = "Anschlag";
        private const string keyOpensFirst  = "ZuerstAufgehend";
        private const string keyDoorElement = "TuerElem";

        private const string keyKorbbogen   = "Korbbogen";
        private const string keyArchTop     = "Stich";
        private const string keyArchBottom  = "Stich unten";
        private const string keyMirrored    = "Gespiegelt";

        private const string keyWidth       = "Breite";
        private const string keyHeight      = "Hoehe";

        #endregion

        #region [Defaults]

        /// <summary>
        /// Flag and parapet height for the BRH key; a zero flag leaves the parapet height switched
        /// off.
        /// </summary>
        private static readonly double[] DefGeneral = {0, 0};
        /// <summary>
        /// Default passed to GetValue for an axis field; after the 0.01 scale it gives 1.0.
        /// </summary>
        private static readonly double DefAxLength  = 100;

        /// <summary>
        /// Default Laenge pair; after scaling it gives 1.0 and 0.4.
        /// </summary>
        private static readonly double[] DefParameter = new double[]{100, 40};
        /// <summary>
        /// Only two entries, so a node key that falls back to this never marks a dimension as a
        /// frame dimension, and the node is index (0,0).
        /// </summary>
        private static readonly double[] DefParameterNode = new double[]{0, 0};


        /// <summary>
        /// default value of a frame: 4 cm
        /// </summary>
        private static readonly double DefFrameDepth = 4;
        /// <summary>
        /// default values of a frame: 7 cm width and no offset to inside/ outside
        /// </summary>
        private static readonly double[] DefFrame = new double[] {7, 0, 0, 0, 0, 0};

        /// <summary>
        /// Default type pair (1,1), which makes a casement section without a Typ key a rectangular
        /// casement.
        /// </summary>
        private static readonly double[] DefCasement = new double[]{1, 1};

        /// <summary>
        /// Two zeros, so a missing X or Y corner key of a polygon casement gives a zero
        /// translation.
        /// </summary>
        private static readonly double[] DefComplexBranch = new double[2];

        /// <summary>
        /// Zero depth offset when Z-Versatz is absent.
        /// </summary>
        private static readonly double DefZOffset = 0;

        /// <summary>
        /// Two zeros, so a missing casement node key puts that node at raster index (0,0).
        /// </summary>
        private static readonly double[] DefFlag = new double[2];

        #endregion

        /// <summary>
        /// Built once in the constructor with the single .afm entry and returned as is by
        /// SupportedFileTypes.
        /// </summary>
        private readonly FileTypeDescriptionList m_fileTypes;

        #region [constructor]
        /// <summary>
        /// constructor
        /// </summary>
        public AfmFileLoader() {
            m_fileTypes = new FileTypeDescriptionList(1);
            m_fileTypes.Add(
                        new FileTypeDescription(
                            ResourceHelper.GetString("strAfmFileDescription"),
                            ".afm"));

        }
        #endregion

        #region [IPlugIn Members]

        /// <summary>
        /// Name of the PlugIn
        /// </summary>
        // <value>name</value>
        public virtual string Name {
            get {
                return "ArCon Window Construction Loader";
            }
        }
        #endregion

        #region [ILoader Members]

        /// <summary>
        /// List with the file types the loader supports
        /// </summary>
        // <value>list</value>
        public virtual FileTypeDescriptionList SupportedFileTypes {
            get {
                return m_fileTypes;
            }
        }

        /// <summary>
        /// Create additional necessary information
        /// of file for Preview
        /// </summary>
        /// <param name="file">file name</param>
        /// <returns>PreviewInfo information</returns>
        public PreviewInfo CreatePreviewInfo(string file) {
            // A missing file gives null rather than a preview; no exception handling surrounds the
            // INI read here, unlike the bitmap load below.
            if(!File.Exists(file)) {
                return null;
            }
            // read window construction file
            IniFile afmfile = new IniFile();
            afmfile.Read(file);
            string name = afmfile.GetValue(AfmFileLoader.sectGeneral, 
                                           AfmFileLoader.keyName, string.Empty);
            // The preview picture is a bitmap beside the .afm file with the same base name, so
            // door1.afm looks for door1.bmp; a missing or unreadable bitmap only leaves the image
            // null, and the preview is still returned with the file's name, or an empty one.
            string bmpfile = Path.ChangeExtension(file, ".bmp");
            Image img = null;
            try {
                if(File.Exists(bmpfile)) {
                    img = Image.FromFile(bmpfile);
                }
            } catch(Exception ex) {
                BrivelinLogging.Log(this,"CreatePreviewInfo", ex, LoggingType.Error);
            }
            return new PreviewInfo(name, 
                ResourceHelper.GetString("strAfmFileDescription"), img);
        }

        /// <summary>
        /// Load AEC Object from a file
        /// </summary>
        /// <param name="fileName">name of the file</param>
        /// <returns>loaded object</returns>
        public virtual Construction Load(string fileName) {
            // Every failure inside, including an index past the end of a value list that is too
            // short, is logged and yields null, so callers get either a whole Construction or
            // nothing.
            try {
                if(!File.Exists(fileName)) {
                    return null;
                }
                // read window construction file
                IniFile afmfile = new IniFile();
                afmfile.Read(fileName);

                // Is the opening a door?
                bool isDoor = false;
                // The door flag is read only when the Tuer key exists; otherwise the Construction
                // is created as a window.
                if(afmfile.KeyExists(AfmFileLoader.sectGeneral, 
                                     AfmFileLoader.keyTuer)) {
                    isDoor = afmfile.GetValue(AfmFileLoader.sectGeneral, 
                                              AfmFileLoader.keyTuer, false);
                }

                // create window construction
                Construction newAEC = new Construction(isDoor);

                // The name the constructor assigned stays when the file has no Name key.
                newAEC.Name = afmfile.GetValue(AfmFileLoader.sectGeneral, 
                                               AfmFileLoader.keyName, newAEC.Name);
                double[] v = afmfile.GetValues(AfmFileLoader.sectGeneral, 
                                AfmFileLoader.keyBRH, AfmFileLoader.DefGeneral);
                // BRH holds a flag and a height; with fewer than two values the parapet settings
                // stay as the constructor left them. Example: "1,90" sets UseParapetHeight true
                // and ParapetHeight 90.
                if (v.Length >= 2) {
                    newAEC.UseParapetHeight = v[0] != 0;
                    newAEC.ParapetHeight = v[1];
                }

                //*** section "Axes"
                LoadAxes(afmfile, newAEC);
                //*** sections "Maszx"
                LoadParameters(afmfile, newAEC);
                //*** overall width and height
                AlignHeightAndWidth(newAEC);
                //*** parametrized profile widths/ frame
                LoadFrame(afmfile, newAEC);

                //*** Sections "Fluegelx"
                int i = 1;
                // Casement sections are Fluegel1, Fluegel2 and so on; reading stops at the first
                // missing number, so a gap hides every later section.
                string sectFluegel = string.Concat(AfmFileLoader.keyFluegel, i);
                while(afmfile.SectionExists(sectFluegel)) {
                    // The Typ pair picks the casement class: (1,1) rectangle, (1,2) polygon, (2,3)
                    // semicircular arch, (3,4) circle, (5,6) rectangular arch, (4,5) semicircular
                    // half arch, (6,7) rectangular half arch. Any other pair, or fewer than two
                    // values, skips the section, but the counter still moves on.
                    double[] type = 
                        afmfile.GetValues(sectFluegel,
                                          AfmFileLoader.keyTyp,
                                          AfmFileLoader.DefCasement);
                    if (type.Length >= 2) {
                        Casement newCasement = null;
                        if (type[0] == 1 && type[1] == 1) {
                            newCasement = new CasementRectangle(newAEC);
                        } else if (type[0] == 1 && type[1] == 2) {
                            newCasement = new CasementPolygon(newAEC);
                        } else if (type[0] == 2 && type[1] == 3) {
                            newCasement = new CasementArch(newAEC, ArchType.Semi);
                        } else if (type[0] == 3 && type[1] == 4) {
                            newCasement = new CasementCircle(newAEC);
                        } else if (type[0] == 5 && type[1] == 6) {
                            newCasement = new CasementArch(newAEC, ArchType.Rectangular);
                        } else if (type[0] == 4 && type[1] == 5) {
                            newCasement = new CasementArchHalf(newAEC, ArchType.Semi);
                        } else if (type[0] == 6 && type[1] == 7) {
                            newCasement = new CasementArchHalf(newAEC, ArchType.Rectangular);
                        }
                        if (newCasement != null) {
                            // Common settings and the casement's Z elements are loaded first; the
                            // type checks below then add polygon corners, arch rises or mirroring.
                            LoadCasement(afmfile, sectFluegel, newAEC, newCasement);
                            if(newCasement is CasementPolygon) {
                                LoadPolyCasement(afmfile, sectFluegel,
                                                 newCasement as CasementPolygon);
                            }
                            if(newCasement is CasementArch) {
                                LoadCasementArch(afmfile, sectFluegel,
                                                 newCasement as CasementArch);
                            }
                            if(newCasement is CasementArchHalf) {
                                LoadCasementArchHalf(afmfile, sectFluegel,
                                                 newCasement as CasementArchHalf);
                            }
                            newAEC.Casements.Add(newCasement);
                        }
                    }
                    i++;
                    sectFluegel = string.Concat(AfmFileLoader.keyFluegel, i);
                }
                // Called once, after all casements are in the list.
                newAEC.ValidateElementNames();
                return newAEC;
            } catch(Exception e) {
                BrivelinLogging.Log(this, "Load", e.ToString(), 
                                           LoggingType.Error);
                return null;
            }
        }

        #region [LoadFiles]


        /// <summary>
        /// Axis lengths come from X1, X2 ... and Y1, Y2 ... in the Achsen section, each scaled by
        /// 0.01 and appended to the raster fields; each sequence ends at its first missing index.
        /// Example: X1=60, X2=80 gives x fields 0.6 and 0.8. Load runs this first because
        /// dimensions and frame elements address raster nodes.
        /// </summary>
        private static void LoadAxes(IniFile afmfile, Construction aec) {
            int i = 1;
            string axX = string.Format("X{0}", i);
            while(afmfile.KeyExists(AfmFileLoader.sectAxes, axX)) {
                aec.Raster.FieldsX.Add(
                    afmfile.GetValue(AfmFileLoader.sectAxes, 
                                     axX, AfmFileLoader.DefAxLength) 
                    * 0.01);
                i++;
                axX = string.Format("X{0}", i);
            }
            i = 1;
            string axY = string.Format("Y{0}", i);
            while(afmfile.KeyExists(AfmFileLoader.sectAxes, axY)) {
                aec.Raster.FieldsY.Add(
                    afmfile.GetValue(AfmFileLoader.sectAxes, 
                                     axY, AfmFileLoader.DefAxLength) 
                    * 0.01);
                i++;
                axY = string.Format("Y{0}", i);    
            }
        }

        /// <summary>
        /// Turns each Masz section (Masz1, Masz2, ... up to the first gap) into a dimension
        /// parameter added to the construction. Knoten1 and Knoten2 give two raster node indices,
        /// and Knoten3 an optional third. A node entry with four or more values also carries an x
        /// and y offset and makes the parameter a frame dimension (ParameterFrame); otherwise it is
        /// a raster dimension (ParameterRaster).
        /// </summary>
        private static void LoadParameters(IniFile afmfile, Construction aec) {
            int i = 1;
            string sectMasz = string.Concat(AfmFileLoader.keyMasz, i);
            while(afmfile.SectionExists(sectMasz)) {
                // A missing Name gives Param plus the section number, e.g. Param3 for Masz3.
                string name = afmfile.GetValue(sectMasz, AfmFileLoader.keyName, 
                                               string.Concat("Param", i));
                // Laenge must hold at least two values; the first is passed as an absolute length,
                // and the second keeps a sign that is adjusted below.
                double[] laenge = 
                    afmfile.GetValues(sectMasz, AfmFileLoader.keyLaenge, 
                                      AfmFileLoader.DefParameter);
                int nodeX0;
                int nodeY0;
                int nodeX1;
                int nodeY1;
                // Minus one marks that no third node was given.
                int nodeX2 = -1;
                int nodeY2 = -1;
                bool isFrame = false;
                double xOffset = 0;
                double yOffset = 0;

                double[] node = 
                    afmfile.GetValues(sectMasz, AfmFileLoader.keyKnoten +"1",
                                      AfmFileLoader.DefParameterNode);
                // Convert.ToInt32 rounds to the nearest integer, with halves going to the even
                // one, so 2.5 gives 2.
                nodeX0 = Convert.ToInt32(node[0]);
                nodeY0 = Convert.ToInt32(node[1]);
                // When several node keys carry offsets, the last one read wins.
                if (node.Length >= 4) {
                    xOffset = node[2] * 0.01;  
                    yOffset = node[3] * 0.01;  
                    isFrame = true;
                }
                node = 
                    afmfile.GetValues(sectMasz, AfmFileLoader.keyKnoten +"2",
                                      AfmFileLoader.DefParameterNode);
                nodeX1 = Convert.ToInt32(node[0]);
                nodeY1 = Convert.ToInt32(node[1]);
                if (node.Length >= 4) {
                    xOffset = node[2] * 0.01;  
                    yOffset = node[3] * 0.01;  
                    isFrame = true;
                }
                bool threeNodes = 
                    afmfile.KeyExists(sectMasz, AfmFileLoader.keyKnoten +"3");
                if(threeNodes) {
                    node = 
                        afmfile.GetValues(sectMasz,AfmFileLoader.keyKnoten +"3", 
                                          AfmFileLoader.DefParameterNode);
                    nodeX2 = Convert.ToInt32(node[0]);
                    nodeY2 = Convert.ToInt32(node[1]);
                    if (node.Length >= 4) {
                        xOffset = node[2] * 0.01;  
                        yOffset = node[3] * 0.01;  
                        isFrame = true;
                    }

                }
                Parameter newAecMasz;
                // For frame dimensions the sign of the second Laenge value comes from the offset
                // direction and from whether the first node lies on index 0. With no x offset it
                // is negative when the y offset is negative and nodeX0 > 0, or when the y offset
                // is not negative and nodeX0 is 0. With an x offset it is negative when that
                // offset is negative and nodeY0 is 0, or when it is positive and nodeY0 > 0.
                // Example: offsets (0, -5), nodeX0 = 2 and Laenge 100,40 give -0.4.
                if (isFrame) {
                    bool neg;
                    if (Util.NearZero(xOffset)) {
                        if (yOffset < 0) {
                            neg = (nodeX0 > 0);
                        } else {
                            neg = (nodeX0 == 0);
                        }
                    } else {
                        if (xOffset < 0) {
                            neg = (nodeY0 == 0);
                        } else {
                            neg = (nodeY0 > 0);
                        }
                    }
                    if(neg && laenge[1] > 0) {
                        laenge[1] *= -1;
                    } else if(!neg && laenge[1] < 0) {
                        laenge[1] *= -1;
                    }
                    newAecMasz =  new ParameterFrame(
                        aec, name, nodeX0, nodeY0, nodeX1, nodeY1,
                        nodeX2, nodeY2, Util.Abs(laenge[0] 
                                * 0.01) , 
                        laenge[1] * 0.01);
                    // The frame position is the first node's raster point shifted by the offsets,
                    // and the raster's size at this moment is kept as the reference size, so the
                    // axes must already be loaded.
                    Vector2 refPoint = aec.Raster.GetRasterPoint(nodeX0, nodeY0);
                    ((ParameterFrame)newAecMasz).FramePos.x = refPoint.x + xOffset;
                    ((ParameterFrame)newAecMasz).FramePos.y = refPoint.y + yOffset;
                    ((ParameterFrame)newAecMasz).RefSize.x = aec.Raster.Width;
                    ((ParameterFrame)newAecMasz).RefSize.y = aec.Raster.Height;
                } else {
                    newAecMasz = 
                        new ParameterRaster(aec, name, nodeX0, nodeY0, nodeX1, 
                                            nodeY1, nodeX2, nodeY2, 
                                            Util.Abs(laenge[0] 
                                                     * 0.01) , 
                                            Util.Abs(laenge[1] 
                                                     * 0.01));
                }
                // Fixed is a flag followed by allowed lengths and needs at least two values.
                // Example: "1,50,100" sets FixedLengthsOnly and adds 0.5 and 1.0.
                if(afmfile.KeyExists(sectMasz, AfmFileLoader.keyFixed)) {
                    double[] fixedLengths = 
                        afmfile.GetValues(sectMasz,
                                          AfmFileLoader.keyFixed, (double[])null);
                    if (fixedLengths.Length >= 2) {
                        newAecMasz.FixedLengthsOnly = fixedLengths[0] != 0;
                        for(int k=1 ; k < fixedLengths.Length ; k++) {
                            newAecMasz.FixedLengths.Add(
                                fixedLengths[k] * 0.01);
                        }
                    }
                }
                // Raster dimensions were built from absolute Laenge values, and here Distance gets
                // its sign from node order and side; frame dimensions keep the sign chosen above.
                // For a horizontal one the sign flips once if Node0 lies left of Node1. It flips
                // once more if, with two nodes, Node0 is on row 0, or, with three nodes, on a row
                // greater than 0. Example: two nodes at (0,0) and (2,0) flip twice and stay
                // positive. Dimensions that are neither horizontal nor vertical keep their value.
                if(newAecMasz.IsHorizontal) {
                    if(!isFrame) {
                        if(newAecMasz.Node0.NodeX < newAecMasz.Node1.NodeX) {
                            newAecMasz.Distance *= -1;
                        }
                        if(!threeNodes) {
                            if(newAecMasz.Node0.NodeY == 0) {
                                newAecMasz.Distance *= -1;
                            }
                        } else {
                            if(newAecMasz.Node0.NodeY > 0) {
                                newAecMasz.Distance *= -1;
                            }
                        }
                    }
                } else {
                    // The vertical case mirrors this: a flip when Node0's row is greater than
                    // Node1's, then one more when, with two nodes, Node0 is in column 0, or, with
                    // three nodes, in a column greater than 0.
                    if(newAecMasz.IsVertical) {
                        if(!isFrame) {
                            if(newAecMasz.Node0.NodeY > newAecMasz.Node1.NodeY) {
                                newAecMasz.Distance *= -1;
                            }
                            if(!threeNodes) {
                                if(newAecMasz.Node0.NodeX == 0) {
                                    newAecMasz.Distance *= -1;
                                }
                            } else {
                                if(newAecMasz.Node0.NodeX > 0) {
                                    newAecMasz.Distance *= -1;
                                }
                            }
                        }
                    }
                }
                aec.Parameters.Add(newAecMasz);
                i++;
                sectMasz = string.Concat(AfmFileLoader.keyMasz, i);
            }               
        }

        /// <summary>
        /// The outer frame is read from the Rahmen section: its name (empty if absent), the default
        /// profile depth from Rahmendicke (default 4 gives 0.04) and the default profile width from
        /// the first RahmenDefaults value (default 7 gives 0.07). Its Z elements then come from the
        /// same section.
        /// </summary>
        private static void LoadFrame(IniFile afmfile, Construction aec) {
            aec.Frame.Name = afmfile.GetValue(AfmFileLoader.keyRahmen, 
                                              AfmFileLoader.keyName, "");
            aec.DefaultFrameProfile.Depth = 
                afmfile.GetValue(AfmFileLoader.keyRahmen, 
                                 AfmFileLoader.keyRahmendicke, 
                                 AfmFileLoader.DefFrameDepth )
                * 0.01;
            double[] frameDefaults = 
                afmfile.GetValues(AfmFileLoader.keyRahmen, 
                                  AfmFileLoader.keyRahmDefaults,
                                  AfmFileLoader.DefFrame);
            aec.DefaultFrameProfile.Width = 
                frameDefaults[0] * 0.01;
            LoadFrameElements(afmfile, AfmFileLoader.keyRahmen, aec, aec.Frame);
        }

        /// <summary>
        /// Reads Z1, Z2 ... from one section into the given frame; the outer frame and each
        /// casement both pass through here. The number of values decides the element. With 7 values
        /// it is an inner frame extension, and with 9 an external one, each taking its position id
        /// from value 0 and its profile from values 1 and 2. With 11 values it is a bar between
        /// raster nodes (values 0,1) and (2,3), with its profile from values 4 and 5. Any other
        /// count adds nothing.
        /// </summary>
        private static void LoadFrameElements(IniFile afmfile, string section, 
                                              Construction aec, 
                                              FrameBase frame) {
            int i = 1;
            string key = string.Format("Z{0}", i);
            // The counter advances for every key, so a key whose value cannot be read is skipped.
            while(afmfile.KeyExists(section, key)) {
                double[] curKey = afmfile.GetValues(section, key, (double[])null);
                if (curKey != null) {
                    ElementBase newElem = null;
                    if(curKey.Length == 7) {
                        newElem =  new ElementFrameExtension(frame, frame.Profile);
                        newElem.SetProfile(
                            curKey[1] * 0.01, 
                            curKey[2] * 0.01);
                        ((ElementFrameExtension)newElem).PosID = (int)curKey[0];
                        ((ElementFrameExtension)newElem).External = false;
                    } else if(curKey.Length == 9) {
                        newElem =  new ElementFrameExtension(frame, frame.Profile);
                        newElem.SetProfile(
                            curKey[1] * 0.01, 
                            curKey[2]* 0.01);
                        ((ElementFrameExtension)newElem).PosID = (int)curKey[0];
                        ((ElementFrameExtension)newElem).External = true;
                    } else if(curKey.Length == 11) {
                        RasterNode rasterNode0 =
                            new RasterNode(aec.Raster, (int)curKey[0], (int)curKey[1]);
                        RasterNode rasterNode1 =
                            new RasterNode(aec.Raster, (int)curKey[2], (int)curKey[3]);
                        // Equal column indices make a mullion, and anything else becomes a
                        // transom. Example: nodes (2,0) and (2,3) give a mullion.
                        if(rasterNode0.NodeX == rasterNode1.NodeX) {
                            newElem = new ElementFrameMullion(
                                                frame, rasterNode0, rasterNode1);
                        } else {
                            newElem = new ElementFrameTransom(
                                                frame, rasterNode0, rasterNode1);
                        }
                        newElem.SetProfile(
                            curKey[4] * 0.01, 
                            curKey[5] * 0.01);
                    }
                    if(newElem != null) {
                        frame.Elements.Add(newElem);

                    }
                }
                i++;
                key = string.Format("Z{0}", i);
            }

        }

        /// <summary>
        /// Applies the settings every casement type shares, then reads that casement's own Z
        /// elements from its section.
        /// </summary>
        private static void LoadCasement(IniFile afmfile, string section, 
                                         Construction aec, Casement newCasement) {
            newCasement.Name = 
                afmfile.GetValue(section, AfmFileLoader.keyName, "");
            // Depth from Rahmendicke and width from the first RahmenDefaults value, both scaled by
            // 0.01, with the frame defaults of 4 and 7 when missing.
            double frameDepth = 
                afmfile.GetValue(section, AfmFileLoader.keyRahmendicke, 
                                 AfmFileLoader.DefFrameDepth )
                * 0.01 ;
            double[] frameDefaults = 
                afmfile.GetValues(section, AfmFileLoader.keyRahmDefaults,
                                  AfmFileLoader.DefFrame);
            newCasement.SetProfile(
                frameDefaults[0] * 0.01, 
                frameDepth);
            // The scale is negative, so a Z-Versatz of 5 gives a DepthOffset of -0.05.
            newCasement.DepthOffset = 
                afmfile.GetValue(section, AfmFileLoader.keyZOffset,
                                 AfmFileLoader.DefZOffset )
                * -0.01;
            double[] v = afmfile.GetValues(section, AfmFileLoader.keyNode + "1",
                                           AfmFileLoader.DefFlag);
            double[] vOut = afmfile.GetValues(section, AfmFileLoader.keyNode + "2",
                                              AfmFileLoader.DefFlag);

            // The two corner nodes are sorted per axis, so their order in the file does not
            // matter: Knoten1 (3,0) and Knoten2 (1,2) give left-bottom (1,0) and right-top (3,2).
            // A missing key counts as (0,0).
            newCasement.NodeLeftBottom.NodeX = (int) Util.Min(v[0], vOut[0]);
            newCasement.NodeLeftBottom.NodeY = (int)Util.Min(v[1], vOut[1]);
            newCasement.NodeRightTop.NodeX = (int)Util.Max(v[0], vOut[0]);
            newCasement.NodeRightTop.NodeY = (int)Util.Max(v[1], vOut[1]);
            
            // The outside nodes are created only when KnotenAL or KnotenAR exists; otherwise the
            // casement's existing values stay.
            if(afmfile.KeyExists(section, AfmFileLoader.keyNodeAL)) {
                newCasement.NodeLeftOutside = new RasterNode(aec.Raster);
                v = afmfile.GetValues(section, AfmFileLoader.keyNodeAL,
                                      AfmFileLoader.DefFlag);
                newCasement.NodeLeftOutside.NodeX = (int)v[0];
                newCasement.NodeLeftOutside.NodeY = (int)v[1];
            }
            if(afmfile.KeyExists(section, AfmFileLoader.keyNodeAR)) {
                newCasement.NodeRightOutside = new RasterNode(aec.Raster);
                vOut = afmfile.GetValues(section, AfmFileLoader.keyNodeAR,
                                         AfmFileLoader.DefFlag);
                newCasement.NodeRightOutside.NodeX = (int)vOut[0];
                newCasement.NodeRightOutside.NodeY = (int)vOut[1];
            }

            // Missing or unknown codes fall back to Fixed, Left and opening inward, while Mit
            // Rahmen and ZuerstAufgehend default to true.
            newCasement.Type = GetCasementType(afmfile.GetValue(section,
                                            AfmFileLoader.keyGangart,""));   
            newCasement.Hinge = GetHingePlacement(afmfile.GetValue(section,
                                            AfmFileLoader.keyHinge,""));
            newCasement.CreateFrame = 
                afmfile.GetValue(section, AfmFileLoader.keyWithFrame, true);
            newCasement.OpensFirst = 
                afmfile.GetValue(section, AfmFileLoader.keyOpensFirst, true);
            newCasement.OpensOutside = 
                GetOpeningDirection(afmfile.GetValue(section, 
                                            AfmFileLoader.keyOeffSeite, ""));
            // TuerElem sets IsDoor only when the key is present.
            if(afmfile.KeyExists(section, AfmFileLoader.keyDoorElement)) {
                newCasement.IsDoor = 
                    afmfile.GetValue(section, AfmFileLoader.keyDoorElement, false);
            }
            LoadFrameElements(afmfile, section, aec, newCasement);
        }
        private static void LoadPolyCasement(IniFile afmfile, string section, 
                                             CasementPolygon newCasement) {

            // The first value of X1..X4 and Y1..Y4 becomes the corner translations, scaled by 0.01
            // with a fixed sign per corner. The x of p1 and p3 and the y of p3 and p4 keep their
            // sign, while the x of p2 and p4 and the y of p1 and p2 are negated. Example: X2=10
            // gives p2.x = -0.1.
            double[] v = afmfile.GetValues(section, "X1",
                                           AfmFileLoader.DefComplexBranch);
            newCasement.Translation.p1.x =  v[0] * 0.01;
            v = afmfile.GetValues(section, "X2",
                                  AfmFileLoader.DefComplexBranch);
            newCasement.Translation.p2.x = -v[0] * 0.01;
            v = afmfile.GetValues(section, "X3",
                                  AfmFileLoader.DefComplexBranch);
            newCasement.Translation.p3.x = v[0] * 0.01;
            v = afmfile.GetValues(section, "X4",
                                  AfmFileLoader.DefComplexBranch);
            newCasement.Translation.p4.x = -v[0] * 0.01;

            v = afmfile.GetValues(section, "Y1",
                                  AfmFileLoader.DefComplexBranch);
            newCasement.Translation.p1.y = -v[0] * 0.01;
            v = afmfile.GetValues(section, "Y2",
                                  AfmFileLoader.DefComplexBranch);
            newCasement.Translation.p2.y = -v[0] * 0.01;
            v = afmfile.GetValues(section, "Y3",
                                  AfmFileLoader.DefComplexBranch);
            newCasement.Translation.p3.y =  v[0] * 0.01;
            v = afmfile.GetValues(section, "Y4",
                                  AfmFileLoader.DefComplexBranch);
            newCasement.Translation.p4.y =  v[0] * 0.01;
        }


        private static void LoadCasementArch(IniFile afmfile, string section, 
                                             CasementArch newCasement) {
            // Arches other than rectangular take their top rise from Stich and their bottom rise
            // from Stich unten, both 0 if absent. They become segmental when Korbbogen is true and
            // semicircular otherwise; rectangular arches get both rises set to 0.
            if(newCasement.ArchType != ArchType.Rectangular ) {
                newCasement.ArchRiseTop = 
                    afmfile.GetValue(section, 
                                     AfmFileLoader.keyArchTop, 0.0)
                    * 0.01;
                newCasement.ArchRiseBottom = 
                    afmfile.GetValue(section, 
                                     AfmFileLoader.keyArchBottom, 0.0)
                    * 0.01;
                bool korb = afmfile.GetValue(section, AfmFileLoader.keyKorbbogen, 
                                             false);
                if(korb) {
                    newCasement.ArchType = ArchType.Segmental;
                } else {
                    newCasement.ArchType = ArchType.Semi;
                }
            } else {
                newCasement.ArchRiseTop = 0;
                newCasement.ArchRiseBottom = 0;
            }

        }

        private static void LoadCasementArchHalf(IniFile afmfile, string section, 
                                             CasementArchHalf newCasement) {
            // Mirrored defaults to false when the key is missing.
            newCasement.Mirrored = afmfile.GetValue(section, 
                                             AfmFileLoader.keyMirrored, false);

        }


        /// <summary>
        /// Maps the Gangart code to a casement type, ignoring case; each code must match whole, so
        /// HS and HSK are separate. Empty or unknown codes give Fixed.
        /// </summary>
        private static CasementType GetCasementType(string str) {
            if(string.Compare(str,"Fe",true)==0) {
                return CasementType.Fixed;
            }
            if(string.Compare(str,"Dr",true)==0) {
                return CasementType.Tilt;
            }
            if(string.Compare(str,"Ki",true)==0) {
                return CasementType.TiltTurn;
            }
            if(string.Compare(str,"Kl",true)==0) {
                return CasementType.Tilted;
            }
            if(string.Compare(str,"DK",true)==0) {
                return CasementType.TurnTilt;
            }
            if(string.Compare(str,"HD",true)==0) {
                return CasementType.LiftSlide;
            }
            if(string.Compare(str,"Sw",true)==0) {
                return CasementType.Swing;
            }
            if(string.Compare(str,"We",true)==0) {
                return CasementType.Roll;
            }
            if(string.Compare(str,"Sc",true)==0) {
                return CasementType.Slide;
            }
            if(string.Compare(str,"HS",true)==0) {
                return CasementType.SlideStacked;
            }
            if(string.Compare(str,"Fa",true)==0) {
                return CasementType.Fold;
            }
            if(string.Compare(str,"HSK",true)==0) {
                return CasementType.SlideLift;
            }
            if(string.Compare(str,"Pen",true)==0) {
                return CasementType.Pendulum;
            }
            return CasementType.Fixed;
        }

        /// <summary>
        /// Anschlag codes Li, Re, Ob and Un are matched ignoring case; anything else gives Left.
        /// </summary>
        private static HingePlacement GetHingePlacement(string str) {

            if(string.Compare(str,"Li",true) == 0) {
                return HingePlacement.Left;
            }
            if(string.Compare(str,"Re",true) == 0) {
                return HingePlacement.Right;
            }
            if(string.Compare(str,"Ob",true) == 0) {
                return HingePlacement.Top;
            }
            if(string.Compare(str,"Un",true) == 0) {
                return HingePlacement.Bottom;
            }
            return HingePlacement.Left;
        }

        /// <summary>
        /// Returns true, meaning opening outward, only for Au; In, empty or unknown text all give
        /// false.
        /// </summary>
        private static bool GetOpeningDirection(string str) {

            if(string.Compare(str,"In",true) == 0) {
                return false;
            }
            if(string.Compare(str,"Au",true) == 0) {
                return true;
            }
            return false;
        }


        /// <summary>
        /// Chooses the overall width and height from the loaded dimensions and removes the chosen
        /// ones from the parameter list. The width comes from the first non-vertical dimension
        /// named Breite, ignoring case, or else from the longest non-vertical one. The height is
        /// found the same way from non-horizontal dimensions and the name Hoehe.
        /// </summary>
        private static void AlignHeightAndWidth(Construction aec) {
            Parameter widthParam = null;
            int maxNumber = -1;
            double maxLength = 0;
            int i;
            Parameter curParam;
            for(i = 0; i < aec.Parameters.Count ; i++) {
                curParam = aec.Parameters[i];
                if((curParam != null) && (!curParam.IsVertical)) {
                    if(string.Compare(curParam.Name, AfmFileLoader.keyWidth, true) == 0) {
                        widthParam = curParam;
                        break;
                    } else {
                        // The comparison is strictly greater, so of equal lengths the earlier wins
                        // and lengths of zero or less never qualify. Example: unnamed lengths 1.2
                        // and 0.8 make 1.2 the width.
                        if (curParam.Length > maxLength) {
                            maxNumber = i;
                            maxLength = curParam.Length;
                        }
                    }
                }
            }
            if(widthParam == null) {
                if(maxLength != 0 && maxNumber >= 0) {
                    widthParam = aec.Parameters[maxNumber];
                }
            }
            Parameter heightParam = null;
            maxNumber = -1;
            maxLength = 0;
            for(i = 0; i < aec.Parameters.Count ; i++) {
                Parameter curParam2 = aec.Parameters[i];
                if((curParam2 != null) && (!curParam2.IsHorizontal)) {
                    if(string.Compare(curParam2.Name, AfmFileLoader.keyHeight, true) == 0) {
                        heightParam = curParam2;
                        break;
                    } else {
                        if (curParam2.Length > maxLength) {
                            maxNumber = i;
                            maxLength = curParam2.Length;
                        }
                    }
                }
            }
            if(heightParam == null) {
                if(maxLength != 0 && maxNumber >= 0) {
                    heightParam = aec.Parameters[maxNumber];
                }
            }
            // Removal waits until both searches are done, so the stored index maxNumber still
            // points at the right entry. A dimension that is neither horizontal nor vertical can
            // be picked for both, which sets Width and Height to the same length.
            if(widthParam != null) {
                aec.Width = widthParam.Length;
                aec.Parameters.Remove(widthParam);
            }
            if(heightParam != null) {
                aec.Height = heightParam.Length;
                aec.Parameters.Remove(heightParam);
            }
        }
        #endregion
        #endregion
    }
}
