namespace Brivelin.CyCore.Measuring
{
	using Brivelin.CyCore.Tools;
	using Brivelin.PrilaZo;

	/// <summary>
	/// The Measuring class.
	/// </summary>
	public  class Measuring
	{
		public Measuring()
		{
		}

		/// <summary>
		/// Ignores views that are missing, not graphic, or have no document; the new tool is pushed
		/// on the document's tool stack.
		/// </summary>
		public void OnMeasuringHow1Click(IView activeView)
		{
			if (activeView == null) return;
			if (!activeView.IsGraphicView) return;

			if (activeView.Document != null)
			{
				// Create the tool
				MeasuringTool tool = new MeasuringTool(
					activeView.Document, activeView.ActiveFoil,
					ResourceHelper.GetString(Lang.PP.L(16796)),
					null, Tool.ExclusiveMode.Exclusive, MeasuringType.Distance);

				if (tool != null)
					activeView.Document.ToolStack.Push(tool, true);
			}
		}

		public void OnMeasuringHow2Click(IView activeView)
		{
			if (activeView == null) return;
			if (!activeView.IsGraphicView) return;

			if (activeView.Document != null)
			{
				MeasuringTool tool = new MeasuringTool(
					activeView.Document, activeView.ActiveFoil,
					ResourceHelper.GetString(Lang.PP.L(16796)),
					null, Tool.ExclusiveMode.Exclusive, MeasuringType.LinePoint);

				if (tool != null)
					activeView.Document.ToolStack.Push(tool, true);
			}
		}

		/// <summary>
		/// Edits a fresh default instance, so changes here are not kept anywhere.
		/// </summary>
		public void OnMeasuringRightClick(IView activeView)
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
