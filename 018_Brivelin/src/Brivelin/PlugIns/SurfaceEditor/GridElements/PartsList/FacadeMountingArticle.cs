using System;
using System.Data;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.PrilaZo.Attributes;

namespace Brivelin.PlugIns.SurfaceEditor.GridElements.PartsList
{
    [Serializable, ClassVersion( MY_CURRENT_VERSION )]
    public sealed class FacadeMountingArticle
        : FacadeArticle
    {
        /// <summary>
        /// Feeds the ClassVersion attribute on the class.
        /// </summary>
        private const int MY_CURRENT_VERSION = 1;


        // Construction
        internal FacadeMountingArticle( ArticleType a ) : base( a ) { }

        public FacadeMountingArticle( DataRow dataRow, ArticleType articleType )
            : base( dataRow, articleType ) { }

        public FacadeMountingArticle( SerializationInfo info, StreamingContext context ) : base( info, context )
        {
            // An article saved without this entry keeps it null.
            this.MountingSystem = Torvolio.PrilaZo.Serialization.Util.Deserialize<String>( info, "mountingSystem", null );
        }

        public FacadeMountingArticle( FacadeMountingArticle source ) : base( source )
        {
            // Only this and the deserializing constructor set MountingSystem; after the other
            // constructors here it stays null until assigned.
            this.MountingSystem = source.MountingSystem;
        }


        // Properties
        public String MountingSystem { get; set; }


        // Methods - Externe Interfaces
        /// <summary>Serialisierung - Schnittstelle</summary>
        /// <param name="info">zu ergänzende Eigenschaften</param>
        /// <param name="context">beliebig, nicht verwendet</param>
        public override void GetObjectData( SerializationInfo info, StreamingContext context )
        {
            base.GetObjectData( info, context );
            info.AddValue( "mountingSystem", this.MountingSystem );
        } //GetObjectData


        /// <summary>Artikel klonen</summary>
        public override object Clone()
        {
            // Cloning goes through the copy constructor, so a clone gets the base state plus
            // MountingSystem; sharing the string reference is enough because strings are
            // immutable.
            return new FacadeMountingArticle( this );
        } //Clone
    } //class FacadeMountingArticle
} //namespace
