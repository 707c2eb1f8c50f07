/*
 * Pairs a GridField with the ISceneNode it was created with. Both are fixed at construction; the
 * field is exposed only inside this assembly through Field and to subclasses directly.
 */
using Brivelin.CyCore;
using Brivelin.CyCore.Grids;
using Brivelin.CyVisu.GeometryTypes;
using Brivelin.CyVisu.Public;

namespace Brivelin.CyAEC.Elements.Grids
{
    public class GridFieldNode
    {
        #region fields
        protected readonly GridField field;
        private readonly ISceneNode m_SceneNode;
        #endregion

        #region constructors
        public GridFieldNode(GridField field, ISceneNode sceneNode)
        {
            this.field = field;
            this.m_SceneNode = sceneNode;
        }
        #endregion

        #region public
        
        internal GridField Field { get { return field; } }

        public ISceneNode SceneNode { get { return m_SceneNode; } }
        #endregion
    }
}
