using Torvolio.CyVisu.Public;
using Torvolio.CyMath;
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;

namespace App.Rendering
{
    /** This class offers the functionality to create a GL renderer */
    internal class GLRendererFactory : IRendererFactory
    {
        /**
            * Interface implementation from IRendererFactory
            */
        public string Name
        {
            get { return "RendererGL"; }
        }
        /**
         * Interface implementation from IRendererFactory
         */
        public IRenderer CreateRenderer()
        {
            return new SceneGraphRenderer(this);
        }
    }

    /** @brief	Render class.
	*/
    internal partial class SceneGraphRenderer : SceneRenderer
    {
        /** @brief 	Data stored for a mesh by this renderer */
        private class BufferEntry
        {
            public int vertexID;
            public int normalID;
            public int texcoordID;
            public int faceNormalID;
            public float[] tangents = null;
            public int lastFrame;
        };

        /** @brief 	Holds mesh render data for multiple possible scene graph references */
        private class BufferEntryDictionary: Dictionary<Guid, BufferEntry>
        {
        };

        private class CameraDepthComparer : IComparer
        {
            private Vector3 cameraPosition;

            public CameraDepthComparer(ICameraNode camera)
            {
                // The camera position is captured once, so a comparer must be rebuilt after the
                // camera moves.
                cameraPosition = camera.Position;
            }

            #region IComparer Member

            public int Compare(object x, object y)
            {
                // Both arguments must be ISceneNode; any other type throws InvalidCastException.
                ISceneNode scenenodeX = (ISceneNode)x;
                ISceneNode scenenodeY = (ISceneNode)y;

                double distX = cameraPosition.GetDistanceTo(scenenodeX.GetWorldPosition());
                double distY = cameraPosition.GetDistanceTo(scenenodeY.GetWorldPosition());

                // Distances within 0.00001 count as equal, so nodes at nearly the same depth keep
                // no defined order between them.
                if (Util.NearEqual(distX, distY, 0.00001))
                    return 0;

                // Farther node sorts first: larger distance returns -1, so an ascending sort
                // yields far-to-near order for translucent drawing.
                if (distY < distX)
                    return -1;

                return 1;
            }

            #endregion
        }
    }
}
