/*
 * Adds predefined writer settings to the IOOptions bag. Each method first stores a default value
 * under a string key through the indexer, then registers a PropertyDefinition under the same key.
 * The definition carries a localized display name, the value type, a localized category and a
 * localized description. The key strings in each pair must stay identical, because the value and
 * its definition are linked only by that key.
 */
using System;
using Torvolio.PrilaZo.Windows.Forms;

namespace Torvolio.PrilaZo.IO
{
    public class WriterOptions : IOOptions
    {
        /// <summary>
        /// The three preview settings share the "strPreview" category, so they are grouped
        /// together.
        /// </summary>
        public void AddDefaultPreviewProperties(bool withPreview, int previewWidth, int previewHeight)
        {
            this["WithPreview"] = withPreview;
            this["PreviewWidth"] = previewWidth;
            this["PreviewHeight"] = previewHeight;

            // The declared types bool and Int32 match the boxed defaults stored just above.
            this.Properties.Add(new PropertyDefinition(
                "WithPreview",
                ResourceHelper.GetString("strWithPreview"),
                typeof(bool),
                ResourceHelper.GetString("strPreview"),
                ResourceHelper.GetString("strWithPreviewDesc")
            ));
            this.Properties.Add(new PropertyDefinition(
                "PreviewWidth",
                ResourceHelper.GetString("strPreviewWidth"),
                typeof(Int32),
                ResourceHelper.GetString("strPreview"),
                ResourceHelper.GetString("strPreviewWidthDesc")
            ));
            this.Properties.Add(new PropertyDefinition(
                "PreviewHeight",
                ResourceHelper.GetString("strPreviewHeight"),
                typeof(Int32),
                ResourceHelper.GetString("strPreview"),
                ResourceHelper.GetString("strPreviewHeightDesc")
            ));
        }
        /// <summary>
        /// This stores the preview name under the plain key "Name", in the same preview category as
        /// the size settings.
        /// </summary>
        public void AddPreviewNameProperty(string defaultValue)
        {
            this["Name"] = defaultValue;
            this.Properties.Add(new PropertyDefinition(
                "Name",
                ResourceHelper.GetString("strPreviewName"),
                typeof(string),
                ResourceHelper.GetString("strPreview"),
                ResourceHelper.GetString("strPreviewNameDesc")
            ));
        }
        /// <summary>
        /// The embedding settings go under the "strCommon" category rather than the preview
        /// category, and they are typed as FileEmbeddingType.
        /// </summary>
        public void AddDefaultIncludeObjectsProperty(FileEmbeddingType includeObjects)
        {
            this["IncludeObjects"] = includeObjects;
            this.Properties.Add(new PropertyDefinition(
                "IncludeObjects",
                ResourceHelper.GetString("strIncludeObjects"),
                typeof(FileEmbeddingType),
                ResourceHelper.GetString("strCommon"),
                ResourceHelper.GetString("strIncludeObjectsDesc")
            ));
        }
        /// <summary>
        /// Mirrors the objects setting, but uses the key "IncludeTextures" and its own resource
        /// strings.
        /// </summary>
        public void AddDefaultIncludeTexturesProperty(FileEmbeddingType includeTextures)
        {
            this["IncludeTextures"] = includeTextures;
            this.Properties.Add(new PropertyDefinition(
                "IncludeTextures",
                ResourceHelper.GetString("strIncludeTextures"),
                typeof(FileEmbeddingType),
                ResourceHelper.GetString("strCommon"),
                ResourceHelper.GetString("strIncludeTexturesDesc")
            ));
        }
    }
}
