namespace Torvolio.CyCore.Editing.AssignProperties
{
	using System;
	using System.Collections;
	using System.Reflection;
	using System.Windows.Forms;
	
	using Torvolio.CyGUI;
	using Torvolio.CyGUI.Base;
	
	using Torvolio.PrilaZo;
    using Torvolio.PrilaZo.Attributes;

	using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Tools;
    using Application = Torvolio.CyCore.Application;
    using ResourceHelper = Torvolio.CyCore.ResourceHelper;
	

	/// <summary>
	/// Summary description for ToolAssignProperties.
	/// </summary>
	public class ToolAssignProperties : Tool
	{
		private ChooseSourcePropsData sourcePropsData;
		private ChooseTargetData targetData;


		/// <summary>
		/// Tool that copies chosen properties of one source object to user-chosen target objects
		/// through a wizard dialog.
		/// </summary>
		public ToolAssignProperties(Document doc, IBaseObject sourceObject)
			: base(doc, Application.ActiveFoil, null, null, Tool.ExclusiveMode.Exclusive)
		{
            BaseObject baseObject = sourceObject as BaseObject;
            if (baseObject == null)
                return;

            // Get source object, and either the selectable object source object was taken from,
            // or the dialog object of that object.
            // Or simply use the source object itself.
            IBaseObject selectableSourceObject = sourceObject;
            CyDialogFellowObjectList fellowObjectList = null;
            ICyDialogFellowObject fellowObject = sourceObject as ICyDialogFellowObject;
            // Objects that own fellow objects use their own list; a fellow object is replaced by
            // its parent dialog object so that the whole group can be chosen.
            if (baseObject.HasFellowObjects)
                fellowObjectList = baseObject.FellowObjects;
            else if (fellowObject != null)
            {
                BaseObject fellowParent = fellowObject.ParentDialogObject as BaseObject;
                if (fellowParent != null)
                {
                    selectableSourceObject = fellowParent;
                    fellowObjectList = fellowParent.FellowObjects;
                }
            }
            this.sourcePropsData = new ChooseSourcePropsData(selectableSourceObject, fellowObjectList);
            // Without any assignable property the tool warns and leaves both data fields null;
            // ShowDialog then shows nothing.
            if (this.sourcePropsData.PropertyInfo == null || this.sourcePropsData.PropertyInfo.Children.Count == 0)
            {
                MessageBox.Show(ResourceHelper.GetString("msgNoAssignableProperties"), ResourceHelper.GetString("strAssignPropertiesTitle"),
                    MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

			// Initialize target data, and clear the point cursor to avoid crosshair cursor.
			this.targetData = new ChooseTargetData(sourceObject);
			CursorStandard cs = this.cursor as CursorStandard;
			if(cs != null)
					cs.TypeOfCursor = CursorStandard.CursorType.None;
		}

		public override void OnActivate()
		{
			base.OnActivate();

			// Initially a copy dialog should be shown.
            this.ShowDialog(this.targetData != null && this.targetData.GetTargetGraphically);
		}
		
		public override void OnDataReceived(Tool.Result result)
		{
 			base.OnDataReceived (result);

            // Now the copy dialog should be shown again.
            this.ShowDialog(true);
        }

        /// <summary>
        /// A true argument opens the wizard on page 1, false opens its default page.
        /// </summary>
        private void ShowDialog(bool first)
        {
            if (this.sourcePropsData == null || this.targetData == null)
                return;

            // Reset the indication to get the target graphically.
            this.targetData.GetTargetGraphically = false;

            // Setup the dialog.
            CyDialogDataList dialogDataList = new CyDialogDataList(null, 2);
            dialogDataList.Add(this.sourcePropsData);
            dialogDataList.Add(this.targetData);

            CyWizard dialog = new CyWizard();
            dialog.Text = ResourceHelper.GetString("strAssignPropertiesTitle");
            dialog.FinishedDialog += this.OnFinishedDialog;
            // The tool handler is attached before the disposing handler, so the assignment runs
            // before the wizard is disposed.
            dialog.FinishedDialog += OnFinishedDialogDisposeDialog;
            dialog.Disposed += this.OnDialogDisposed;

            // Show the dialog.
            dialog.ShowDialog(Application.MDIWindow, dialogDataList, (first ? 1 : -1));
        }
        private void GetTargets()
        {
            Type type = typeof(BaseObject);
            if (this.sourcePropsData != null)
                type = this.sourcePropsData.SourceObject.GetSelectableType();

            // Setup a tool to select the target, and have it pushed on top of this tool's stack.
            ToolSelectTarget selTool = new ToolSelectTarget(this.Document, type, this.targetData.TargetObjects);
            this.Document.ToolStack.Push(selTool, false);
        }
        /// <summary>
        /// Runs on each dispose of the wizard: either pushes a target selection tool, whose result
        /// comes back via OnDataReceived to reopen the wizard, or ends all tools.
        /// </summary>
        private void OnDialogDisposed(object sender, EventArgs e)
        {
            CyWizard dialog = sender as CyWizard;
            if (dialog != null)
            {
                dialog.FinishedDialog -= this.OnFinishedDialog;
                dialog.FinishedDialog -= OnFinishedDialogDisposeDialog;
                dialog.Disposed -= this.OnDialogDisposed;
            }

            if (this.targetData == null)
                return;

            // Get the target, or exit if no targets specified.
            if (this.targetData.GetTargetGraphically)
                this.GetTargets();
            else
                this.Document.ToolStack.AbortAllTools();
        }
        private void OnFinishedDialog(object sender, CyFinishDialogEventArgs e)
		{
			if(e.Result == DialogResult.OK)
			{
				if (this.sourcePropsData == null || this.targetData == null)
					return;
				
				// When the user asked to pick targets graphically, no assignment is done now;
				// OnDialogDisposed starts the selection instead.
				if (this.targetData.GetTargetGraphically)
					return;
				
				// Initialize a progress dialog.
				CyProgressDialog progressDialog = new CyProgressDialog();
				progressDialog.Text = ResourceHelper.GetString("strAssignPropertiesTitle");
				progressDialog.OverallText = ResourceHelper.GetString("strAssignPropertiesInitializing");
				progressDialog.ShowBothBars = false;
				progressDialog.Show(sender as IWin32Window);
				
				try
				{
					BaseObjectCollList targets;
					BaseObject sourceParent = this.sourcePropsData.SourceObject as BaseObject;
					if(sourceParent != null && sourceParent.HasFellowObjects)
					{
						// Use all target objects plus their fellow objects.
						targets = new BaseObjectCollList(this.targetData.TargetObjects.Count * (sourceParent.FellowObjects.Count + 1));
						targets.AddRange(this.targetData.TargetObjects);
						foreach(IBaseObject target in this.targetData.TargetObjects)
						{
							BaseObject targetParent = target as BaseObject;
							if(targetParent != null && targetParent.HasFellowObjects)
							{
								foreach(ICyDialogFellowObject fellow in targetParent.FellowObjects)
								{	
									BaseObject baseFellow = fellow as BaseObject;
									if(baseFellow != null)
										targets.Add(baseFellow);
								}
							}
						}
					}
					else
                    {
						targets = this.targetData.TargetObjects;
                    }

					// Prepare for update. The 'fireEvent' argument must be false since it's the responsibility of this
					// method to FireChanged for all updated objects.
					BaseObjectCollList copies = this.sourcePropsData.SourceObject.Document.InitializeUpdate(targets,
						ResourceHelper.GetString("strAssignPropertiesUndo"), false);

					// Initialize list of target objects for the assignment procedure.
					ArrayList tobjs = new ArrayList(this.targetData.TargetObjects.Count);
					// Assignment starts from the chosen targets only; fellow objects are reached
					// through FellowObjectIndex inside Assign.
					foreach(IBaseObject item in this.targetData.TargetObjects)
					{
						tobjs.Add(item);
					}

					// Perform the assignment.
                    int counter = 0;
					// Counting walks the same chosen tree as Assign, so the progress maximum
					// matches the number of increments Assign makes.
					CountProps(this.sourcePropsData.PropertyInfo, this.sourcePropsData.SourceObject, ref counter);
					progressDialog.OverallText = ResourceHelper.GetString("strAssignPropertiesAssigning");
					progressDialog.OverallMaximum = counter;
					progressDialog.OverallValue = 0;
					Assign(this.sourcePropsData.PropertyInfo, this.sourcePropsData.SourceObject, tobjs, progressDialog);
					
					// After all assignment are performed for all objects, the individual objects needs
					// to be notified that they are done and finished processing their data.
					progressDialog.OverallText = ResourceHelper.GetString("strAssignPropertiesEvaluating");
					// The maximum excludes fellow objects, while the loop below also counts them,
					// so the bar may pass its maximum.
					progressDialog.OverallMaximum = tobjs.Count;
					progressDialog.OverallValue = 0;
					foreach(IBaseObject target in targets)
					{
						// The cast assumes each target is a BaseObject; any other kind throws
						// here.
						BaseObject baseTarget = (BaseObject) target;
						baseTarget.FireAppliedData(new AppliedDataEventArgs((IList) baseTarget.Properties, null));
						++progressDialog.OverallValue;
					}
					
					// Evaluate graph data for modified document.
                    progressDialog.OverallText = ResourceHelper.GetString("strAssignPropertiesFinalizing");
					this.sourcePropsData.SourceObject.Document.FinalizeUpdate(targets, copies);
					
					// If the source object still belongs to a document, notify that the objects changed.
					if(sourceParent != null && sourceParent.Document != null)
					{
						ChangeObjectsEventArgs cea = new ChangeObjectsEventArgs(sourceParent.Document, targets);
						sourceParent.Document.FireObjectsChangedEvent(cea);
					}
				}
				finally
                {
                    // Always close the progress dialog.
                    progressDialog.Close();
                }
			}
		}
        private static void OnFinishedDialogDisposeDialog(object sender, CyFinishDialogEventArgs e)
        {
            CyWizard dialog = sender as CyWizard;
            if (dialog != null)
                dialog.Dispose();
        }
        /// <summary>
        /// Adds one per chosen node with a non-null source, recursing into CommonList children with
        /// the matching nested source.
        /// </summary>
        private static void CountProps(AssignablePropertyInfo info, object source, ref int counter)
		{
			if(info.Chosen && source != null)
			{
				++counter;
				if(info.PropertyType == AssignablePropertyType.CommonList && info.Children.Count > 0)
				{
					object newSource;
					if(info.PropertyInfo != null)
						newSource = info.PropertyInfo.GetValue(source, null);
					else if(info.FellowObject != null)
						newSource = info.FellowObject;
					else
						newSource = source;
					foreach(AssignablePropertyInfo child in info.Children)
					{
						CountProps(child, newSource, ref counter);
					}
				}
			}
		}
		/// <summary>
		/// Applies one chosen property node from the source to every target, recursing into
		/// CommonList children with nested sources and targets.
		/// </summary>
		private static void Assign(AssignablePropertyInfo info, object source, ArrayList targets, CyProgressDialog progressDialog)
		{
			if(info.Chosen && source != null)
			{
				++progressDialog.OverallValue;
				object val;
				switch(info.PropertyType)
				{
					case AssignablePropertyType.CommonStruct:
						// This one is much easier. call DirectSet() on every target. When there are options,
						// call SettingValue() and SetValue() on the target as well.
						val = info.PropertyInfo.GetValue(source, null);
						foreach(object target in targets)
						{
							if(target != null)
							{
								IAssignableObjectWithOptions targetOptions = target as IAssignableObjectWithOptions;
								// SettingValue runs before the value is written and SetValue
								// after, so a target can react to the options control on both
								// sides.
								if(targetOptions != null)
									targetOptions.SettingValue(info.PropertyInfo, info.OptionsControl);
								info.PropertyInfo.SetValue(target, val, null);
								if(targetOptions != null)
									targetOptions.SetValue(info.PropertyInfo, info.OptionsControl);
							}
						}
						break;
					case AssignablePropertyType.RefCommonData:
						// Retrieve the refenced dialog data as well.
                        object srcValue = info.PropertyInfo.GetValue(source, null);
                        CyDialogData refDataSource = srcValue as CyDialogData;
						if(refDataSource != null)
						{
							foreach(object target in targets)
							{
								if(target != null)
								{
                                    object refDataObject = info.PropertyInfo.GetValue(target, null);
                                    CyDialogData refDataDest = refDataObject as CyDialogData;
									if(refDataDest != null)
                                    {
										IAssignableObjectWithOptions targetOptions = refDataDest as IAssignableObjectWithOptions;
										if(targetOptions != null)
											targetOptions.SettingValue(info.PropertyInfo, info.OptionsControl);
										refDataSource.CopyValuesTo(refDataDest);
										if(targetOptions != null)
											targetOptions.SetValue(info.PropertyInfo, info.OptionsControl);

                                        // It is possible that the referenced dialog object's child is assignable as well.
                                        IAssignableObject assignable = refDataObject as IAssignableObject;
                                        if(assignable != null)
                                            assignable.OnAssignedProperties();
									}
								}
							}
						}
						break;
					case AssignablePropertyType.CommonObject:
						// Retrieve the referenced source object and its CopyValuesTo() method.
						object srcObjectValue = info.PropertyInfo.GetValue(source, null);
						// CopyValuesTo is looked up by reflection on the runtime type; a null
						// source value skips this property.
						MethodInfo copyValMethod = srcObjectValue != null ? srcObjectValue.GetType().GetMethod("CopyValuesTo") : null;
						if(copyValMethod != null)
						{
							// Call CopyValuesTo() with the referenced source object on
							// the referenced destination object (if possible).
							foreach(object target in targets)
							{
								if(target != null)
								{
                                    IAssignableObjectWithOptions targetOptions = target as IAssignableObjectWithOptions;
									if(targetOptions != null)
										targetOptions.SettingValue(info.PropertyInfo, info.OptionsControl);

									object destObjectValue = info.PropertyInfo.GetValue(target, null);
									if(destObjectValue != null)
									{
                                        copyValMethod.Invoke(srcObjectValue, new object[] { destObjectValue });
										if(targetOptions != null)
											targetOptions.SetValue(info.PropertyInfo, info.OptionsControl);

                                        // It is possible that the referenced dialog object's child is assignable as well.
                                        IAssignableObject assignable = destObjectValue as IAssignableObject;
                                        if(assignable != null)
                                            assignable.OnAssignedProperties();
									}
								}
							}
						}
						break;
					case AssignablePropertyType.CommonList:
						if(info.Children.Count == 0)
							break;
						ArrayList newTargets;
						// If property info is present, a real collection should be acted on.
						if(info.PropertyInfo != null)
						{
							val = info.PropertyInfo.GetValue(source, null);
							newTargets = new ArrayList(targets.Count);
							// Targets without a property value add null entries, which the child
							// calls skip.
							for(int i = 0; i < targets.Count; ++i)
								newTargets.Add(info.PropertyInfo.GetValue(targets[i], null));
						}
						else
							if(info.FellowObject != null)
						{
							val = info.FellowObject;
							newTargets = new ArrayList(targets.Count);
							for(int i = 0; i < targets.Count; ++i)
							{
								BaseObject targetObject = targets[i] as BaseObject;
								// Targets lacking a fellow at this index are left out, so
								// newTargets can be shorter than targets.
								if(targetObject != null && targetObject.FellowObjects != null &&
									info.FellowObjectIndex >= 0 && info.FellowObjectIndex < targetObject.FellowObjects.Count)
									newTargets.Add(targetObject.FellowObjects[info.FellowObjectIndex]);
							}
						}
						else
						{
							// Without a property or fellow, the children act on the same source
							// and targets as this node.
							val = source;
							newTargets = targets;
						}
						// Call Assign for all children.
						foreach(AssignablePropertyInfo child in info.Children)
							Assign(child, val, newTargets, progressDialog);
						break;
				}
			}
		}
	}
}
