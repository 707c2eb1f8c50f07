namespace Torvolio.CyNcStruct.NcNodeTypes
{
    /// <summary>
    /// 	 Structure contains axis-types</summary>
    public struct AxisTyp
    {
        /// <summary>
        /// start value (10000)</summary>
        public const int eBEGIN = 10000;

        /// <summary>
        /// reserved (10000)</summary>
        public const int eCOMMON = eBEGIN;

        /// <summary>
        /// spline-axis (10999)</summary>
        public const int eSPLINE = eBEGIN + 999;
        /// <summary>
        /// end (11000)</summary>
        public const int eEND = eBEGIN + 1000;

        /// <summary>
        /// 	 contains axis-types "Panel".
        /// </summary>
        public struct Panel
        {
            /// <summary>
            /// 	 start value (10401)</summary>
            public const int eBegin = AxisTyp.eBEGIN + 401;
            /// <summary>
            /// 	 end (10499)</summary>
            public const int eEnd = eBegin + 98;
        }

        /// <summary>
        /// 	 Structure contains Timber-axis-tpye</summary>
        public struct Timber
        {
            /// <summary>
            /// start value (10001)</summary>
            public const int eBEGIN = AxisTyp.eBEGIN + 1;

            /// <summary>
            /// rafter (10006)</summary>
            public const int eRAFTER = eBEGIN + 5;

            /// <summary>
            /// collar-beam (10010)</summary>
            public const int eCOLLARBEAM = eBEGIN + 9;

            /// <summary>
            /// angle rafter (10019)</summary>
            public const int eANGLERAFTER = eBEGIN + 18;

            /// <summary>
            /// hip rafter (10019)</summary>
            public const int eHIPRAFTER = eBEGIN + 18;

            /// <summary>
            /// valley rafter (10020)</summary>
            public const int eVALLEYRAFTER = eBEGIN + 19;

            /// <summary>
            /// valley-board (10021)</summary>
            public const int eVALLEYBOARD = eBEGIN + 20;

            /// <summary>
            /// curved valley-board (10024)</summary>
            public const int eCURVEDVALLEYBOARD = eBEGIN + 23;

            /// <summary>
            /// purlin (10008)</summary>
            public const int ePURLIN = eBEGIN + 7;

            /// <summary>
            /// trimmer-bearing (10023)</summary>
            public const int eTRIMMERJOINT = eBEGIN + 22;

            /// <summary>
            /// packing-piece (10022)</summary>
            public const int ePACKINGPIECE = eBEGIN + 21;

            /// <summary>
            /// end (10199)</summary>
            public const int eEnd = eBEGIN + 198;
        }

        /// <summary>
        /// 	 Structure contains roof-details-axis-tpye</summary>
        public struct RoofDetails {
            /// <summary>
            /// start (10300)</summary>
            public const int eBEGIN = AxisTyp.eBEGIN + 300;

            /// <summary>
            /// reserved (10300)</summary>
            public const int eCOMMON = eBEGIN;

            /// <summary>
            /// roof rain gutter (10301)</summary>
            public const int eRAIN_GUTTER = eBEGIN + 1;

            /// <summary>
            /// ridge tile (10302)</summary>
            public const int eRIDGE_TILE = eBEGIN + 2;

            /// <summary>
            /// verge ridge (10303)</summary>
            public const int eVERGE_TILE_LEFT = eBEGIN + 3;

            /// <summary>
            /// verge ridge (10304)</summary>
            public const int eVERGE_TILE_RIGHT = eBEGIN + 4;

            /// <summary>
            /// valley metal (10305)</summary>
            public const int eVALLEY_METAL = eBEGIN + 5;

            /// <summary>
            /// end (10399)</summary>
            public const int eEND = eBEGIN + 99;
        }

        /// <summary>
        /// 	 Structure contains steel-axis-tpye</summary>
        public struct Steel
        {
            /// <summary>
            /// start (10200)</summary>
            public const int eBEGIN = AxisTyp.eBEGIN + 200;
            /// <summary>
            /// girder (10201)</summary>
            public const int eGIRDER = eBEGIN + 1;
            /// <summary>
            /// strap (10202)</summary>
            public const int eSTRAP = eBEGIN + 2;

            /// <summary>
            /// tie-back (10203)</summary>
            public const int eTIEBACK = eBEGIN + 3;

            /// <summary>
            /// end (10299)</summary>
            public const int eEND = eBEGIN + 99;
        }

    }

    /// <summary>
    /// 	 Structure contains CNC-machine-types</summary>
    public struct CNCMachineTyp
    {
        /// <summary>
        /// start (0)</summary>
        public const int eBEGIN = 0;

        /// <summary>
        /// saw cut (100)</summary>
        public const int eSAW_CUT = eBEGIN + 100;

        /// <summary>
        /// valley cut (101)</summary>
        public const int eVALLEY_CUT = eBEGIN + 101;

        /// <summary>
        /// hip ridge (102)</summary>
        public const int eHIP_RIDGE_CUT = eBEGIN + 102;

        /// <summary>
        /// V-cut (103)</summary>
        public const int eVCUT = eBEGIN + 103;

        /// <summary>
        /// dado with saw (109)</summary>
        public const int eDADO_WITH_SAW = eBEGIN + 109;

        /// <summary>
        /// birdmouth (200)</summary>
        public const int eBIRDMOUTH = eBEGIN + 200;

        /// <summary>
        /// valley rafter (201)</summary>
        public const int eVALLEY_RAFTER_BDM = eBEGIN + 201;

        /// <summary>
        /// sloping (202)</summary>
        public const int eSLOPING_BDM = eBEGIN + 202;

        /// <summary>
        /// hip rafter half (203)</summary>
        public const int eHIP_RAFTER_BDM_HALF = eBEGIN + 203;

        /// <summary>
        /// hip rafter (2031)</summary>
        public const int eHIP_RAFTER_BDM = eBEGIN + 2031;

        /// <summary>
        /// rising (205)</summary>
        public const int eRISING_BDM = eBEGIN + 205;

        /// <summary>
        /// blind (210)</summary>
        public const int eBLIND_BDM = eBEGIN + 210;

        /// <summary>
        /// seat cut (300)</summary>
        public const int eHOUSE_SEAT_CUT = eBEGIN + 300;

        /// <summary>
        /// parallel-housing (301)</summary>
        public const int ePARALLELO_HOUSING = eBEGIN + 301;

        /// <summary>
        /// lap joint (302)</summary>
        public const int eLAP_JOINT = eBEGIN + 302;

        /// <summary>
        /// seathing cut (303)</summary>
        public const int eSEATHING_CUT = eBEGIN + 303;

        /// <summary>
        /// beam end lap (304)</summary>
        public const int eBEAM_END_LAP = eBEGIN + 304;

        /// <summary>
        /// plumb housing (305)</summary>
        public const int ePLUMB_HOUSING = eBEGIN + 305;

        /// <summary>
        /// compound housing (306)</summary>
        public const int eCOMPOUND_HOUSING = eBEGIN + 306;

        /// <summary>
        /// 3D-pocket (308)</summary>
        public const int e3D_POCKET = eBEGIN + 308;

        /// <summary>
        /// drilling (400)</summary>
        public const int eDRILLING = eBEGIN + 400;

        /// <summary>
        /// beam end (401)</summary>
        public const int eBEAM_END_DRILLING = eBEGIN + 401;

        /// <summary>
        /// beaveled (402)</summary>
        public const int eBEVELED_DRILLING = eBEGIN + 402;

        /// <summary>
        /// tenon horizonal (500)</summary>
        public const int eTENON_HORIZ = eBEGIN + 500;

        /// <summary>
        /// tenon vertical (501)</summary>
        public const int eTENON_VERT = eBEGIN + 501;

        /// <summary>
        /// mortise horizontal (502)</summary>
        public const int eMORTISE_HORZ = eBEGIN + 502;

        /// <summary>
        /// mortise vertical (503)</summary>
        public const int eMORTISE_VERT = eBEGIN + 503;

        /// <summary>
        /// mortise end horzontal (504)</summary>
        public const int eMORTISE_END_HORZ = eBEGIN + 504;

        /// <summary>
        /// mortise end vertical (505)</summary>
        public const int eMORTISE_END_VERT = eBEGIN + 505;

        /// <summary>
        /// marking (600)</summary>
        public const int eMARKING = eBEGIN + 600;

        /// <summary>
        /// blocking groove (700)</summary>
        public const int eBLOCKING_GROOVE = eBEGIN + 700;

        /// <summary>
        /// slot (800)</summary>
        public const int eSLOT = eBEGIN + 800;

        /// <summary>
        /// profile concave (900)</summary>
        public const int ePROFILE_CONCAVE = eBEGIN + 900;

        /// <summary>
        /// profile convex (901)</summary>
        public const int ePROFILE_CONVEX = eBEGIN + 901;

        /// <summary>
        /// profile complex (902)</summary>
        public const int ePROFILE_COMPLEX = eBEGIN + 902;

        /// <summary>
        /// shoulder girt (1000)</summary>
        public const int eSHOULDER_GIRT = eBEGIN + 1000;

        /// <summary>
        /// shoulder brace (1001)</summary>
        public const int eSHOULDER_BRACE = eBEGIN + 1001;

        /// <summary>
        /// ridge lap (1100)</summary>
        public const int eRIDGE_LAP = eBEGIN + 1100;

        /// <summary>
        /// scarf simple (1200)</summary>
        public const int eSCARF_SIMPLE = eBEGIN + 1200;

        /// <summary>
        /// scarf joint (1300)</summary>
        public const int eSCARF_JOINT = eBEGIN + 1300;

        /// <summary>
        /// planing (1400)</summary>
        public const int ePLANING = eBEGIN + 1400;

        /// <summary>
        /// chamfer (1502)</summary>
        public const int eCHAMFER = eBEGIN + 1502;

        /// <summary>
        /// log home (1600)</summary>
        public const int eLOG_HOME = eBEGIN + 1600;

        /// <summary>
        /// doveail horizontal (1700)</summary>
        public const int eDOVETAIL_HORZ = eBEGIN + 1700;

        /// <summary>
        /// dovetail vertical (1701)</summary>
        public const int eDOVETAIL_VERT = eBEGIN + 1701;

        /// <summary>
        /// dovetail angled mortiese (1702)</summary>
        public const int eDOVETAIL_ANGLED_MORTIESE = eBEGIN + 1702;

        /// <summary>
        /// dovetail vertical mortiese (1703)</summary>
        public const int eDOVETAIL_VERT_MORTIESE = eBEGIN + 1703;

        /// <summary>
        /// dovetail horizontal end mortiese (1704)</summary>
        public const int eDOVETAIL_HORZ_END_MORTIESE = eBEGIN + 1704;

        /// <summary>
        /// opening solid (9501)</summary>
        public const int eOPENING_SOLID = eBEGIN + 9501;

        /// <summary>
        /// 	 end (9999)</summary>
        public const int eEND = eBEGIN + 9999;
    }

    /// <summary>
    /// 	 Structure contains macro-types</summary>
    public struct MacroTyp
    {
        /// <summary>
        /// 	 start value (20000)</summary>
        public const int eBEGIN = 20000;
        /// <summary>
        /// 	 macro group (20001)</summary>
        public const int eGROUP = eBEGIN + 1;

        /// <summary>
        /// 	 cnc-goup (20002)</summary>
        public const int eCNC = eGROUP + 1;

        /// <summary>
        /// 	 end (9999)</summary>
        public const int eEND = CNCMachineTyp.eEND;
    }
}
