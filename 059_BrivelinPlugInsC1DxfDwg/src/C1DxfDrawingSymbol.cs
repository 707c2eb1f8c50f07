/*
 * Represents an imported DXF/DWG drawing as a symbol in a document, holding its 2D object list and
 * offering a custom task that adjusts its scaling. The object list is written under "Objects",
 * read back in the serialization constructor, and once deserialization finishes it is passed this
 * symbol through PromoteOwner. The scale factors live in a C1DxfDrawingProperties entry reached
 * through DrawingProps.
 */
using System;
using System.Windows.Forms;

using Brivelin.CyCore;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.Enumerations;

using Brivelin.CyCore.Graphics2D;
using Brivelin.CyCore.V2D;

using Brivelin.CyMath;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Attributes;

using Brivelin.CyGUI.Base;

using Brivelin.CyCore.UndoRedo;

using Brivelin.CyCore.Tools;
using Brivelin.CyCore.Tools.ToolSteps;

using Brivelin.CyCore.DxfDwg;
using MelviZa.Dxf;

using System.Runtime.Serialization;
using Brivelin.CyGUI.CPL;

using Brivelin.CyCore.GUI.Toolbars;
using Brivelin.PrilaZo.DesignUtilsUI;

using Brivelin.CyAEC;

namespace Brivelin.Plugins.C1DxfDwg
{
    [Serializable()]
    public class C1DxfDrawingSymbol : Brivelin.CyCore.Graphics2D.BSymbol, Brivelin.CyCore.ICustomTaskProvider
    {
        public C1DxfDrawingSymbol(Document doc, V2DObjectList v2dObjectList, string fileName) : base(doc, v2dObjectList, fileName)
        {
            //DXF/DWG import - To Change to low wall painting layer
            DrawingPriority = AECManager.wallDrawingPriority - 2;
        }

        public C1DxfDrawingSymbol(C1DxfDrawingSymbol source) : base(source)
        {
        }

        protected C1DxfDrawingSymbol(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {
            // Reads the list under the same "Objects" key GetObjectData writes; ownership is set
            // later in OnDeserializationFinished.
            v2dObjects = (V2DObjectList)info.GetValue("Objects", typeof(V2DObjectList));
        }

        public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("Objects", v2dObjects);
        }

        public override string GetTypeName(TypeNameCase nameCase)
        {
            // Default and Protocol share one resource string, Plural has its own, and every other
            // case falls back to the base name.
            switch(nameCase)
            {
                case TypeNameCase.Default:
                case TypeNameCase.Protocol:
                    return ResourceHelper.GetString("strDXFSymbol");

                case TypeNameCase.Plural:
                    return ResourceHelper.GetString("strDrawingPlural");

                default:
                    return base.GetTypeName(nameCase);
            }
        }

        public override object Clone()
        {
            C1DxfDrawingSymbol newMe = new C1DxfDrawingSymbol(this);
            // A regular clone gets a fresh objectGuid so it is a separate object, whereas
            // CloneUndo returns the copy constructor's result without a new objectGuid.
            newMe.objectGuid = Guid.NewGuid();
            return newMe;
        }

        public override object CloneUndo()
        {
            return new C1DxfDrawingSymbol(this);
        }

        public override void OnDeserialization(object sender)
        {
            try
            {
                // Any exception from the base step is swallowed, so deserialization carries on.
                base.OnDeserialization(sender);
            }
            catch
            {
            }
        }

        public override void OnDeserializationFinished()
        {
            base.OnDeserializationFinished();

            if(v2dObjects != null)
                v2dObjects.PromoteOwner(this);
        }

        [AssignableProperty(typeof(ResourceHelper), "strDrawingProps", AssignablePropertyType.Single)]
        public virtual C1DxfDrawingProperties DrawingProps
        {
            get
            {
                // Yields null when no properties entry of this type is attached, because the
                // lookup result is cast with as.
                return objectProps.GetTypedObject(typeof(C1DxfDrawingProperties)) as C1DxfDrawingProperties;
            }
        }


		/// <summary>
		/// Appends the mnuAdjustScaling task after any base tasks and returns true.
		/// </summary>
		public override bool AddCustomTasks(CustomTaskList customTasks)
		{
			bool hasCustomTasks = base.AddCustomTasks(customTasks);
			
			customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuAdjustScaling"), new EventHandler(OnScaling_Click), Shortcut.None));
			return true;
		}

		private void OnScaling_Click(object aSender, EventArgs aEvents)
		{
			try
			{
				// Pushes a scaling tool for this symbol onto the document's tool stack; a failure
				// is only logged with its stack trace.
				ToolScaleC1DxfSymbol t = new ToolScaleC1DxfSymbol(this, ResourceHelper.GetString("mnuAdjustScaling")); 
	
				objectDocument.ToolStack.Push(t,true);
			}
			catch(Exception excep)
			{
				Logging.Log(this, excep.StackTrace, LoggingType.Error);			
			}
		}
	}
}
