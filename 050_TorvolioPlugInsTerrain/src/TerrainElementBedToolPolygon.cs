namespace Torvolio.Plugins.Terrain
{
	using Torvolio.CaltaRa;
	using Torvolio.CaltaRa.Elements.Terrain;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyCore.Cursors;
	using Torvolio.CyCore.Graphics3D;
	using Torvolio.CyCore.Tools;
	using Torvolio.CyGUI;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyMath;
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// A <see cref="CyCore.Tools.Tool"/> class used to create a <see cref="TerrainElementBed"/> object.
	/// </summary>
	/// <remarks>
	/// The tool properties of this tool are valid between 
	/// <see cref="Application.OnBeginToolProperties"/> message is sent and
	/// before any task modifies the properties.
	/// </remarks>
	public class TerrainElementBedToolPolygon : ToolPolygon
	{
		/// <summary>
		/// These are the bed properties the next drawn bed is built from. They are also exposed to
		/// the dialog through Properties.
		/// </summary>
		private TerrainElementBedProperties tlsProps;
		/// <summary>
		/// This is the property list registered for TerrainElementBed. The bed constructor receives
		/// the whole list, including the border entry.
		/// </summary>
		private readonly BasePropertiesCollList currentProps;

		/// <summary>
		/// Initializes a new instance of the <see cref="TerrainElementBedToolPolygon"/> class.
		/// </summary>
		/// <param name="doc">Current document.</param>
		/// <param name="foil">Specifies the destination <see cref="CyCore.BFoil">foil</see> of the current editing operation. If it is <see langword="null"/>, then <see cref="CyCore.BFoil.Active">foil.Active</see> is used. If <whiteSpace>Active</whiteSpace> is <see langword="null"/> also,<br/>then <paramref name="doc"/>.<see cref="CyCore.BGroup.Root">Root</see> is used.
		/// </param>
		/// <param name="undoText">Undo title of this operation.</param>
		/// <param name="cursor">Specifies the <see cref="CyCore.Cursors.Cursor">cursor</see> of the tool. If <see langword="null"/> then <see cref="Cursor"/> class is used to create a default cursor.</param>
		/// <param name="exclusiveMode">Specifies the way the tool handles escape messages.</param>
		public TerrainElementBedToolPolygon(Document doc, BFoil foil, string undoText, Torvolio.CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode)
			: base(doc, foil, undoText, cursor, exclusiveMode, PolyType.Closed)
		{
			if (cursor == null)
			{
				CreateDefaultCursor(true);
			}
			currentProps = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(TerrainElementBed), 0);
			// Properties already stored for beds are reused, so settings carry over between uses
			// of the tool. Defaults are read and a new set is registered only when none exists.
			tlsProps = currentProps.GetTypedObject(typeof(TerrainElementBedProperties)) as TerrainElementBedProperties;
			if (tlsProps == null)
			{
				tlsProps = new TerrainElementBedProperties(true);
				tlsProps.ReadDefaults(new CyDialogDefaultsEventArgs(tlsProps, false));
				currentProps.Add(tlsProps);
			}
			// A count of one means only the bed properties are present, so a border entry is added
			// once. Later constructions find it already in the list.
			if (currentProps.Count == 1)
			{
				var borderProps = new TerrainBorderProperties(typeof(TerrainElementBed), 0);
				currentProps.Add(borderProps);
			}


		}

		private void CreateBed()
		{
			// Duplicate points are removed before the outline is handed over, so repeated clicks
			// on one spot do not become zero-length edges.
			Poly.RemoveDuplicates();
			tlsProps.Poly = Poly;
			var bed = new TerrainElementBed(this.document, currentProps);
			var env = AECManager.GetEnvironment(document);
			// The bed goes to the tool's foil only when that foil is listed under the terrain's
			// foil. Otherwise it goes to the terrain foil itself.
			var destFoil = env.Terrain.TerrainObject.Foil.BaseObjectList.Contains(Foil) ? Foil : env.Terrain.TerrainObject.Foil;
			this.document.Insert(bed, destFoil, ResourceHelper.GetString("strInsertBed"));
			// The points are cleared so the next polygon starts empty.
			Poly.Points.Clear();
		}


		/// <summary>
		/// This method is called exactly once when the current tool is finished.
		/// </summary>
		/// <remarks>
		/// This is the place for aborting tools to return their resources.
		/// Usually aborting interactive tools are aborted if another tool replaces them.
		/// </remarks>
		/// <param name="aborted"><see langword="true"/> if the current tool was aborted.</param>
		/// <returns>The result of the execution of this method.</returns>
		public override Result Finish(bool aborted)
		{
			// The base finish runs first so the polygon is complete. A bed is created only when
			// the tool was not aborted and the polygon still holds points.
			var retVal = base.Finish(aborted);
			if (!aborted && Poly.Points.Count > 0)
			{
				CreateBed();
				return Result.Finished;
			}
			return retVal;
		}

		/// <summary>
		/// Sends a the transferredPoint to appropriate objects.
		/// </summary>
		/// <param name="point">The point.</param>
		/// <returns>The result of the execution of the tool.</returns>
		protected override Result TransferPoint(Vector3 point)
		{
			// A bed is created when this point completes the closed polygon.
			var result = base.TransferPoint(point);
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
			{
				CreateBed();
			}
			return result;
		}

		/// <summary>
		/// Sends a message to the tool when a key is pressed.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">A <see cref="KeyEventArgs"/> that contains the event data.</param>
		/// <param name="viewMap">The <see cref="CyCore.IViewMapGeo"/> object.</param>
		/// <returns>The <see cref="Result"/> of the execution of the tool.</returns>
		public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
		{
			var result = base.OnKeyDown(sender, e, viewMap);
			if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
			{
				// The bed is created here, and the finished state is reported to the caller as
				// NoAction.
				CreateBed();
				return Result.NoAction;
			}
			else
			{
				return result;
			}
		}

		/// <summary>
		/// Gets the tool properties for this instance, which are used in the 
		/// <see cref="TerrainElementBedPropertiesPage"/> dialog
		/// in order to modify tool or object properties.
		/// </summary>
		/// <value>
		/// The <see cref="BasePropertiesCollList"/> of tool properties for this instance.
		/// </value>
		public override BasePropertiesCollList Properties
		{
			get
			{
				// Each call returns a new list holding only the bed properties. The border entry
				// is not included.
				var retVal = new BasePropertiesCollList();
				retVal.Add(tlsProps);
				return retVal;
			}
		}
	}
}
