/*
 * Declares the COM-visible texture contract: a named, GUID-tagged image with width, height, an
 * alpha flag and a uint pixel array, plus physical width and height as doubles. CreateNew builds a
 * texture from a size and CreateFromImage builds one from a Bitmap. CreateBitmap turns a texture
 * back into a Bitmap, GetTexel samples it, and CopyFrom and CopyTo copy between instances.
 * WriteChunk and ReadChunk have the same stream signatures as on ISceneNode. ReferenceCount has a
 * setter as well as a getter, so callers can change it directly.
 */
using Torvolio.PrilaZo;
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.IO;

namespace Torvolio.CyVisu.Public
{
    /// <summary>
    /// Unlike ISceneNode, its members carry no DispId, so COM assigns their dispatch ids and
    /// late-bound clients reach them by name.
    /// </summary>
    [ComVisibleAttribute(true), Guid("737A2E37-979D-4497-9BC1-72BE590CD147"),
    InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ITexture: ICloneable
    {
        // *******************************************************************
        // Name

        string Name { set; get; }

	    // *******************************************************************
		// GUID

		Guid GUID { get; set; }

        // *******************************************************************
		// Factory - Klasse, die eine Textur konkret erzeugen kann

		ITextureFactory Factory { get; }

        // *******************************************************************
        // Width

        int Width { get; }

        // *******************************************************************
        // Height

        int Height { get; }

        // *******************************************************************
        // AlphaChannel

        bool AlphaChannel { get; set; }

        // *******************************************************************
        // Pixels
        uint[] Pixels { get; }

        // *******************************************************************
		// Tag

        object Tag { get; set; }

        // *******************************************************************
		// ReferenceCount

        int ReferenceCount { get; set; }

        // *******************************************************************
		// LockDispose

        bool LockDispose { get; set; }

        // *******************************************************************
        // Memory	
        // *******************************************************************
        // CreateNew - erzeugt neue Textur

        void CreateNew(int newWidth, int newHeight);

        // *******************************************************************
        // CreateFromImage
        // // erzeugt neue Textur aus einem DIB

        bool CreateFromImage(Bitmap image);

        // *******************************************************************
        // CreateBitmap - erzeugt DIB aus der Textur

        void Clear(uint value);
        /// <summary>
        /// The returned Bitmap is a System.Drawing object that implements IDisposable, so whoever
        /// receives it should dispose it.
        /// </summary>
        Bitmap CreateBitmap();
        /// <summary>
        /// Two ways to read a color. This one takes double texture coordinates, a filter switch and
        /// a Color4 argument, and returns nothing. The overload below takes integer pixel positions
        /// and returns a System.Drawing.Color.
        /// </summary>
        void GetTexel(double u, double v, bool filter, Color4 outColor);
        Color GetTexel(int xPos, int yPos);

        // *******************************************************************
        // CopyFrom
        // // kopiert von einer anderen texture

        void CopyFrom(ITexture sourceTexture);

        // *******************************************************************
        // CopyTo

        void CopyTo(ITexture targetTexture);

        // *******************************************************************
        // File
        // *******************************************************************
        // WriteChunk - speichert die Textur

        int WriteChunk(Stream inStream);

        // *******************************************************************
        // ReadChunk - liest die Textur

        bool ReadChunk(Stream inStream, int dataLen);

        // *******************************************************************
        // PhysicalWidth

        double PhysicalWidth { get; set; }

        // *******************************************************************
        // PhysicalHeight

        double PhysicalHeight { get; set; }

    }
}
