using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using System;
using System.Runtime.InteropServices;

namespace Torvolio.CyVisu.Public
{
    /// <summary>
    /// Dual COM interface with no DispId attributes, so dispatch ids and vtable slots follow
    /// declaration order. Members may only be added at the end.
    /// </summary>
    [ComVisibleAttribute(true), Guid("50C62556-36CD-47D2-AC96-0BB79FFD00D8"),
    InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface ITransformControl
    {



        // *******************************************************************
        // Eigenschaften

        // *******************************************************************
		// Target - verwendet TransformControl als Quelle und Ziel der Daten

		ISceneNode Target { get; set; }

		
		
		
		// *******************************************************************
        // GetTransform- ruft LocalTransform von Target ab

        Transform3D GetTransform();

		// *******************************************************************
        // SetTransform - setzt LocalTransform in Target

        void SetTransform(Transform3D trans);

        /// <summary>
        /// Overload that takes a Matrix4 instead of a Transform3D.
        /// </summary>
        void SetTransform(Matrix4 trans);

		// *******************************************************************
        // MoveBy - bewegt das Target

        void MoveBy(double dx, double dy, double dz);
        /// <summary>
        /// Same parameters as MoveBy(double, double, double) under its own name. COM exports
        /// overloads as names like MoveBy_2, which are easy to confuse with MoveBy2.
        /// </summary>
        void MoveBy2(double dx, double dy, double dz);
        void MoveBy(Vector3 delta);

        void MoveBy(double dx, double dy);
        void MoveBy(Vector2 delta);

		// *******************************************************************
        // MoveTo - setzt die Translation des Targets

        void MoveTo(double x, double y);
        void MoveTo(Vector2 pos);

        void MoveTo(double x, double y, double z);
        /// <summary>
        /// Same parameters as MoveTo(double, double, double) under its own name. This is distinct
        /// from the suffixed names COM gives to overloads.
        /// </summary>
        void MoveTo2(double x, double y, double z);
        void MoveTo(Vector3 pos);

		// *******************************************************************
        // ResetTranslate - setzt die Translation des Targets auf 0

        void ResetTranslate();

        /// <summary>
        /// Returns the translation as a Vector3 and leaves the target's transform unchanged.
        /// </summary>
        Vector3 ExtractTranslate();

        // *******************************************************************
        // ScaleBy - skaliert das Target

        void ScaleBy(double sx, double sy, double sz);
 
        void ScaleBy(Vector3 sv);

        void ScaleBy(double sx, double sy);

        void ScaleBy(Vector2 sv);

        /// <summary>
        /// This is a separate operation from ScaleBy with the same overload set. Callers must pick
        /// the one they mean.
        /// </summary>
        void PreScaleBy(double sx, double sy, double sz);

        void PreScaleBy(Vector3 sv);

        void PreScaleBy(double sx, double sy);

        void PreScaleBy(Vector2 sv);

        // *******************************************************************
        // ResetScale - setzt die Skalierung des Targets auf 1

        void ResetScale();

        // *******************************************************************
        // RotateEuler - rotiert das Target um 3 Eulerwinkel

        void RotateX(double angle);
        void RotateY(double angle);
        void RotateZ(double angle);
        void Rotate(double angle);      

        void Rotate(double rx, double ry, double rz);      
        void Rotate(Vector3 rot);

        /// <summary>
        /// Unlike RotateX, RotateY and RotateZ, this takes an explicit pivot point and axis
        /// direction.
        /// </summary>
        void Rotate(Vector3 center, Vector3 axis, double angle);

        // *******************************************************************
        // ResetRotation - setzt die Rotation des Targets auf null

        void ResetRotation();

        /// <summary>
        /// Describes the mirror as a point and a direction. The overload below takes a Plane
        /// instead.
        /// </summary>
        void Mirror(Vector3 center, Vector3 axis);
        void Mirror(Plane plane);

        // *******************************************************************
        // Reset - setzt die Rotation und Translation des Targets auf null

        void Reset();

    }
}
