using System;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyMath;

namespace Torvolio.CaltaRa.Elements.OpeningConstruction {
	/// <summary>
	/// This class represents a fillings raster.
	/// </summary>
	[Serializable()] 
	public class Raster : System.ICloneable, ICopyable<Raster>, System.Runtime.Serialization.ISerializable {
		/// <summary>
		/// Not serialized; after deserialization it stays null until ReconstructReferences is
		/// called, and ApplyParameters needs it to emit warnings.
		/// </summary>
		Construction parentConstruction;

		/// <summary>
		/// Column widths in order from the left; the sum is Width and node i lies at the sum of the
		/// first i entries.
		/// </summary>
		readonly BaseList<double> fieldsX;
		readonly BaseList<double> fieldsY;

		/// <summary>
		/// Smallest size a field may keep or reach when a dimension parameter is applied; a
		/// parameter that would go below it is left unhandled.
		/// </summary>
		const double minFieldSize = 0.1;

		/// <summary>
		/// Creates a new instance of this class.
		/// </summary>
		/// <param name="parentConstruction"></param>
		public Raster(Construction parentConstruction) {
			this.parentConstruction = parentConstruction;
			this.fieldsX = new BaseList<double>();
			this.fieldsY = new BaseList<double>();
		}

		/// <summary>
		/// Copy constructor.
		/// </summary>
		/// <param name="srcRaster"></param>
		public Raster(Raster srcRaster) {
			if (srcRaster == null) {
				throw new BaseArgumentNullException("srcRaster");
			}
			// The lists are created empty here and filled by SetValuesAt, which also takes over
			// the source's parent construction.
			this.fieldsX = new BaseList<double>(srcRaster.fieldsX.Count);
			this.fieldsY = new BaseList<double>(srcRaster.fieldsY.Count);
			srcRaster.SetValuesAt(this);
		}

		/// <summary>
		/// Constructor used to de-serialize objects.
		/// </summary>
		/// <param name="info">Serialization Info object.</param>
		/// <param name="context">Streaming context.</param>
		protected Raster(
			System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context
		) {
			// The parent construction is not part of the stream and must be set again via
			// ReconstructReferences.
			this.fieldsX = (BaseList<double>)info.GetValue("fieldsX", typeof(BaseList<double>));
			this.fieldsY = (BaseList<double>)info.GetValue("fieldsY", typeof(BaseList<double>));
		}
		#region [ICloneable User code]

		/// <summary>
		/// Creates a deep copy of this instance.
		/// </summary>
		/// <returns>A deep copy of this instance.</returns>
		public virtual object Clone() {
			return new Raster(this);
		}
		#endregion

		#region [ICopyable Members]

		/// <summary>
		/// Makes a deep copy of this instance. The destination will be the value of this instance.
		/// </summary>
		/// <param name="destination">The destination (must not be null).</param>
		public virtual void CopyValuesTo(Raster destination) {
			if (destination == null) {
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this) {
				return;
			}
			destination.CopyValuesFrom(this);
		}

		/// <summary>
		/// Makes a deep copy of the source. The destination will be the value of the source instance.
		/// </summary>
		/// <param name="source">The source (must not be null).</param>
		public virtual void CopyValuesFrom(Raster source) {
			if (source == null) {
				throw new BaseArgumentNullException("source");
			}
			if (source == this) {
				return;
			}
			source.SetValuesAt(this);
		}
		#endregion

		#region [ISerializable Members]
		
		/// <summary>
		/// Method used to serialize objects of this class.
		/// </summary>
		/// <param name="info">Serialization Info object.</param>
		/// <param name="context">Streaming context.</param>
		public virtual void GetObjectData(System.Runtime.Serialization.SerializationInfo info,
			System.Runtime.Serialization.StreamingContext context) {
			info.AddValue("fieldsX", this.fieldsX);
			info.AddValue("fieldsY", this.fieldsY);
		}
		#endregion

		/// <summary>
		/// The x-values of each column's (field's) width.
		/// </summary>
		public BaseList<double> FieldsX {
			get {
				return this.fieldsX;
			}
		}

		/// <summary>
		/// The y-values of each row's (field's) height.
		/// </summary>
		public BaseList<double> FieldsY {
			get {
				return this.fieldsY;
			}
		}

		/// <summary>
		/// The fillings width. If it is set, the fields are resized accordingly.
		/// </summary>
		public double Width {
			get {
				double result = 0.0;
				foreach (double size in this.fieldsX) {
					result += size;
				}
				return result;
			}
			set {
				double width = this.Width;
				// Equal within tolerance means nothing to do, so existing unequal field sizes are
				// kept.
				if (CyMath.Util.NearEqual(width, value)) {
					return;
				}
				// Zero or negative widths are ignored and the old sizes stay. Otherwise all
				// columns get the same size, e.g. 3 columns set to 1.5 become 0.5 each.
				if (CyMath.Util.NearZero(value) || value < 0.0) {
					return;
				}
				// With no columns the loop does nothing, so Width stays 0 whatever value is set.
				width = (value / this.fieldsX.Count);
				for (int i = 0; i < this.fieldsX.Count; i++) {
					this.fieldsX[i] = width;
				}
			}
		}

		/// <summary>
		/// The fillings height. If it is set, the fields are resized accordingly.
		/// </summary>
		public double Height {
			get {
				double result = 0.0;
				foreach (double size in this.fieldsY) {
					result += size;
				}
				return result;
			}
			set {
				double height = this.Height;
				if (CyMath.Util.NearEqual(height, value)) {
					return;
				}
				// Same rules as Width: zero or negative values are ignored and all rows get equal
				// height.
				if (CyMath.Util.NearZero(value) || value < 0.0) {
					return;
				}
				height = (value / this.fieldsY.Count);
				for (int i = 0; i < this.fieldsY.Count; i++) {
					this.fieldsY[i] = height;
				}
			}
		}
	
		/// <summary>
		/// This is a list of fillings raster parameters. It is used to define the fillings raster,
		/// so any change is reflected in the fillings raster.
		/// </summary>
		public void ApplyParameters(ParameterList parameters) {
			// Handled flags from an earlier call would otherwise make parameters be skipped.
			parameters.ResetHandledStates();
			
			// Raster parameters must be handled so first:
			foreach (Parameter param in parameters) {
				if (param is ParameterRaster) {
					ApplySingleFieldSizeParameter(param);
				}
			}

			// Then (currently there are no other types):
			int n = 0;
			int c = parameters.Count;
			// Later passes retry parameters that could not be applied yet, since applying one can
			// change field sizes and make room for another. At most Count passes keep this from
			// running forever.
			while (parameters.ContainsUnhandledRasterParameters() && n < c) {
				foreach (Parameter param in parameters) {
					if ((!param.Handled) && (param is ParameterRaster)) {
						ApplySingleFieldSizeParameter(param);
					}
				}
				++n;
			}

			// Any parameter that has not not been handled must be not applicable:
			if (parameters.ContainsUnhandledRasterParameters()) {
				foreach (Parameter param in parameters) {
					if (!param.Handled && param is ParameterRaster) {
						this.parentConstruction.AddErrorMessage(
							string.Format(ResourceHelper.GetString("msgParameterNotApplied"), param.Name));
						param.Handled = true;
					}
				}
			}
		}

		/// <summary>
		/// This method returns a point in raster space.
		/// </summary>
		/// <remarks>
		/// There may be more than one point if there are fields of zero size.
		/// This method returns the belonging to the particular raster node,
		/// but in most cases this belonging is not important.
		/// </remarks>
		/// <param name="node">Coordinates describing the raster node.</param>
		/// <returns>A point in raster space.</returns>
		public Vector2 GetRasterPoint(RasterNode node) {
			if (node == null) {
				throw new BaseArgumentNullException("node");
			}
			return GetRasterPoint(node.NodeX, node.NodeY);
		}

		/// <summary>
		/// This method returns a point in raster space.
		/// </summary>
		/// <remarks>
		/// There may be more than one point if there are fields of zero size.
		/// This method returns the belonging to the particular raster node,
		/// but in most cases this belonging is not important.
		/// </remarks>
		/// <param name="rasterNodeX">x-Coordinate describing the raster node.</param>
		/// <param name="rasterNodeY">y-Coordinate describing the raster node.</param>
		/// <returns>A Vector2 objects representing the raster coordinates.</returns>
		public Vector2 GetRasterPoint(int rasterNodeX, int rasterNodeY) {
			// Valid node indices run from 0 to Count inclusive, since n fields have n + 1 nodes.
			if (rasterNodeX < 0 || rasterNodeX > this.fieldsX.Count) {
				throw new BaseArgumentOutOfRangeException("node", "Invalid raster coordinate.");
			}
			if (rasterNodeY < 0 || rasterNodeY > this.fieldsY.Count) {
				throw new BaseArgumentOutOfRangeException("node", "Invalid raster coordinate.");
			}

			double x = 0.0;
			// Example: fieldsX {0.5, 0.3, 0.2} and node 2 gives x = 0.8.
			for (int i = 0; i < rasterNodeX; i++) {
				x += this.fieldsX[i];
			}

			double y = 0.0;
			for (int i = 0; i < rasterNodeY; i++) {
				y += this.fieldsY[i];
			}

			return new Vector2(x, y);
		}

		/// <summary>
		/// This method returns a raster node if the point is a raster coordinate (no interpolation
		/// is done.
		/// </summary>
		/// <param name="rasterPoint">A Vector2 object representing the raster coordinates.</param>
		/// <returns>A raster node or null, if rasterPoint is not a raster node.</returns>
		public RasterNode GetRasterNode(Vector2 rasterPoint) {
			if (rasterPoint == null) {
				throw new BaseArgumentNullException("rasterPoint");
			}

			int indexX = -1;
			int indexY = -1;

			// Node 0 is matched by a near-zero coordinate on its own, because the loop below only
			// checks the right or upper edge of each field.
			if (CyMath.Util.NearZero(rasterPoint.x)) {
				indexX = 0;
			}
			else {
				double rasterPos = 0.0;
				for (int i = 0; i < this.fieldsX.Count; i++) {
					rasterPos += this.fieldsX[i];
					// With zero-size fields several nodes share a position; the first match wins.
					if (CyMath.Util.NearEqual(rasterPoint.x, rasterPos)) {
						indexX = i + 1;
						break;
					}
				}
			}

			if (CyMath.Util.NearZero(rasterPoint.y)) {
				indexY = 0;
			}
			else {
				double rasterPos = 0.0;
				for (int i = 0; i < this.fieldsY.Count; i++) {
					rasterPos += this.fieldsY[i];
					if (CyMath.Util.NearEqual(rasterPoint.y, rasterPos)) {
						indexY = i + 1;
						break;
					}
				}
			}
			// Null unless both coordinates hit a node within tolerance.
			return ((indexX < 0 || indexY < 0) ? null : new RasterNode(this, indexX, indexY));
		}

		/// <summary>
		/// This method reconstructs internal references to parent objects.
		/// </summary>
		/// <param name="parentConstruction">The new parent construction.</param>
		public void ReconstructReferences(Construction parentConstruction) {
			this.parentConstruction = parentConstruction;
		}

		/// <summary>
		/// Copies the list contents, so the destination never shares a list with the source.
		/// </summary>
		void SetValuesAt(Raster destination) {
			destination.parentConstruction = this.parentConstruction;
			destination.fieldsX.Clear();
			destination.fieldsX.AddRange(this.fieldsX);
			destination.fieldsY.Clear();
			destination.fieldsY.AddRange(this.fieldsY);
		}

		void ApplySingleFieldSizeParameter(Parameter paramRaw) {
			if (!(paramRaw is ParameterRaster)) {
				return;
			}
			ParameterRaster param = (ParameterRaster)paramRaw;

			BaseList<double> fieldsSizeList = (param.IsHorizontal ? this.fieldsX : this.fieldsY);
			RasterNode node0 = param.Node0;
			RasterNode node1 = param.Node1;
			int index0 = (param.IsHorizontal ? node0.NodeX : node0.NodeY);
			int index1 = (param.IsHorizontal ? node1.NodeX : node1.NodeY);
			int nFields = (param.IsHorizontal ? fieldsX.Count : fieldsY.Count);

			if (param.Node2 == null) {
				// Simple case: the raster size of parameter does not affect the optic size of the filling.

				// If size is already equal to the parameter don't do anything:
				double rasterLength = this.GetRasterPoint(node0).GetDistanceTo(this.GetRasterPoint(node1));
				if (CyMath.Util.NearEqual(rasterLength, param.Length)) {
					param.Handled = true;
					return;
				}

				// This is the last line or the first line that should change. Warn and return.
				if (index1 == 0 || index1 >= nFields) {
					parentConstruction.AddErrorMessage(ResourceHelper.GetString("msgParameterNotAllowed"));
					param.Handled = true;
					return;
				}

				// Calculate the length that of the last line to change.
				// Make sure that the last line to change is not smaller than the optic length.
				// If there is not enough space, remove the last fields or change the first field.
				double lenDif = (param.Length - rasterLength);
				int from, n, lastChangingField;
				// If node1 lies before node0, the affected fields start at index1 and the field
				// before index1 absorbs the change.
				if (index1 < index0) {
					from = index1;
					n = (index0 - index1);
					lastChangingField = (index1 - 1);
				}
				else {
					from = index0;
					n = (index1 - index0);
					lastChangingField = index1;
				}

				// Test: is there enough space to enlarge or reduce the affected fields?
				if (rasterLength + lenDif <= n * minFieldSize || (fieldsSizeList[lastChangingField] - lenDif) <= minFieldSize) {
					// Dimension-Parameter will not be handled.
					return;
				}

				// The last field is used to extend the selected fields.
				{
					// Example: Length 1.2 over n = 2 fields gives 0.6 each. If the span was 1.0,
					// lenDif is 0.2 and the absorbing field shrinks by 0.2.
					double fieldSize = param.Length / n;
					for (int i = from; i < from + n; i++) {
						fieldsSizeList[i] = fieldSize;
					}
					fieldsSizeList[lastChangingField] -= lenDif;
				}
				param.Handled = true;
			}
			else {
				// Symmetric case: the parameter spans from node1 over node0 to node2.
				int index2 = (param.IsHorizontal ? param.Node2.NodeX : param.Node2.NodeY);

				// If size is already equal to the parameter don't do anything:
				Vector2 rasterPoint0 = this.GetRasterPoint(param.Node0);
				Vector2 rasterPoint1 = this.GetRasterPoint(param.Node1);
				Vector2 rasterPoint2 = this.GetRasterPoint(param.Node2);
				if (CyMath.Util.NearEqual(rasterPoint1.GetDistanceTo(rasterPoint2), param.Length)) {
					param.Handled = true;
					return;
				}

				// This is the last line or the first line that should change. Warn and return.
				if (index1 == 0 || index1 >= nFields || index2 == 0 || index2 >= nFields) {
					parentConstruction.AddErrorMessage(ResourceHelper.GetString("msgParameterNotAllowed"));
					param.Handled = true;
					return;
				}

				// Calculate the lengths on both sides of the middle node and their differences
				// to one half of the parameter's length.
				double lengthLeft = rasterPoint0.GetDistanceTo(rasterPoint1);
				double lengthRight = rasterPoint0.GetDistanceTo(rasterPoint2);
				// Each side is set to half the parameter length, so node0 ends up centred between
				// node1 and node2.
				double lengthLeftDif = (0.5 * param.Length - rasterPoint0.GetDistanceTo(rasterPoint1));
				double lengthRightDif = (0.5 * param.Length - rasterPoint0.GetDistanceTo(rasterPoint2)); 
				int fromLeft = index1;
				// Assumes node1 before node0 before node2; otherwise nLeft or nRight is not
				// positive.
				int nLeft = (index0 - index1);
				int fromRight = index0;
				int nRight = (index2 - index0);
				int lastChangingFieldLeft, lastChangingFieldRight;
				lastChangingFieldLeft = index1 - 1;
				lastChangingFieldRight = index2;

				// Check bounds
				if (lastChangingFieldLeft < 0 || lastChangingFieldLeft >= fieldsSizeList.Count) {
					return;
				}
				if (lastChangingFieldRight < 0 || lastChangingFieldRight >= fieldsSizeList.Count) {
					return;
				}

				// Test: is there enough space to enlarge or reduce the affected fields?
				if (lengthLeft + lengthLeftDif <= nLeft * minFieldSize || (fieldsSizeList[lastChangingFieldLeft] - lengthLeftDif) <= minFieldSize) {
					// Dimension-Parameter will not be handled.
					return;
				}
				if (lengthRight + lengthRightDif <= nRight * minFieldSize || (fieldsSizeList[lastChangingFieldRight] - lengthRightDif) <= minFieldSize) {
					// Dimension-Parameter will not be handled.
					return;
				}

				// The last field is used to extend the selected fields.
				double fieldSize = 0.5 * param.Length / nLeft;
				for (int i = fromLeft; i < fromLeft + nLeft; i++) {
					fieldsSizeList[i] = fieldSize;
				}
				fieldsSizeList[lastChangingFieldLeft] -= lengthLeftDif;

				fieldSize = 0.5 * param.Length / nRight;
				for (int i = fromRight; i < fromRight + nRight; i++) {
					fieldsSizeList[i] = fieldSize;
				}
				fieldsSizeList[lastChangingFieldRight] -= lengthRightDif;
				param.Handled = true;
			}
		}
	}
}
