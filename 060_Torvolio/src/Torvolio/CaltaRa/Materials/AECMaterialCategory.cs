/*
 * Models one node in a tree of material categories: each node holds a name, its own material list,
 * a list of child categories and a link to its parent. Cloning goes through the copy constructor,
 * which copies both lists with their Copy method but reuses the source's parent reference.
 */
using Torvolio.CaltaRa.Collections;

namespace Torvolio.CaltaRa.Materials
{
    using System;

    public class AECMaterialCategory : ICloneable
    {
        public AECMaterialCategory(string name) : this(name, (AECMaterialCategory) null)
        {
        }

        /// <summary>
        /// Setting the parent here does not add this node to the parent's Children list, so callers
        /// must add it there themselves.
        /// </summary>
        public AECMaterialCategory(string name, AECMaterialCategory parent)
        {
            this.catName = name;
            this.catMaterials = new AECMaterialList();
            this.catParent = parent;
            this.catChildren = new AECMaterialCategoryList();
        }

        /// <summary>
        /// A null source throws a NullReferenceException on the first field access.
        /// </summary>
        public AECMaterialCategory(AECMaterialCategory source)
        {
            this.catName = source.catName;
            this.catMaterials = source.catMaterials.Copy();
            this.catParent = source.catParent;
            this.catChildren = source.catChildren.Copy();
        }

        public object Clone()
        {
            return new AECMaterialCategory(this);
        }

        public string Name
        {
            get
            {
                return this.catName;
            }
        }        

        public AECMaterialCategory Parent
        {
            get
            {
                return this.catParent;
            }
        }

        public AECMaterialCategoryList Children
        {
            get
            {
                return this.catChildren;
            }
        }

        public AECMaterialList Materials
        {
            get
            {
                return this.catMaterials;
            }
        }

        private string catName;

        private AECMaterialList catMaterials;

        private AECMaterialCategory catParent;

        private AECMaterialCategoryList catChildren;
    }
}
