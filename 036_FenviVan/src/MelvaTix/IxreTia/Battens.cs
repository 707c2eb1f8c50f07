/*
 * Holds the lathing parameters of one roof crease, works out the lath count and spacing from the
 * crease geometry, and draws the laths as 2D cross-section polygons. Compute stores its result in
 * mNumBricks and mLathingDistance, and Create reads those fields, so Compute must run first for
 * the drawing to match the crease. Create calls CreateLocal to lay the rectangles out unrotated
 * along x from the eaves. It then moves them onto the pitched crease, anchored where the crease
 * ray from GetRay meets a vertical line at the eaves. The parameters persist three ways:
 * serialization keys, the "BattensProperties" dialog defaults and CopyValues. Only CopyValues
 * carries the parent crease and the tag.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;
using Torvolio.PrilaZo;


namespace FenviVan.MelvaTix.IxreTia
{
    /// <summary>
    /// The class is the per-crease lathing settings object. GetObjectData and the protected
    /// constructor serve ISerializable, ReadDefaults and WriteDefaults serve
    /// ICyDialogDefaultsProvider, and Clone serves ICloneable through the copy constructor.
    /// </summary>
    [Serializable]
    public class Battens :
        ICloneable, 
        ISerializable,
        ICyDialogDefaultsProvider
    {
        // parameter
        double mFixLathingDistance; // standardabstand der lattung im sparrenbereich
        double mLathingDistance; // abstand der lattung im sparrenbereich
        double mRoofDistance; // abstand der ersten lattung vom unteren schnittpunkte sparrenfläche-dachhaut 
        double mRidgeLathingDistance; // abstand der ersten lattung von der first-fixrinne 
        double mLastLathingDistance; // abstand der letzten lattung vom ende
        double mFirstLathingDistance; // abstand der ersten lattung vom anfang
        double mLathWidth; // breite der Lattung
        double mLathHeight; // höhe der Lattung
        double mProjectionAbout; // gewünschtes überstehen
        double mOffset; // -,+ versatz in die abwicklung

        /// <summary>
        /// Count of the evenly spaced laths that CreateLocal places between the first and the last
        /// lath. CreateLocal caps it at 200, and -1 or 0 means none.
        /// </summary>
        int mNumBricks; // anzahl ziegellatten
        int mTypVarValue; // ästhetische festlegung des kleinsten ziegellattenabstandes

        /// <summary>
        /// Gates both Compute and Create: when false, both return false before changing any field
        /// or output.
        /// </summary>
        bool mCreate; // create lathing
        /// <summary>
        /// Selects the Compute mode. True searches for the lath count whose overhang best meets
        /// ProjectionAbout; false spreads the laths over ComputeDivisionLenght.
        /// </summary>
        bool mIsProjectionAbout; // gewünschtes vorstehen

        /// <summary>
        /// eOnEdge turns the first plain lath a quarter in CreateLocal. It also makes LathHeight
        /// instead of LathWidth the depth d used by ComputeDivisionLenght,
        /// CalcDistancePreendEavesdpoint and eaves_point_latt_shift_par.
        /// </summary>
        eLathLocation mFirstLathLocation; // anordnung der ersten Lattung
        /// <summary>
        /// Picks the branch in eaves, ComputeDivisionLenght and CalcDistancePreendEavesdpoint. An
        /// unlisted value takes the eParallel formula in eaves but adds nothing in the other two.
        /// </summary>
        eEavesType mEavesType; // anordnung der ersten anfangslatte

        /// <summary>
        /// Needed by Compute, Create and every geometry helper. It is not serialized, so an
        /// instance built by the serialization constructor has it null until ParentCrease is set.
        /// </summary>
        Crease mParentCrease; // pointer zu eltern
        /// <summary>
        /// Opaque caller value. CopyValues copies it by reference, and Create puts it on point 1 of
        /// each lath polygon.
        /// </summary>
        object mTag;

        
        /// <summary>
        /// Sets the same fallback values ReadDefaults uses, except that ProjectionAbout starts from
        /// the crease's Overhang and lathing starts switched off. parentCrease must not be null,
        /// because Overhang is read from it.
        /// </summary>
        public Battens(
            Crease parentCrease)
        {
            mOffset = 0.0;
            mFixLathingDistance = 0.34;
            mLathingDistance = 0.34;
            mRoofDistance = 0.028;
            mRidgeLathingDistance = 0.06;
            mLastLathingDistance = 0.32;
            mFirstLathingDistance = 0.32;
            mProjectionAbout = parentCrease.Overhang;
            mLathWidth = 0.03;
            mLathHeight = 0.05;
            // With -1, CreateLocal draws only the eaves element, the first lath and the last lath
            // until Compute sets a count.
            mNumBricks = -1;
            mCreate = false;
            mTypVarValue = 0;
            mEavesType = IxreTia.eEavesType.eParallel;
            mFirstLathLocation = IxreTia.eLathLocation.eFlat;

            mParentCrease = parentCrease;
            mIsProjectionAbout = false;
        }

        /// <summary>
        /// Copy constructor used by Clone; a field is cloned only if CopyValues assigns it.
        /// </summary>
        public Battens(
            Battens source)
        {
            this.CopyValues(
                source);
        }

        /// <summary>
        /// Deserialization constructor. The key strings must match those in GetObjectData, and a
        /// missing key makes SerializationInfo.GetValue throw. mParentCrease and mTag are not
        /// stored, so they stay null here.
        /// </summary>
        protected Battens(
            SerializationInfo info, 
            StreamingContext context)
        {

            mFixLathingDistance = 
                (double)info.GetValue("FixLathingDistance", typeof(double));
        
            mLathingDistance = 
                (double)info.GetValue("LathingDistance", typeof(double));
        
            mRoofDistance = 
                (double)info.GetValue("RoofDistance", typeof(double));
        
            mRidgeLathingDistance = 
                (double)info.GetValue("RidgeLathingDistance", typeof(double));
        
            mLastLathingDistance =
                (double)info.GetValue("LastLathingDistance", typeof(double));
        
            mFirstLathingDistance =
                (double)info.GetValue("FirstLathingDistance", typeof(double));
        
            mLathWidth =
                (double)info.GetValue("LathWidth", typeof(double));
        
            mLathHeight =
                (double)info.GetValue("LathHeight", typeof(double));
        
            mProjectionAbout =
                (double)info.GetValue("ProjectionAbout", typeof(double));
        
            mOffset =
                (double)info.GetValue("Offset", typeof(double));
        
            mNumBricks =
                (int)info.GetValue("NumBricks", typeof(int));
        
            mTypVarValue =
                (int)info.GetValue("TypVarValue", typeof(int));
        
            mCreate =
                (bool)info.GetValue("Create", typeof(bool));
        
            mIsProjectionAbout =
                (bool)info.GetValue("IsProjectionAbout", typeof(bool));
        
            mFirstLathLocation = 
                (eLathLocation)info.GetValue("FirstLathLocation", typeof(eLathLocation));
        
            mEavesType =
                (eEavesType)info.GetValue("EavesType", typeof(eEavesType));
        }

        #region Update
        /// <summary>
        /// Shallow copy: the clone shares the parent Crease and the Tag object with this instance.
        /// </summary>
        public object Clone()
        {
            return 
                new Battens(
                    this);
        }

        /// <summary>
        /// Loads each option from the "BattensProperties" subcategory, falling back per option to a
        /// fixed value when the option or its value is null. Returns false only when the event
        /// carries no category. A missing subcategory returns true and leaves every field
        /// unchanged. ProjectionAbout is neither read here nor written by WriteDefaults.
        /// </summary>
        public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs) 
        {
            CyConfigCategory cat = eventArgs.ConfigCategory;
            bool result = true;
            if (cat != null) 
            { 
                CyConfigCategory catBattensProps = 
                    cat.FindCategory("BattensProperties");
                if (catBattensProps != null) 
                {   
                    // The direct casts unbox option.Value, so a stored value of a different boxed
                    // type throws InvalidCastException instead of falling back.
                    CyConfigOption option = 
                        catBattensProps.Options["mFixLathingDistance"];
                    if (option != null && option.Value != null)
                        mFixLathingDistance = (double)option.Value;
                    else
                        mFixLathingDistance = 0.34;
                    
                    option = 
                        catBattensProps.Options["mLathingDistance"];
                    if (option != null && option.Value != null)
                        mLathingDistance = (double)option.Value;
                    else
                        mLathingDistance = 0.34;
                    
                    option = 
                        catBattensProps.Options["mRoofDistance"];
                    if (option != null && option.Value != null)
                        mRoofDistance = (double)option.Value;
                    else
                        mRoofDistance = 0.028;
                    
                    option = 
                        catBattensProps.Options["mRidgeLathingDistance"];
                    if (option != null && option.Value != null)
                        mRidgeLathingDistance = (double)option.Value;
                    else
                        mRidgeLathingDistance = 0.06;
                    
                    option = 
                        catBattensProps.Options["mLastLathingDistance"];
                    if (option != null && option.Value != null)
                        mLastLathingDistance = (double)option.Value;
                    else
                        mLastLathingDistance = 0.32;
                    
                    option = 
                        catBattensProps.Options["mFirstLathingDistance"];
                    if (option != null && option.Value != null)
                        mFirstLathingDistance = (double)option.Value;
                    else
                        mFirstLathingDistance = 0.32;
                    
                    option = 
                        catBattensProps.Options["mLathWidth"];
                    if (option != null && option.Value != null)
                        mLathWidth = (double)option.Value;
                    else
                        mLathWidth = 0.03;
                    
                    option = 
                        catBattensProps.Options["mLathHeight"];
                    if (option != null && option.Value != null)
                        mLathHeight = (double)option.Value;
                    else
                        mLathHeight = 0.05;
                    
                    option =
                        catBattensProps.Options["mOffset"];
                    if (option != null && option.Value != null)
                        mOffset = (double)option.Value;
                    else
                        mOffset = 0;
                    
                    option = 
                        catBattensProps.Options["mNumBricks"];
                    if (option != null && option.Value != null)
                        mNumBricks = (int)option.Value;
                    else
                        mNumBricks = -1;
                    
                    option = 
                        catBattensProps.Options["mTypVarValue"];
                    if (option != null && option.Value != null)
                        mTypVarValue = (int)option.Value;
                    else
                        mTypVarValue = 0;
                    
                    // The fallback here is true, while the constructor starts lathing as false.
                    option = 
                        catBattensProps.Options["mCreate"];
                    if (option != null && option.Value != null)
                        mCreate = (bool)option.Value;
                    else
                        mCreate = true;
                    
                    option = 
                        catBattensProps.Options["mIsProjectionAbout"];
                    if (option != null && option.Value != null)
                        mIsProjectionAbout = (bool)option.Value;
                    else
                        mIsProjectionAbout = false;
                    
                    option = 
                        catBattensProps.Options["mFirstLathLocation"];
                    if (option != null && option.Value != null)
                        mFirstLathLocation = (eLathLocation)option.Value;
                    else
                        mFirstLathLocation = IxreTia.eLathLocation.eFlat;
                    
                    option = 
                        catBattensProps.Options["mEavesType"];
                    if (option != null && option.Value != null)
                        mEavesType = (eEavesType)option.Value;
                    else
                        mEavesType = IxreTia.eEavesType.eParallel;
                }
            }
            else
                result = false;
            return result;
        }

        /// <summary>
        /// Writes the same options back, creating and attaching the "BattensProperties" subcategory
        /// when it is absent. Returns false only when no category is given.
        /// </summary>
        public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs) 
        {
            bool result = true;
            CyConfigCategory cat = eventArgs.ConfigCategory;
            if (cat != null) 
            {
                CyConfigCategory catBattensProps = 
                    cat.FindCategory("BattensProperties");
                if (catBattensProps == null) 
                {
                    catBattensProps = new CyConfigCategory("BattensProperties");
                    cat.Categories.Add(catBattensProps);
                }

                // Each option is fetched through the two-argument indexer with true and written
                // only when the result is not null. Enums and ints are stored boxed as they are,
                // which ReadDefaults unboxes with direct casts.
                CyConfigOption option = 
                    catBattensProps.Options
                        ["mFixLathingDistance", 
                        true];
                if (option != null)
                    option.Value = mFixLathingDistance;
                
                option =
                    catBattensProps.Options
                        ["mOffset",
                        true];
                if (option != null)
                    option.Value = mOffset;
                
                option =
                    catBattensProps.Options
                        ["mLathingDistance",
                        true];
                if (option != null)
                    option.Value = mLathingDistance;
                
                option =
                    catBattensProps.Options
                        ["mRoofDistance",
                        true];
                if (option != null)
                    option.Value = mRoofDistance;
                
                option =
                    catBattensProps.Options
                        ["mRidgeLathingDistance",
                        true];
                if (option != null)
                    option.Value = mRidgeLathingDistance;
                
                option =
                    catBattensProps.Options
                        ["mLastLathingDistance",
                        true];
                if (option != null)
                    option.Value = mLastLathingDistance;
                
                option =
                    catBattensProps.Options
                        ["mFirstLathingDistance",
                        true];
                if (option != null)
                    option.Value = mFirstLathingDistance;
                
                option =
                    catBattensProps.Options
                        ["mLathWidth",
                        true];
                if (option != null)
                    option.Value = mLathWidth;
                
                option =
                    catBattensProps.Options
                        ["mLathHeight",
                        true];
                if (option != null)
                    option.Value = mLathHeight;
                
                option =
                    catBattensProps.Options
                        ["mNumBricks",
                        true];
                if (option != null)
                    option.Value = mNumBricks;
                
                option =
                    catBattensProps.Options
                        ["mCreate",
                        true];
                if (option != null)
                    option.Value = mCreate;
                
                option =
                    catBattensProps.Options
                        ["mTypVarValue",
                        true];
                if (option != null)
                    option.Value = mTypVarValue;
                
                option =
                    catBattensProps.Options
                        ["mEavesType",
                        true];
                if (option != null)
                    option.Value = mEavesType;
                
                option =
                    catBattensProps.Options
                        ["mIsProjectionAbout",
                        true];
                if (option != null)
                    option.Value = mIsProjectionAbout;
                
                option =
                    catBattensProps.Options
                        ["mFirstLathLocation",
                        true];
                if (option != null)
                    option.Value = mFirstLathLocation;
            }
            else
                result = false;
            return result;
        }

        /// <summary>
        /// Writes every parameter under a fixed key. The serialization constructor reads the same
        /// keys back, so both must change together.
        /// </summary>
        public void GetObjectData(
            SerializationInfo info,
            StreamingContext context)
        {
            info.AddValue(
                "FixLathingDistance", 
                mFixLathingDistance);

            info.AddValue(
                "LathingDistance", 
                mLathingDistance);

            info.AddValue(
                "RoofDistance",
                mRoofDistance);

            info.AddValue(
                "RidgeLathingDistance",
                mRidgeLathingDistance);

            info.AddValue(
                "LastLathingDistance",
                mLastLathingDistance);

            info.AddValue(
                "FirstLathingDistance",
                mFirstLathingDistance);

            info.AddValue(
                "LathWidth",
                mLathWidth);

            info.AddValue(
                "LathHeight",
                mLathHeight);

            info.AddValue(
                "ProjectionAbout",
                mProjectionAbout);

            info.AddValue(
                "Offset",
                mOffset);

            info.AddValue(
                "NumBricks",
                mNumBricks);

            info.AddValue(
                "TypVarValue",
                mTypVarValue);

            info.AddValue(
                "Create",
                mCreate);

            info.AddValue(
                "IsProjectionAbout",
                mIsProjectionAbout);

            info.AddValue(
                "FirstLathLocation",
                mFirstLathLocation);

            info.AddValue(
                "EavesType",
                mEavesType);
        }

        /// <summary>
        /// Copies every field from source, with the parent crease and the Tag taken by reference.
        /// </summary>
        public void CopyValues(
            Battens source)
        {
            mTypVarValue =
                source.mTypVarValue;

            mParentCrease =
                source.mParentCrease;

            mCreate =
                source.mCreate;

            mEavesType =
                source.mEavesType;

            mFirstLathingDistance =
                source.mFirstLathingDistance;

            mFirstLathLocation =
                source.mFirstLathLocation;

            mFixLathingDistance =
                source.mFixLathingDistance;

            mIsProjectionAbout =
                source.mIsProjectionAbout;

            mLastLathingDistance =
                source.mLastLathingDistance;

            mLathHeight =
                source.mLathHeight;

            mLathingDistance =
                source.mLathingDistance;

            mLathWidth =
                source.mLathWidth;

            mNumBricks =
                source.mNumBricks;

            mOffset =
                source.mOffset;

            mProjectionAbout =
                source.mProjectionAbout;

            mRidgeLathingDistance =
                source.mRidgeLathingDistance;

            mRoofDistance =
                source.mRoofDistance;

            mTag =
                source.mTag;
        }
        #endregion

        #region Implementation
        /// <summary>
        /// Rotates the lath-based eaves shift from eaves_point_latt_shift_par by +pitch, with z 0.
        /// It takes the x of the result and adds FirstLathingDistance.
        /// </summary>
        public double GetDistanceEavespointToSecendBatten()
        {
            // eaves point bis zur ersten latte rechnen

            // alle nötigen parameter holen
            double pitch = mParentCrease.Pitch;
            Vector2 v2EavesPoint = eaves_point_latt_shift_par();
        
            // matrix rotation
            Matrix34 matRotation = 
                Matrix34.RotationZ(
                    Util.Cos(pitch),
                    Util.Sin(pitch));

            return 
                matRotation.MultPointUV(
                    v2EavesPoint.x,
                    v2EavesPoint.y,
                    0.0).x + FirstLathingDistance;
        }
        
        /// <summary>
        /// Lays the laths out unrotated. Polygon 0 is the eaves element, then come a lath at
        /// FirstLathingDistance, min(200, mNumBricks) laths mLathingDistance apart, and a final one
        /// mLastLathingDistance further; each x is a rectangle's right edge. Example: first 0.32,
        /// spacing 0.34, 3 bricks and last 0.32 give right edges at 0.32, 0.66, 1.00, 1.34 and
        /// 1.66. Polys is only appended to. On an exception the stack trace is logged and false
        /// returned.
        /// </summary>
        public bool CreateLocal(
            double width,
            double thickness,
            Poly2List Polys)
        {
            try
            {   //
                // create the geometry (2d)
                //

                EavesBoard eavesBoard = 
                    mParentCrease.EavesBoard;

                #region add latting itself
                // first add the eavesboard

                if (eavesBoard.WithCreateEavesBoard == false) 
                {
                    // Without an eaves board, the eaves element is a plain lath at the origin;
                    // eFlat and eOnEdge swap its x extent and height.
                    if (this.FirstLathLocation ==
                        IxreTia.eLathLocation.eFlat)
                    {
                        // insert flat lath
                        Polys.Add(
                            CreateRectPoly(
                                thickness,
                                0.0,
                                thickness,
                                width));
                    }
                    else
                    {
                        // erste latte auf kannte 
                        Polys.Add(
                            CreateRectPoly(
                                width,
                                0.0,
                                width,
                                thickness));
                    }
                }
                else 
                {
                    // With an eaves board, the board's own cross-section routine builds polygon 0
                    // from its height, width and top measure.
                    Polys.Add(
                        eavesBoard.GetCrossSectionPoly(
                            eavesBoard.Height,
                            0.0,
                            eavesBoard.Height,
                            eavesBoard.Width,
                            eavesBoard.TopMeasure));
                }

                #region latting
                // first add the latt on the section
                double sum = this.mFirstLathingDistance;
                Polys.Add(
                    CreateRectPoly(
                        sum,
                        0.0,
                        thickness,
                        width));
        
                // then follow them
                // down until mNumBricks or 200
                int max = Util.Min(200, mNumBricks); // maximum awags is 200
                // With mNumBricks at -1 or 0 the loop is skipped, so the eaves element, first lath
                // and last lath are still produced.
                for (long i = 0; i < max; i++)
                {
                    sum += this.mLathingDistance;
                    Polys.Add(
                        CreateRectPoly(
                            sum,
                            0.0,
                            thickness,
                            width));
                }

                // now the lath on the eaves
                sum += this.mLastLathingDistance;
                Polys.Add(
                    CreateRectPoly(
                        sum,
                        0.0,
                        thickness,
                        width));
                #endregion
                #endregion

                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(
                    this,
                    ex.StackTrace,
                    LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// Builds the lath polygons into Polys and transforms them onto the crease. dPos is used
        /// only when bMirrow is set: both transforms then get a half turn about Y and a shift by
        /// dPos. Returns false when lathing is off, there is no parent crease, or the pitch is near
        /// vertical. Any exception is passed to Globals.ShowError and also returns false.
        /// </summary>
        public bool Create(
            double dPos,
            bool   bMirrow,
            Poly2List Polys)
        {
            try
            {   //
                // create the geometry (2d)
                //
                if (mCreate == false)
                    return false;

                if (mParentCrease == null)
                    return false;

                // CreateLocal's width parameter receives mLathWidth and its thickness parameter
                // mLathHeight. Each lath rectangle therefore spans mLathHeight along x and
                // mLathWidth along y.
                double thickness = this.mLathWidth;
                double width = this.mLathHeight;

                // compute the battens polygons without shifting
                CreateLocal(
                    thickness,
                    width,
                    Polys);

                double pitch =
                    mParentCrease.Pitch;

                // x position of the vertical line the crease ray is cut with to find the eaves
                // point.
                double col_dist = 
                    mParentCrease.LayerDistance - 
                    ParentCrease.Overhang;

                // This check comes after CreateLocal. On a near-vertical pitch, Polys already
                // holds the untransformed polygons when false is returned.
                if (Math.Abs(Util.Cos(pitch)) < 1e-5) 
                    return false;


                // find the endpoint of the ray at position
                Vector2 v2pEavesPointRot = new Vector2();
                Vector2 v2pEavesPointOff = new Vector2();
                Line2 col = this.GetRay();

                // The ray from GetRay is intersected with the vertical line from (col_dist, 100)
                // to (col_dist, 0), and the hit is written into v2pEavesPointRot.
                col.IntersectLine(
                    new Line2(
                        col_dist,
                        100,
                        col_dist,
                        0),
                    v2pEavesPointRot);

                // Two anchors come from the same hit. Off adds the eaves-board shift and serves
                // the board polygon; Rot adds the lath shift and serves every other polygon.
                v2pEavesPointOff = new Vector2(v2pEavesPointRot);

                v2pEavesPointOff += 
                    eaves_latt_shift();

                v2pEavesPointRot += 
                    eaves_point_latt_shift_par();

                // rotation matrix
                Matrix34 matRotation = 
                    Matrix34.RotationZ(
                        Util.Cos(-pitch),
                        Util.Sin(-pitch));

                // matRotation combines the rotation by -pitch with a translation to the lath
                // anchor. matTranslation below does the same for the eaves-board anchor.
                matRotation *= 
                    Matrix34.Translation(
                        v2pEavesPointRot.x,
                        v2pEavesPointRot.y,
                        0.0);


                // translation matrix
                Matrix34 matTranslation = 
                    Matrix34.RotationZ(
                        Util.Cos(-pitch),
                        Util.Sin(-pitch));

                matTranslation *= 
                    Matrix34.Translation(
                        v2pEavesPointOff.x,
                        v2pEavesPointOff.y,
                        0.0);
                
                if (bMirrow) 
                {
                    // RotationY with cos -1 and sin 0 is a half turn about Y, which reverses x;
                    // the result is then shifted by dPos.
                    matRotation *=
                        Matrix34.RotationY(-1.0, 0.0);

                    matTranslation *=
                        Matrix34.RotationY(-1.0, 0.0);

                    matRotation *= 
                        Matrix34.Translation(
                            dPos,
                            0.0,
                            0.0);

                    matTranslation *= 
                        Matrix34.Translation(
                            dPos,
                            0.0,
                            0.0);
                }

                EavesBoard eb = 
                    this.ParentCrease.EavesBoard;
                // Index 0 is treated as the eaves-board polygon only when the crease creates its
                // board, which relies on Polys being empty before CreateLocal ran. Points[1] is
                // the (x, y) corner from CreateRectPoly and carries the owner tag.
                for (int i = 0; i < Polys.Count; i++) 
                {
                    if (i == 0 && eb.WithCreateEavesBoard)
                    {
                        SectionPair.PairMath.TransformPoly3(
                            matTranslation,
                            Polys[i]);
                        Polys[i].Points[1].Tag = eb.Tag;
                    }
                    else 
                    {
                        Polys[i].Points[1].Tag = this.Tag;
                        SectionPair.PairMath.TransformPoly3(
                            matRotation,
                            Polys[i]);
                    }
                }

                // A parent that is not a Section leaves section null, and the access below throws
                // into the catch block.
                Section section = 
                    mParentCrease.ParentSection as Section;

                if (section.Mirroring == false)
                    SectionPair.PairMath.MirroringHor(
                        false,
                        section.MirrorPosition,
                        Polys);

                // Point 0 of polygon 0 is tagged with this instance, while its point 1 keeps the
                // tag set in the loop.
                Polys[0].Points[0].Tag = this;

                return true;
            }
            catch (Exception ex)
            {
                Globals.ShowError(ex);
                return false;
            }
        }

        /// <summary>
        /// Derives mNumBricks and mLathingDistance and sets the crease's OverhangNotAbout, in the
        /// mode chosen by mIsProjectionAbout. Returns false for verge creases, disabled lathing,
        /// and, in projection mode, a near-vertical pitch or a zero FixLathingDistance. Exceptions
        /// go to Globals.ShowError.
        /// </summary>
        public bool Compute()
        {
            try
            {
                if (mParentCrease.IsVerge)
                    return false;

                if (mCreate == false)
                    return false;

                if (mIsProjectionAbout == true) // überstehen der ersten latte vorgabe
                {
                    // minimal distance between newly computed
                    // batten and the 
                    double min = 10E+98;
                
                    // number of computed first picket position
                    int numfinal = -1;

                    // compute the distance of frontedage from
                    // the eaves points by pitch
                    double cospitch = Util.Cos(mParentCrease.Pitch);
                    if (Util.Abs(cospitch) < 1E-5) 
                        return false;

                    if (Util.Abs(mFixLathingDistance) < 1E-5)
                        return false;

                    // Horizontal span the lath chain must cover: section width plus the wanted
                    // projection. On crease 0 with a created eaves cap, the x of the cap's
                    // intersection is subtracted.
                    double tcos =
                        mParentCrease.SectionWidth + ProjectionAbout;

                    // wenn wir über den first schneiden bzw. verge verwenden
                    // muss bei der berechnung dieses ücksicht genommen werden
                    //
                    if (mParentCrease.CreaseIndex == 0 &&
                        ((mParentCrease.ParentSection)
                         as Section).EavesCapCrease.CreateEavesCap)
                    {
                        double firstoverhang =
                            ((mParentCrease.ParentSection)
                             as Section).
                            EavesCapCrease.IntersectOnCrease().x;

                        tcos -= firstoverhang;
                    }

                    // Candidate count is the span divided by the horizontal step of one lath,
                    // truncated, plus one. Example: span 4.5, FixLathingDistance 0.34 and pitch
                    // 30° (cos 0.866) give 4.5 / 0.2944 = 15.28, so 16 candidates i = 0..15.
                    int num =
                        (int)((tcos) /
                              (mFixLathingDistance *
                               cospitch));

                    num += 1;

                    // Each candidate's overhang is compared with ProjectionAbout, and strict
                    // less-than keeps the smallest i on a tie. If num is zero or less, numfinal
                    // stays -1 and that value is stored and passed on.
                    for (int i = 0; i < num; i++)
                    {
                        // reverse calculate for the position distance
                        double dist = Util.Abs(CalcDistancePreendEavesdpoint(i) - mProjectionAbout);
                        if (dist < min)
                        {
                            numfinal = i;
                            min = dist;
                        }
                    }

                    mNumBricks = numfinal;
                    // In this mode the spacing is the fixed distance itself, so the overhang
                    // follows from the count.
                    mLathingDistance = mFixLathingDistance;

                    mParentCrease.OverhangNotAbout = CalcDistancePreendEavesdpoint(numfinal);
                }
                else // überstehen vorgabe
                {
                    // A zero fixed distance is replaced by 0.34 in this mode instead of aborting.
                    if (Util.Abs(mFixLathingDistance) < 1E-5)
                        mFixLathingDistance = 0.34;

                    mParentCrease.OverhangNotAbout = mProjectionAbout;

                    // With SectionWidth at or below 0.0001, count and spacing keep their previous
                    // values.
                    if (mParentCrease.SectionWidth > 0.0001)
                    {
                        // compute battens
                        double divLength = ComputeDivisionLenght();
                        // Rounds divLength / FixLathingDistance with a 0.51 bias and a minimum of
                        // one. Example: divLength 3.0 and 0.34 give 8.82 + 0.51 = 9.33, so 9 laths
                        // spaced 3.0 / 9 = 0.3333; the spacing fills divLength exactly.
                        int num = (int)(divLength /
                                        mFixLathingDistance +
                                        0.51);

                        if (num < 1)
                            num = 1;

                        mLathingDistance = divLength / num;
                        mNumBricks = num;
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                Globals.ShowError(ex);
                return false;
            }
        }

        /// <summary>
        /// Returns the slope length the evenly spaced laths must fill: (section width + crease
        /// overhang + offset) / cos(pitch), corrected by eaves type, minus the first, last and
        /// ridge distances. Example at 30°: 4.5 / 0.866 = 5.196, plus 0.028 · tan 30° = 0.016 for
        /// eParallel, minus 0.32, 0.32 and 0.06, gives 4.512. A near-vertical pitch returns 0,
        /// which Compute clamps to one lath with spacing 0.
        /// </summary>
        public double ComputeDivisionLenght()
        {
            double pitch = mParentCrease.Pitch;

            double cos = Util.Cos(pitch);

            if (Util.Abs(cos) < 1e-5) return 0;

            double length =
                (mParentCrease.SectionWidth +
                 mParentCrease.Overhang +
                 mOffset) /
                cos;

            double additional = 0.0;
            switch (mEavesType)
            {
                case eEavesType.eParallel:
                    additional =
                        calcEffectiveFirstOverhang();
                    break;
                case eEavesType.eVertikal:
                    break;
                case eEavesType.eVertikalTop:
                    double d = this.LathWidth;
                    if (this.FirstLathLocation ==
                        IxreTia.eLathLocation.eOnEdge)
                        d = this.LathHeight;

                    // eVertikalTop shortens the length by the first lath's depth times tan(pitch),
                    // d being LathHeight when that lath stands on edge.
                    additional = -d * Util.Tan(this.ParentCrease.Pitch);
                    break;
                default:
                    break;
            }

            return
                length +
                additional -
                mFirstLathingDistance -
                mLastLathingDistance -
                mRidgeLathingDistance;
        }

        /// <summary>
        /// Inverse of ComputeDivisionLenght for count i. It projects first + ridge + last + i fixed
        /// steps horizontally, with the eaves correction of opposite sign, minus offset and section
        /// width: the overhang the chain yields. Example at 30° with defaults: 0.70 − 0.016 =
        /// 0.684; for i = 12, 0.866 · (0.684 + 4.08) − 4.0 = 0.126. Returns 0 for a near-vertical
        /// pitch.
        /// </summary>
        private double CalcDistancePreendEavesdpoint(long i)
        {
            double pitch = mParentCrease.Pitch;

            // alle nötigen parameter holen
            double cos = Util.Cos(pitch);

            if (Util.Abs(cos) < 1e-5) return 0;

            double eavesdist = mRidgeLathingDistance +
                               mLastLathingDistance +
                               mFirstLathingDistance;
        
            switch (mEavesType) 
            {
                case IxreTia.eEavesType.eParallel:
                    eavesdist -= latt_shift() * Util.Tan(pitch);
                    break;
                case IxreTia.eEavesType.eVertikal:
                    break;
                case IxreTia.eEavesType.eVertikalTop:
                    double d = this.LathWidth;
                    if (this.FirstLathLocation ==
                        IxreTia.eLathLocation.eOnEdge)
                        d = this.LathHeight;
                    eavesdist += d * Util.Tan(this.ParentCrease.Pitch);
                    break;
                default:
                    break;
            }

            return
                cos *
                (
                    eavesdist + i * mFixLathingDistance
                )
                -
                mOffset -
                mParentCrease.SectionWidth;
        }

        /// <summary>
        /// Extra slope length of an eParallel eaves: RoofDistance times tan(pitch), or 0 without a
        /// parent crease.
        /// </summary>
        double calcEffectiveFirstOverhang()
        {
            if (this.ParentCrease == null)
                return 0;
            
            return
                latt_shift() *
                Util.Tan(this.ParentCrease.Pitch);
        }

        /// <summary>
        /// Rectangle of the given width to the left of x and the given height above y. Corners run
        /// (x−width, y), (x, y), (x, y+height), (x−width, y+height), and Create tags corners by
        /// these indices.
        /// </summary>
        private Poly2  CreateRectPoly(
            double x, 
            double y,
            double width, 
            double height)
        {
            Poly2 poly = 
                new Poly2();
            
            poly.Points.Add(
                new Vector2(
                    x - width, 
                    y));
            
            poly.Points.Add(
                new Vector2(
                    x, 
                    y));

            poly.Points.Add(
                new Vector2(
                    x, 
                    y + height));

            poly.Points.Add(
                new Vector2(
                    x - width, 
                    y + height));
            
            return 
                poly;
        }

        /// <summary>
        /// Eaves-point offset by eaves type: H enters every branch, D only eVertikalTop. mOffset is
        /// taken from x and mOffset · tan(pitch) from y. Example at 30°, H 0.028, offset 0:
        /// eParallel gives (−0.014, 0.024) and eVertikal (0, 0.032). Returns the zero vector
        /// without a parent crease or at near-vertical pitch, and null after an exception is shown.
        /// </summary>
        private Vector2 eaves (double H, double D)
        {
            try
            {
                Vector2 Vret = new Vector2();
                if (mParentCrease == null)
                    return Vret;

                double pitch = mParentCrease.Pitch;

                double cos = Util.Cos(pitch);
                if (Util.Abs(cos) < 1e-5) return Vret;

                double sin = Util.Sin(pitch);
                double tan = Util.Tan(pitch);

                switch (mEavesType)
                {
                    case eEavesType.eParallel: // s_ (XYOffsetEavesLeft), second,s_ (XYOffsetEavesLeft), first,true
                    // default shares the eParallel formula.
                    default:
                        Vret.x -= H * sin + mOffset;
                        Vret.y += H * cos - mOffset * tan;
                        break;
                    case eEavesType.eVertikal: // s_ (XYOffsetEavesLeft), second,s_ (XYOffsetEavesLeft), first,false
                        Vret.x -= mOffset;
                        Vret.y += H / cos - mOffset * tan;
                        break;
                    case eEavesType.eVertikalTop:  // xyoffsetright,xyoffsetleft
                        Vret.x += D * sin - mOffset;
                        Vret.y += H / cos + D * sin * tan - mOffset * tan;
                        break;
                }
                return Vret;
            }
            catch (Exception ex)
            {
                Globals.ShowError(ex);
                return null;
            }
        }

        // calculation a part of shifting the eaves point by parameters
        private Vector2 eaves_point_latt_shift_par()
        {
            // H comes from latt_shift; D is the first lath's depth, LathWidth or LathHeight when
            // it stands on edge.
            double d = this.LathWidth;
            if (this.FirstLathLocation ==
                IxreTia.eLathLocation.eOnEdge)
                d = this.LathHeight;

            return eaves(
                latt_shift(),
                d);
        }

        // calculation a part of shifting the eaves point by parameters
        private Vector2 eaves_latt_shift()
        {
            // Same shift as eaves_point_latt_shift_par, but from the eaves board's RoofDistance
            // and Width; Create uses it for the board polygon's anchor.
            EavesBoard eb = 
                this.ParentCrease.EavesBoard;

            return eaves(
                eb.RoofDistance,
                eb.Width);
        }

        /// <summary>
        /// The lath shift used as H in eaves_point_latt_shift_par and in the tan(pitch) corrections
        /// of ComputeDivisionLenght and CalcDistancePreendEavesdpoint.
        /// </summary>
        private double latt_shift()
        {
            return this.mRoofDistance;
        }

        /// <summary>
        /// Unit-length ray starting at x 0 and the crease's layer height, raised by GetVertWood
        /// when a double roof is present, pointing at angle pitch. Returns a default Line2 at
        /// near-vertical pitch.
        /// </summary>
        private Line2 GetRay()
        {
            double cos = Util.Cos(this.ParentCrease.Pitch);
            if (Util.Abs(cos) < 1e-5)
                return new Line2();

            double pitch = this.ParentCrease.Pitch;

            double sin = Util.Sin(pitch);

            double vert_shift = 0;
            if (this.ParentCrease.WithDoubleRoof)
                vert_shift = this.ParentCrease.GetVertWood(this.ParentCrease.DoubleRoofDistance + this.ParentCrease.DoubleRoofHeight);

            Line2 RayWood =
                new Line2();
            RayWood.p1.x = 0;
            RayWood.p1.y =
                this.ParentCrease.LayerHeight +
                vert_shift;

            RayWood.p2.x = RayWood.p1.x + 1 * cos;
            RayWood.p2.y = RayWood.p1.y + 1 * sin;
            return RayWood;

        }
        #endregion

        #region Properties
        // berechnete lattung
        public double FixLathingDistance
        {
            get { return mFixLathingDistance; }
            set { mFixLathingDistance = value; }
        }
        
        // abstand der latt
        public double LathingDistance 
        {
            // Compute overwrites this with FixLathingDistance in projection mode and with
            // divLength / count otherwise.
            get { return mLathingDistance; }
            set { mLathingDistance = value; }
        }
        
        // max abstand der vertikal unter dem sparren verlaufenden dachhaut vom sparren
        public double RoofDistance
        {
            get { return mRoofDistance; }
            set { mRoofDistance = value; }
        }
        
        // abstand der ersten lattung vom first
        public double RidgeLathingDistance
        {
            get { return mRidgeLathingDistance; }
            set { mRidgeLathingDistance = value; }
        }
        
        // abstand der letzten lattung vom ende
        public double LastLathingDistance
        {
            get { return mLastLathingDistance; }
            set { mLastLathingDistance = value; }
        }
        
        // abstand der ersten lattung from traufpunkt
        public double FirstLathingDistance 
        {
            get { return mFirstLathingDistance; }
            set { mFirstLathingDistance = value; }
        }
        
        // breite der latt
        public double LathWidth
        {
            get { return mLathWidth; }
            set { mLathWidth = value; }
        }
        
        
        // höhe der latt
        public double LathHeight
        {
            get { return mLathHeight; }
            set { mLathHeight = value; }
        }
        
        
        // berechnete überstand hinterem dachschnittpunkt
        public double ProjectionAbout
        {
            // Target overhang in projection mode; in the other mode Compute copies it to the
            // crease's OverhangNotAbout. Not part of the dialog defaults.
            get { return mProjectionAbout; }
            set { mProjectionAbout = value; }
        }

        // außermittigkeit 
        public double Offset
        {
            get { return mOffset; }
            set { mOffset = value; }
        }

        // Anzahl der Latten
        public int NumBricks
        {
            // Compute overwrites this in both modes, in the even-spacing mode only when
            // SectionWidth exceeds 0.0001.
            get { return mNumBricks; }
            set { mNumBricks = value; }
        }
        
        public int TypVarValue
        {
            get { return mTypVarValue; }
            set { mTypVarValue = value; }
        } 
        
        // wird diese lattung gezeichnet ?
        public bool CreateBattens
        {
            // Exposes mCreate under another name; the defaults key stays "mCreate".
            get { return mCreate; }
            set { mCreate = value; }
        }
        
        // überstehen berechnung
        public bool IsProjectionAbout
        {
            get { return mIsProjectionAbout; }
            set { mIsProjectionAbout = value; }
        }

        public eLathLocation FirstLathLocation
        {
            get { return mFirstLathLocation; }
            set { mFirstLathLocation = value; }
        }

        public eEavesType EavesType
        {
            get { return mEavesType; }
            set { mEavesType = value; }
        }
        
        public Crease ParentCrease
        {
            get
            {
                return this.mParentCrease;
            }
            set
            {
                // Has to be set after deserialization, since the crease is not stored.
                this.mParentCrease = value;
            }
        }

        public object Tag
        {
            get
            {
                return mTag;
            }
            set
            {
                mTag = value;
            }
        }
        #endregion
    }


}
