using Torvolio.CyMath;
using Torvolio.PrilaZo;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Infragistics.Win.Misc;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyGUI.Controls;

namespace Torvolio.PlugIns.RoofConsEx.MetalCladding
{
	/// <summary>
	/// Zeigt eine Koordinatenliste in Tabellenform an.
	/// </summary>
	public partial class CoordinateTableCrtl : UserControl
	{
		/// <summary>
		/// Edits in the table write into this same list instance, so whoever passed it in sees
		/// every change. Grid row n and _coords[n] must always describe the same point.
		/// </summary>
		List<Vector2> _coords;

		/// <summary>
		/// Zugriff auf die Koordinaten der betrachteten Segmentkette.
		/// </summary>
		public List<Vector2> Coords
		{
			get
			{
				return _coords;
			}
			set
			{
				_coords = value;
				// Every assignment rebuilds the whole table from the new list; null leaves an
				// empty table.
				this.UpdateTableViem();
			}
		}

		/// <summary>
		/// Einheiten
		/// </summary>
		Unit _unit = null;
		const NumericValueType _unitParamType = NumericValueType.Length;
		/// <summary>
		/// Nachkommastellen
		/// </summary>
		int _digits = -1;
		/// <summary>
		/// Gibt an, ob gerade Daten in die Tabelle eingelesen bzw. Werte extrahiert werden. (
		/// Damit vermieden werden kann, dass gerade die Daten geändert werden, während der Aufruf, die Daten aus der Tabelle 
		/// abzurufen, läuft!
		/// </summary>
		bool _isInTransfer = false;

		/// <summary>
		/// gibt an, welche Zeile grade ausgewählt wurde. Sinnvoll, wenn der User eine Zeile löschen will!
		/// </summary>
		int _selectedRow;

		/// <summary>
		/// C'Tor.
		/// </summary>
		public CoordinateTableCrtl()
		{
			InitializeComponent();
			InitUnitAndDigits();

			// Wegen der Nummerierung z.B. soll die Spalte der Zeilennummern nicht vom Benutzer editiert werden:
			this.dataGridView1.Columns[0].ReadOnly = true;
		}

		/// <summary>
		/// Aktualisiert die Tabelle mit den aktuellen Koordinaten.
		/// </summary>
		void UpdateTableViem()
		{
			// The previous flag is restored in finally rather than cleared, so a caller that
			// already set it, such as btLineDelete_Click, stays protected until it finishes.
			bool c = _isInTransfer;
			_isInTransfer = true;
			try
			{
				// Clearing and adding rows raises the grid's row events. The flag makes
				// dataGridView1_RowsAdded return at once, so showing the list never extends it.
				this.dataGridView1.Rows.Clear();

				if( null != _coords )
				{					
					int lCounter = 1;
					// All rows exist before any cell is written, so row lCounter - 1 is always
					// valid in the second loop.
					foreach( Vector2 l in _coords )
					{
						this.dataGridView1.Rows.Add();
					}

					foreach( Vector2 l in _coords )
					{					
						// The first column shows the 1-based position as text, so the third point
						// shows "3".
						this.dataGridView1.Rows[lCounter - 1].Cells[0].Value = lCounter.ToString();
						this.dataGridView1.Rows[lCounter -1].Cells[1].Value = _unit.FormatValue( l.x, false, _digits );
						this.dataGridView1.Rows[lCounter -1].Cells[2].Value = _unit.FormatValue( l.y, false, _digits );

						lCounter++;
					}
				}				
			}
			finally
			{
				_isInTransfer = c;
			}
		}

		void InitUnitAndDigits()
		{
			try
			{
				// At least two configured units are needed, because index 1 is used. Any failure
				// falls back to the dummy unit, so _unit is set once the constructor has run.
				if( GlobalConfig.Units != null &&
					GlobalConfig.Units.Length > 0 &&
					GlobalConfig.Units.Length > 1 )
				{
					_unit = (Unit)GlobalConfig.Units[1].Clone();
				}
				else
				{
					_unit = Unit.CreateDummyUnit();
				}
			}
			catch
			{
				_unit = Unit.CreateDummyUnit();
			}
		}

		/// <summary>
		/// Mit dieser Funktion kann der Werkzeugkasten die aktuellen Daten im Dialog in eine Instance abrufen.
		/// </summary>
		/// <param name="updateDialogData"></param>
		public void UpdateDialogData( bool updateDialogData )
		{
			try
			{
				if( _isInTransfer ) return;      // Wenn grade ein Kontrollwechsel behandelt wird, ignorieren!

				_isInTransfer = true;

				_isInTransfer = false;
			}
			catch( System.Exception ex )
			{
				Logging.Log( this, ex.StackTrace, LoggingType.Warning );
				// Ins Ausgabefenster schreiben, aber nicht in die Standardfehlerbox, da ansonsten bei jedem Zeichnen
				// ein Messagebox auspoppen würde!					

				_isInTransfer = false;
			}
		}

		/// <summary>
		/// Gibt an, dass der User einen neuen Wert erzeugt hat.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void dataGridView1_RowsAdded( object sender, DataGridViewRowsAddedEventArgs e )
		{
			// Row creation during UpdateTableViem must not add coordinates.
			if( _isInTransfer ) return;      // Wenn grade ein Kontrollwechsel behandelt wird, ignorieren!

			DataGridView dataGrid = sender as DataGridView;
			if( null == dataGrid ) return;

			for( int pNo = 0; null != _coords && pNo < dataGrid.Rows.Count; pNo++ )
			{
				if( ( pNo ) > _coords.Count )
				{
					// Es wurde eine neue Zeile eingetragen!
					_coords.Add( new Vector2() );
				}
			}
			// Die letzte Zelle der eingefügten Zeile soll nicht sofort editierbar sein!										
			dataGrid.Rows[e.RowIndex].Cells[0].Selected = false;

			if( dataGrid.Rows.Count > 0 &&
				dataGrid.Rows.Count - 1 == e.RowIndex
				)
			{
				// Falsche Änderungen vorerst beseitigen:					
				dataGrid.Rows[e.RowIndex - 1].Cells[0].Value = e.RowIndex.ToString();
			}
		}

		/// <summary>
		/// Wird beim Beginn der Bearbeitung einer Zelle aufgerufen.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void dataGridView1_CellBeginEdit( object sender, DataGridViewCellCancelEventArgs e )
		{
		}

		/// <summary>
		/// Entfernt ein überflüssiges Zeilenende, das in der letzten "unbenutzten" Zeile steht.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void dataGridView1_CellEnter( object sender, DataGridViewCellEventArgs e )
		{
			if( _isInTransfer ) return;      // Wenn grade ein Kontrollwechsel behandelt wird, ignorieren!

			// This row is what btLineDelete_Click deletes.
			_selectedRow = e.RowIndex; // Wird für das Entfernen von Zeilen benötigt!
			DataGridView dataGrid = sender as DataGridView;
			if( null == dataGrid ) return;
			if( e.ColumnIndex == 0 )
			{
				// Die Spalte mit den laufenden Nummern wird zwar nicht editiert. Angeklickt werden kann sie aber!
				int index = e.RowIndex + 1;
				// The last grid row is the placeholder for new entries.
				if( index == dataGrid.Rows.Count )
				{
					// es handelt sich um die letzte Zeile.
					// Nummer wieder setzen, um ggf.  entstehende Fehler zu beseitigen!
					dataGrid.Rows[e.RowIndex].Cells[0].Value = index.ToString();
				}
			}
		}

		/// <summary>
		/// Gibt an, dass eine Zelle geklickt wurde.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void dataGridView1_CellClick( object sender, DataGridViewCellEventArgs e )
		{			
			// Clicking a column header gives -1, which btLineDelete_Click treats as "nothing
			// selected".
			_selectedRow = e.RowIndex;
		}

		/// <summary>
		/// Wird von System aufgerufen, wenn etwas in einer Spalte geändert wurde.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void dataGridView1_CellEndEdit( object sender, DataGridViewCellEventArgs e )
		{

			// The early return below also passes through finally, which restores the flag
			// unchanged.
			bool b = _isInTransfer;
			try
			{

				if( _isInTransfer ) return;      // Wenn grade ein Kontrollwechsel behandelt wird, ignorieren!

				// ein wenig nervig, dass der Wechsel vom System abgeschlossen wird, obwohl ich den Wechsel gerade
				// starte. (hätt gerne einen eleganteren Weg dafür)
				_isInTransfer = true;

				DataGridView dataGrid = sender as DataGridView;
				if( null == dataGrid ) return;

				DataGridViewRow dvr = dataGrid.Rows[e.RowIndex];

				if( e.ColumnIndex == 1 || e.ColumnIndex == 2 )
				{
					TextCalculatorResult ct = TextCalculatorResult.SyntaxError;
					switch( e.ColumnIndex )
					{
						case 1:
							{
								// The parsed value is converted by _unit.GetDefaultValue before it
								// is stored, so the list keeps that unit and the cell shows the
								// reformatted value.
								double d = TextCalculator.Calculate( dvr.Cells[e.ColumnIndex].Value as string, out ct );
								d = _unit.GetDefaultValue( d );
								if( ct == TextCalculatorResult.Ok )
								{
									_coords[e.RowIndex].x = d;	// Update
									dvr.Cells[e.ColumnIndex].Value = _unit.FormatValue( d, false, _digits );
								}
								else
								{
									// A rejected entry sets the coordinate to 0 and empties the
									// cell, so the list never keeps the old value behind a cleared
									// cell.
									_coords[e.RowIndex].x = 0.0;	// Update
									dvr.Cells[e.ColumnIndex].Value = "";
								}
							}
							break;

						case 2:
							{
								double d = TextCalculator.Calculate( dvr.Cells[e.ColumnIndex].Value as string, out ct );
								d = _unit.GetDefaultValue( d );
								if( ct == TextCalculatorResult.Ok )
								{
									_coords[e.RowIndex].y = d; // Update
									dvr.Cells[e.ColumnIndex].Value = _unit.FormatValue( d, false, _digits );
								}
								else
								{
									_coords[e.RowIndex].y = 0.0;	// Update
									dvr.Cells[e.ColumnIndex].Value = "";
								}
							}
							break;
					}
				}
			}
			catch( System.Exception )
			{
				return;
			}
			finally
			{
				_isInTransfer = b;
			}
		}
				
		/// <summary>
		/// Löscht die aktuelle Zeile.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		void btLineDelete_Click( object sender, EventArgs e )
		{
			bool b = _isInTransfer;
			try
			{
				// Removing and rebuilding rows must not reach the row and cell handlers.
				_isInTransfer = true;

				if( _selectedRow < 0 ) return;


				// Example: with 3 points the grid has 4 rows and the placeholder sits at index 3.
				// Selecting it gives 3, and the next clamp turns it into 2.
				if( _selectedRow >= this.dataGridView1.Rows.Count - 1 )
				{
					// es handelt sich um die letzte Zeile. Da dort nur eine "neue" Zeile und keine benutzerdefinierte hinterlegt wurde,
					// wird die Zeile dementsprechend einen höheren Index aufweisen!
					_selectedRow = this.dataGridView1.Rows.Count - 1;
				}
				if( _selectedRow >= _coords.Count - 1 )
					_selectedRow = _coords.Count - 1;

				// An empty list gives Count - 1 = -1 and ends here.
				if( _selectedRow < 0 ) return;
				// The list and the grid lose the same index, so they stay aligned before the
				// rebuild.
				_coords.RemoveAt( _selectedRow );
				this.dataGridView1.Rows.RemoveAt( _selectedRow );

				// Koordinaten einlesen:
				UpdateTableViem();

				// After removal, the same clamping selects the row that moved into the deleted
				// one's place, or the new last row.
				if( _selectedRow >= this.dataGridView1.Rows.Count - 1 )
				{
					// es handelt sich um die letzte Zeile. Da dort nur eine "neue" Zeile und keine benutzerdefinierte hinterlegt wurde,
					// wird die Zeile dementsprechend einen höheren Index aufweisen!
					_selectedRow = this.dataGridView1.Rows.Count - 1;
				}
				if( _selectedRow >= _coords.Count - 1 )
					_selectedRow = _coords.Count - 1;

				if( _selectedRow < 0 ) return;

				// The focus goes to the x column of that row.
				DataGridViewCell cell = this.dataGridView1.Rows[_selectedRow].Cells[1];
				this.dataGridView1.CurrentCell = cell;
			}
			catch( System.Exception )
			{
				return;
			}
			finally
			{
				_isInTransfer = b;
			}
		}
	}
}
