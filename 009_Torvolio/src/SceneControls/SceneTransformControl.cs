using System;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace SceneControls
{
    ///<summary>Transformations of scene nodes.</summary>
    [Serializable]
    class SceneTransformControl : ITransformControl
    {
        /// <summary>
        /// Null until Target is assigned; every method below dereferences it without a check, so
        /// Target must be set before any transform call.
        /// </summary>
        private ISceneNode target = null;

        /// <summary> Set target object for managing by this control. </summary>
        public virtual ISceneNode Target
        {
            get { return target; }
            set { target = value; }
        }


	#region ITransformControl Members

        /// <summary> Get copy of actual node local transformation. </summary>
        public virtual Transform3D GetTransform()
        {
            // Returns a clone so callers can edit the result without changing the node or skipping
            // the renderer notification.
            return (Transform3D)target.LocalTransform.Clone();
        }
        
        /// <summary> Set both matrix and decomposed transformation. </summary>
        public virtual void SetTransform(Transform3D trans)
        {
            target.LocalTransform.CopyValuesFrom(trans);
            // CopyValuesFrom alone does not set Dirty here; the flag is raised explicitly so the
            // copied values are picked up. The Matrix overload below does not set it.
            target.LocalTransform.Dirty = true;
            DoObjectTransformed();
        }
        ///<summary> Set matrix transformation only. Decomposed control members are not affected. </summary>
        public virtual void SetTransform(Matrix4 trans)
        {
            // Only the matrix is replaced; decomposed move, scale and rotate values keep their old
            // contents and may no longer agree with it.
            target.LocalTransform.Matrix = trans;
            DoObjectTransformed();
        }
        ///<summary> Move actual transformed control by vector. </summary>
        public virtual void MoveBy(double dx, double dy, double dz)
        {
            target.LocalTransform.Move(dx, dy, dz);
            DoObjectTransformed();
        }
        ///<summary> Move actual transformed control by vector. </summary>
        public virtual void MoveBy2(double dx, double dy, double dz)
        {
            // Same body as MoveBy(double, double, double); both reach the same Move call and both
            // notify renderers.
            target.LocalTransform.Move(dx, dy, dz);
            DoObjectTransformed();
        }
        ///<summary> Move actual transformed control by vector. </summary>
        public virtual void MoveBy(Vector3 delta)
        {
            target.LocalTransform.Move(delta);
            DoObjectTransformed();
        }
        ///<summary> Move actual control by vector. Used only when operating 2D scene. </summary>
        public virtual void MoveBy(double dx, double dy)
        {
            target.LocalTransform.Move(dx, dy);
            DoObjectTransformed();
        }
        ///<summary> Move actual control by vector. Used only when operating 2D scene. </summary>
        public virtual void MoveBy(Vector2 delta)
        {
            target.LocalTransform.Move(delta);
            DoObjectTransformed();
        }
        ///<summary> Move actual control to position. Used only when operating 2D scene. </summary>
        public virtual void MoveTo(double x, double y)
        {
            target.LocalTransform.MoveTo(x, y);
            DoObjectTransformed();
        }
        ///<summary> Move actual control to position. Used only when operating 2D scene. </summary>
        public virtual void MoveTo(Vector2 pos)
        {
            target.LocalTransform.MoveTo(pos);
            DoObjectTransformed();
        }
        ///<summary> Move actual control to position. </summary>
        public virtual void MoveTo(double x, double y, double z)
        {
            target.LocalTransform.MoveTo(x, y, z);
            DoObjectTransformed();
        }
        ///<summary> Move actual control to position. </summary>
        public virtual void MoveTo2(double x, double y, double z)
        {
            // Same body as MoveTo(double, double, double).
            target.LocalTransform.MoveTo(x, y, z);
            DoObjectTransformed();
        }
        ///<summary> Move actual control to position. </summary>
        public virtual void MoveTo(Vector3 pos)
        {
            target.LocalTransform.MoveTo(pos);
            DoObjectTransformed();
        }
        /// <summary> Restore default translate values. </summary>
        public virtual void ResetTranslate()
        {
            target.LocalTransform.ResetTranslate();
            DoObjectTransformed();
        }
        /// <summary> Extract translation from value matrix. </summary>
        public virtual Vector3 ExtractTranslate()
        {
            // Read-only: nothing changes, so no renderer is notified.
            return target.LocalTransform.ExtractTranslate();
        }

        /// <summary> Apply extra scale. </summary>
        public virtual void ScaleBy(double sx, double sy, double sz)
        {
            target.LocalTransform.Scale(sx, sy, sz);
            DoObjectTransformed();
        }
        /// <summary> Apply extra scale. </summary>
        public virtual void ScaleBy(Vector3 sv)
        {
            target.LocalTransform.Scale(sv);
            DoObjectTransformed();
        }
        /// <summary> Apply extra scale. Used only when operating 2D scene. </summary>
        public virtual void ScaleBy(double sx, double sy)
        {
            target.LocalTransform.Scale(sx, sy);
            DoObjectTransformed();
        }
        /// <summary> Apply extra scale. Used only when operating 2D scene. </summary>
        public virtual void ScaleBy(Vector2 sv)
        {
            target.LocalTransform.Scale(sv);
            DoObjectTransformed();
        }
        /// <summary> Apply extra pre-scale. </summary>
        public virtual void PreScaleBy(double sx, double sy, double sz)
        {
            // PreScale is the counterpart of Scale. Which side of the existing transform each
            // applies to is decided by LocalTransform, so swapping the two can change the result
            // once rotation or translation is present.
            target.LocalTransform.PreScale(sx, sy, sz);
            DoObjectTransformed();
        }
        /// <summary> Apply extra pre-scale. </summary>
        public virtual void PreScaleBy(Vector3 sv)
        {
            target.LocalTransform.PreScale(sv);
            DoObjectTransformed();
        }
        /// <summary> Apply extra pre-scale. Used only when operating 2D scene. </summary>
        public virtual void PreScaleBy(double sx, double sy)
        {
            target.LocalTransform.PreScale(sx, sy);
            DoObjectTransformed();
        }
        /// <summary> Apply extra pre-scale. Used only when operating 2D scene. </summary>
        public virtual void PreScaleBy(Vector2 sv)
        {
            target.LocalTransform.PreScale(sv);
            DoObjectTransformed();
        }
        /// <summary> Restore default scale values. </summary>
        public virtual void ResetScale()
        {
            target.LocalTransform.ResetScale();
            DoObjectTransformed();
        }

        /// <summary> Apply extra rotation, angle in radians. </summary>
        public virtual void RotateX(double angle)
        {
            target.LocalTransform.RotateX(angle);
            DoObjectTransformed();
        }
        /// <summary> Apply extra rotation, angle in radians. </summary>
        public virtual void RotateY(double angle)
        {
            target.LocalTransform.RotateY(angle);
            DoObjectTransformed();
        }
        /// <summary> Apply extra rotation, angle in radians. </summary>
        public virtual void RotateZ(double angle)
        {
            target.LocalTransform.RotateZ(angle);
            DoObjectTransformed();
        }
        /// <summary> Apply extra rotation, angle in radians. </summary>
        public virtual void Rotate(double angle)
        {
            // Single-angle form with no axis given, in radians like the others; Rotate(Math.PI) is
            // a half turn.
            target.LocalTransform.Rotate(angle);
            DoObjectTransformed();
        }
        /// <summary> Apply extra rotation, angles in radians. </summary>
        public virtual void Rotate(double rx, double ry, double rz)
        {
            target.LocalTransform.Rotate(rx, ry, rz);
            DoObjectTransformed();
        }
        /// <summary> Apply extra rotation, angles in radians. </summary>
        public virtual void Rotate(Vector3 rot)
        {
            target.LocalTransform.Rotate(rot);
            DoObjectTransformed();
        }
        /// <summary> Apply extra rotation, angle in radians. </summary>
        /// <param name="center"> center of rotation. </param>
        /// <param name="axis"> axis of rotation. </param>
        public virtual void Rotate(Vector3 center, Vector3 axis, double angle)
        {
            // Rotation turns about the given center and axis rather than the origin; angle is in
            // radians, so 90 degrees is about 1.5708.
            target.LocalTransform.Rotate(center, axis, angle);
            DoObjectTransformed();
        }
        /// <summary> Restore default scene rotation values. </summary>
        public virtual void ResetRotation()
        {
            target.LocalTransform.ResetRotation();
            DoObjectTransformed();
        }

        /// <summary> Apply extra mirror transformation. </summary>
        public virtual void Mirror(Vector3 center, Vector3 axis)
        {
            // The mirror is defined by a center point and an axis vector, both passed unchanged to
            // LocalTransform.
            target.LocalTransform.Mirror(center, axis);
            DoObjectTransformed();
        }
        /// <summary> Apply extra mirror transformation. </summary>
        public virtual void Mirror(Plane plane)
        {
            target.LocalTransform.Mirror(plane);
            DoObjectTransformed();
        }

        /// <summary> Restore default transformation values and initialize matrix with unit matrix. </summary>
        public virtual void Reset()
        {
            // Clears translate, scale and rotation together and sets the matrix to identity,
            // unlike the separate Reset methods above, which each clear one part.
            target.LocalTransform.Reset();
            DoObjectTransformed();
        }
        /// <summary>
        /// Called after each mutation, never before, so renderers that read the node during
        /// ObjectTransformed see the new transform.
        /// </summary>
        private void DoObjectTransformed()
        {
            // Every mutating method ends here, so a change made straight on target.LocalTransform,
            // bypassing this control, reaches no renderer until the next call through it.
            foreach (IRenderer r in SceneManager.Renderers)
            {
                // Passes null instead of the target node, so renderers learn only that some object
                // moved, not which one; they have to redraw or re-check broadly.
                r.ObjectTransformed(null);
            }
        }
	#endregion
    }
}
