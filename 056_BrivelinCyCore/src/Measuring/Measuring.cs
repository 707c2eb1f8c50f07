namespace Torvolio.CyCore.Measuring
{
	using Torvolio.CyCore.Tools;
	using Torvolio.PrilaZo;

	/// <summary>
	/// The Measuring class.
	/// </summary>
	public  class Measuring
	{
		public Measuring()
		{
		}

		/// <summary>
		/// Takes the measuring results shown in the view map (the measuring objects on its view foil
		/// and on the foil) out of the document, without an undo entry.
		/// </summary>
		public static void RemoveExistingMeasuring(Document document, IViewMap viewMap, BFoil foil)
		{
			if (document == null)
			{
				return;
			}

			Collections.BaseObjectCollList measurings = new Collections.BaseObjectCollList();
			foreach (BFoil source in new BFoil[] { viewMap != null ? viewMap.ViewFoil : null, foil })
			{
				if (source == null)
				{
					continue;
				}

				foreach (IBaseObject baseObject in source.BaseObjectList)
				{
					if (baseObject is BMeasuring && !measurings.Contains(baseObject))
					{
						measurings.Add(baseObject);
					}
				}
			}

			foreach (IBaseObject measuring in measurings)
			{
				document.Remove((BaseObject)measuring, Document.UndoMode.None);
			}
		}

		/// <summary>
		/// Ignores views that are missing, not graphic, or have no document; the new tool is pushed
		/// on the document's tool stack.
		/// </summary>
		public static void OnMeasuringHow1Click(IView activeView)
		{
			if (activeView == null) return;
			if (!activeView.IsGraphicView) return;

			if (activeView.Document != null)
			{
				// Create the tool
				MeasuringTool tool = new MeasuringTool(
					activeView.Document, activeView.ActiveFoil,
					ResourceHelper.GetString(A.PP.L(16796)),
					null, Tool.ExclusiveMode.Exclusive, MeasuringType.Distance);

				if (tool != null)
					activeView.Document.ToolStack.Push(tool, true);
			}
		}

		public static void OnMeasuringHow2Click(IView activeView)
		{
			if (activeView == null) return;
			if (!activeView.IsGraphicView) return;

			if (activeView.Document != null)
			{
				MeasuringTool tool = new MeasuringTool(
					activeView.Document, activeView.ActiveFoil,
					ResourceHelper.GetString(A.PP.L(16796)),
					null, Tool.ExclusiveMode.Exclusive, MeasuringType.LinePoint);

				if (tool != null)
					activeView.Document.ToolStack.Push(tool, true);
			}
		}

		/// <summary>
		/// Measures along a polygon (<see cref="MeasuringToolPolygon"/>).
		/// </summary>
		public static void OnMeasuringHow3Click(IView activeView)
		{
			if (activeView != null && activeView.IsGraphicView && activeView.Document != null)
				activeView.Document.ToolStack.Push(new MeasuringToolPolygon(activeView.Document, activeView.ActiveFoil), true);
		}

		/// <summary>
		/// Measures an angle (<see cref="MeasuringToolAngle"/>).
		/// </summary>
		public static void OnMeasuringHow4Click(IView activeView)
		{
			if (activeView != null && activeView.IsGraphicView && activeView.Document != null)
				activeView.Document.ToolStack.Push(new MeasuringToolAngle(activeView.Document, activeView.ActiveFoil), true);
		}

		/// <summary>
		/// Measures along a polygon and writes the result into the drawing as a text
		/// (<see cref="MeasuringToolPolygonText"/>).
		/// </summary>
		public static void OnMeasuringHow5Click(IView activeView)
		{
			if (activeView != null && activeView.IsGraphicView && activeView.Document != null)
				activeView.Document.ToolStack.Push(new MeasuringToolPolygonText(activeView.Document, activeView.ActiveFoil), true);
		}

		/// <summary>
		/// Edits a fresh default instance, so changes here are not kept anywhere.
		/// </summary>
		public static void OnMeasuringRightClick(IView activeView)
		{
			var props = new MeasuringProperties();
			if (props == null)
				return;
			
			props.ShowDialog();
		}

		public void OnMeasuringHow1RightClick(IView activeView)
		{
			ShowProperty();
		}

		/// <summary>	Shows object property.	</summary>
		private void ShowProperty()
		{
			try
			{
				MeasuringProperties props = Application.BaseProps.GetTypedObject(typeof(MeasuringProperties)) as MeasuringProperties;
				if (props == null)
					return;

				System.Windows.Forms.DialogResult result = props.ShowDialog();
			}
			catch (System.Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Debug);
			}
		} // ShowProperty

		public void OnMeasuringHow2RightClick(IView activeView)
		{
			ShowProperty();
		}
	} // Measuring-class
} // namespace [end]
