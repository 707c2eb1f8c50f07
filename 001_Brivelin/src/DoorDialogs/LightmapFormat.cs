/*
 * Declares the in-memory record layouts for a lightmap geometry format, with no logic of its own.
 * A header holds an info block and an offset, length and checksum for each of three sections.
 * Lamps, materials, sub-objects, points and areas are gathered in ACO_FILE together with their
 * counts. Several structs embed others by value, such as Vector3Record for coordinates and normals
 * and LM_R_COL_TYP for colours.
 */
using System;
using Torvolio.CyVisu.Public;

namespace DoorDialogs
{
    internal class LightmapFormat
    {
        /// <summary>
        /// A two-component float pair, used by points for their UVCrd field.
        /// </summary>
        internal struct LM_R_V2_TYP
        {
            internal float x;
            internal float y;
        }

        internal struct Vector3Record
        {
            internal float x;
            internal float y;
            internal float z;
        }

        internal struct LM_R_COL_TYP
        {
            internal float r;
            internal float g;
            internal float b;
        }

        /// <summary>
        /// The index arrays are references with no fixed length here, so copying this struct shares
        /// the same arrays, and their size is set wherever they are allocated.
        /// </summary>
        internal struct LM_R_AREA_TYP
        {
            internal float d;
            internal uint[] PInds;
            internal uint[] NInds;
            internal uint Flags;
            internal uint NrmInd;
            internal uint MatInd;
            internal uint TexInd;
        }

        internal struct LM_R_POINT_TYP
        {
            internal Vector3Record Crd;
            internal LM_R_V2_TYP UVCrd;
            internal uint NrmInd;
            internal uint reserved;
        }
        internal struct LM_R_INFO_TYP
        {
            internal uint Flags;
            internal float dx;
            internal float dy;
            internal float dz;
            internal float DefaultZ;
            internal uint NoOfAreas;
            internal uint BytesNeedForTexNames;
            internal byte[] ObjName;
        }

        /// <summary>
        /// Each of the Geo, Pix and Lin sections is described by an offset, a length and a
        /// checksum, all unsigned 32-bit values, while Info is embedded by value.
        /// </summary>
        internal struct LM_R_HEAD_TYP
        {
            internal byte[] Id;
            internal byte[] Extensions;
            internal uint FileLen;
            internal LM_R_INFO_TYP Info;
            internal uint GeoOfs, GeoLen, GeoChkSum;
            internal uint PixOfs, PixLen, PixChkSum;
            internal uint LinOfs, LinLen, LinChkSum;
        }
        internal struct LM_R_LAMP_TYP
        {
            internal LM_R_COL_TYP Col;
            internal Vector3Record Pos;
            internal uint Resvd1, Resvd2;
        }
        internal const uint Bit0 = 0x00000001;
        internal const uint Bit1 = 0x00000002;
        internal const uint Bit2 = 0x00000004;
        internal const uint Bit3 = 0x00000008;
        internal const uint Bit4 = 0x00000010;
        internal const uint Bit5 = 0x00000020;
        internal const uint Bit6 = 0x00000040;
        /// <summary>
        /// Mask covering bits 9 through 14; masking and then shifting right by 9 gives a six-bit
        /// value from 0 to 63, for example 0x1400 yields 10.
        /// </summary>
        internal const uint BitsNineToFourteen = 0x00007e00;
        /// <summary>
        /// Bit4Alt and Bit5Alt carry the same values as Bit4 and Bit5, so a test against either
        /// name matches the same bit.
        /// </summary>
        internal const uint Bit4Alt = 0x00000010;
        internal const uint Bit5Alt = 0x00000020;
        /// <summary>
        /// The FlagN constants are named after their decimal values and each sets a single bit, so
        /// Flag2048 is bit 11.
        /// </summary>
        internal const uint Flag1 = 0x00000001;
        internal const uint Flag2 = 0x00000002;
        internal const uint Flag4 = 0x00000004;
        internal const uint Flag8 = 0x00000008;
        internal const uint Flag16 = 0x00000010;
        internal const uint Flag32 = 0x00000020;
        internal const uint Flag64 = 0x00000040;
        internal const uint Flag128 = 0x00000080;
        internal const uint Flag256 = 0x00000100;
        internal const uint Flag512 = 0x00000200;
        internal const uint Flag1024 = 0x00000400;
        internal const uint Flag2048 = 0x00000800;
        internal struct MaterialRecord
        {
            internal LM_R_COL_TYP Od;
            internal LM_R_COL_TYP Os;
            internal float Alf;
            internal float Ka, Kd, Ks;
            internal float Oe;
            internal uint TexInd;
            internal uint Flags;
            internal uint reserved1;
            internal uint reserved2, reserved3;
        }

        /// <summary>
        /// ACnt is signed while PCnt is unsigned, so mixing them in arithmetic or comparisons needs
        /// a cast.
        /// </summary>
        internal struct LM_R_SUBOB_TYP
        {
            internal Vector3Record BBoxMin;
            internal Vector3Record BBoxMax;
            internal uint PCnt;
            internal int ACnt;
            internal uint Points;
            internal uint Areas;
        }

        /// <summary>
        /// The counts are plain fields beside the arrays, and nothing here ties them together, so
        /// code that resizes an array must also update the matching count.
        /// </summary>
        internal struct ACO_FILE
        {
            internal uint LampCnt;
            internal uint MatCnt;
            internal uint TexCnt;
            internal uint SubobjCnt;
            internal uint PNrmCnt;
            internal uint ANrmCnt;
            internal uint AllPCnt;
            internal uint AllACnt;

            internal LM_R_LAMP_TYP[] Lamps;
            internal MaterialRecord[] Mats;
            internal String[] Texs;  // Texture Names
            internal ITexture[] cygTexs; // Kollektion aller visualisierten MaterialTexturen
            internal LM_R_SUBOB_TYP[] SubObs;
            internal Vector3Record[] PNrms; // Points Normals
            internal Vector3Record[] ANrms; // Area Normals
            internal LM_R_POINT_TYP[] AllPoints;
            internal LM_R_AREA_TYP[] AllAreas;
        }

    }
}
