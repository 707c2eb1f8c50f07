namespace A
{
    using Torvolio.CyCore.V2D;
    using devDept.Eyeshot.Entities;

    /// <summary>
    /// The conversion of one workspace entity into drawing objects (written from its caller, Load).
    /// </summary>
    internal partial class DxfDrawing
    {
        /// <summary>
        /// Converts an entity of a visible layer by its type; an entity of a type that is not converted is
        /// counted (entityTypeCounts, the import protocol), so are composite curves, whose pieces the workspace
        /// holds exploded. The converters add what they make to dxfDrawObjects themselves, so the list returned
        /// stays empty. No caller passes the flag set, and nothing says what it selects.
        /// </summary>
        private V2DObjectList ConvertEntity(Entity entity, bool flag)
        {
            V2DObjectList list = new V2DObjectList();
            if (entity == null || !IsLayerName(entity.LayerName))
            {
                return list;
            }

            if (entity is Text)
            {
                AddText((Text)entity);
            }
            else if (entity is Arc)
            {
                AddArc((Arc)entity);
            }
            else if (entity is Circle)
            {
                AddCircle((Circle)entity);
            }
            else if (entity is EllipticalArc)
            {
                AddEllipticalArc((EllipticalArc)entity);
            }
            else if (entity is Ellipse)
            {
                AddEllipse((Ellipse)entity);
            }
            else if (entity is Line)
            {
                AddLine((Line)entity, list);
            }
            else if (entity is LinearPath)
            {
                AddLinearPath((LinearPath)entity, list);
            }
            else if (entity is CompositeCurve)
            {
                AddCompositeCurve((CompositeCurve)entity, list);
            }
            else
            {
                CountEntityType(entity);
            }

            return list;
        }
    }
}
