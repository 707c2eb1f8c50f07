/*
 * Runs a 3D heat-conduction finite-element calculation for a detail element on a BackgroundWorker
 * and logs its progress as lines in a list box. Load builds the worker and starts a 500 ms timer,
 * and the timer tick starts the worker. DoWork calls PerformFEMCalculation, which either reads
 * earlier results or feeds mesh, materials and boundaries in through Calc, then solves and writes
 * temperatures, boundary flows and totals back into the detail. Progress events run on the UI
 * thread and write protocol lines chosen by their description string. The static beginTicks and
 * referenceTheta carry values from one progress event to later ones.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Media;
using System.Threading;
using System.Windows.Forms;
using Brivelin.CyMath;
using Brivelin.PrilaZo.Collections;
using Brivelin.PrilaZo;
using Brivelin.CyGUI;
using Brivelin.PlugIns.PsiTherm3D.Mesh;
using Brivelin.PlugIns.PsiTherm3D.Resources;
using Brivelin.PlugIns.PsiTherm3D.Elements3D;
using Brivelin.PlugIns.PsiTherm3D.Elements3D.Boundarys;
using Brivelin.PlugIns.PsiTherm3D.Printout;
using DraraLio;
using DraraLio.Fem3DHeat;
using DraraLio.FemMath;
using DraraLio.FemTopology;
using Infragistics.Win.Misc;

namespace Brivelin.PlugIns.PsiTherm3D.Forms
{
	/// <summary>
	/// Zusammenfassung für PsiTherm3DCalcProtocol.
	/// </summary>
	public class PsiTherm3DCalcProtocol : System.Windows.Forms.Form
	{
		/// <summary>
		/// Filled by callers through the Lines property; only FillListView copies it into the list
		/// box, while Write and Writeln write to the list box directly.
		/// </summary>
		private System.Collections.Generic.List<string>					lines			= new System.Collections.Generic.List<string>();

		/// <summary>
		/// Created in Load, and only when a detail was passed in, so the cancel and close handlers
		/// check it for null.
		/// </summary>
		private System.ComponentModel.BackgroundWorker					worker			= null;
		/// <summary>
		/// Set by PerformFEMCalculation so CurrentEvent exposes the DoWork arguments of the running
		/// calculation.
		/// </summary>
		private System.ComponentModel.DoWorkEventArgs					_e				= null;
		private bool													showInteractiv	= false;
		/// <summary>
		/// showCont and showBreak are applied to button visibility by the Layout handler, so they
		/// must be set before the form is laid out.
		/// </summary>
		private bool													showCont		= true;
		private bool													showBreak		= true;
		private Brivelin.PlugIns.PsiTherm3D.Elements3D.PsiDetail3DElement	parentDetail	= null;
		/// <summary>
		/// Static, so it is shared by every protocol form; it is set on the "Read" event and in
		/// Calc, and it is read by the "Result" event to show elapsed time.
		/// </summary>
		private static long												beginTicks		= 0;
		/// <summary>
		/// Set by the "EquationFillUp" event and used as the green threshold for later "Solving"
		/// events.
		/// </summary>
		private static double											referenceTheta	= 0.0;

		private string													labelText		= "";

		public PsiTherm3DCalcProtocol()
		{
			InitializeComponent();
			// The designer text of the label is kept as the prefix of the Solving status line, and
			// the label stays empty until the first Solving event.
			labelText					= lb_MinMax.Text;
			lb_MinMax.Text				= "";
			this.StartPosition			= System.Windows.Forms.FormStartPosition.CenterParent;
		}

		/// <summary>
		/// Only a form built with a detail starts the calculation in Load.
		/// </summary>
		public PsiTherm3DCalcProtocol(Brivelin.PlugIns.PsiTherm3D.Elements3D.PsiDetail3DElement parentDetail) : this()
		{
			this.parentDetail			= parentDetail;
		}

		public System.ComponentModel.BackgroundWorker Worker
		{
			get{return worker;}
		}

		internal System.ComponentModel.DoWorkEventArgs CurrentEvent
		{
			get{return _e;}
		}

		/// <summary>
		/// Runs on the worker thread. A false result that is not already marked as cancelled
		/// becomes a cancellation if one was requested, and otherwise an exception that
		/// RunWorkerCompleted receives as e.Error.
		/// </summary>
		private new void DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
		{
			try
			{
				if(PerformFEMCalculation(e) == false && e.Cancel == false)
				{
					if(worker.CancellationPending)
					{
						e.Cancel	= true;
					}
					else
					{
						throw new InvalidOperationException("FEM calculation failed.");
					}
				}
			}
			catch(Exception)
			{
				// passed on to RunWorkerCompleted
				throw;
			}
		}

		/// <summary>
		/// The worker is started from a Forms timer tick, so this handler runs on the UI thread and
		/// may touch controls. States that are not MeFemEventArgs, and descriptions not listed
		/// here, are ignored.
		/// </summary>
		private void ProgressChanged(object sender, ProgressChangedEventArgs e)
		{
			MeFemEventArgs ev	= e.UserState as MeFemEventArgs;
			
			if(ev != null)
			{
				switch(ev.description)
				{
					case "Read":
						// Init
						beginTicks = DateTime.Now.Ticks;
						// The int overload turns 79 into the key "CYS_79".
						ResWrLn("ECP009HeatConductionViewer", 79);
						ResWrLn("ECP010HeatConductionViewer", 80);
						break;

					case "Modify":
						// Modify
						ResWrLn("ECP011HeatConductionViewer", 81);
						break;

					case "ModifyTransform":
						// Modify
						ResWrLn("ECP012HeatConductionViewer", 82);
						break;

					case "ModifyCondense":
						// Modify
						ResWrLn("ECP013HeatConductionViewer", 83);
						break;

					case "ModifyChange":
						// Change
						this.Writeln("");
						break;

					case "ModifyCheck":
						ResWrLn("ECP015HeatConductionViewer","CYS_9");
						ResWrLn("ECP016HeatConductionViewer","CYS_10");
						break;

					case "ModifyCheckFinish":
					{
						// If the sender is not a FemBaseStructure, the counts cannot be read and
						// nothing is written.
						FemBaseStructure fem = ev.sender as FemBaseStructure;
						if(fem	== null)
						{
							break;
						}
						this.Writeln("");
						// ResWr and Write append to the last line, so the node count is joined to
						// its label on one line; ResWrLn then starts the next line, which the
						// element count is appended to.
						ResWr("ECP017HeatConductionViewer","ECP021HeatConductionViewer");
						Write(fem.CntNodes.ToString());
						ResWrLn("ECP018HeatConductionViewer", 84);
						Write(fem.CntElements.ToString());
						ResWrLn("ECP020HeatConductionViewer", "CYS_10");
						ProgEnd();
						break;
					}

					case "Equation":
						// Equation
						ProgEnd();
						break;

					case "EquationSort":
						ResWrLn("ECP023HeatConductionViewer", "CYS_11");
						break;

					case "EquationFillUp":
						// The data must be a boxed double, and later Solving events compare
						// against it.
						referenceTheta = (double)ev.data;
						break;

					case "EquationSetNumbers":
					{
						ESet_SetNumbers(ev);
						ProgEnd();
						break;
					}
					case "Solving":
						try
						{
							double theta	= (double)ev.data;
							Color c;
	
							// With a reference of 0.0005, theta 0.0005004 gives green, 0.05 gives
							// orange-red and 0.002 gives orange; any theta of 0.001 or less that
							// is still above the reference gives yellow.
							if(theta < (referenceTheta + 0.000001))
							{
								c = Color.Green;
							}
							else if(theta > 0.1)
							{
								c			= Color.Red;
							}
							else if(theta > 0.01)
							{
								c			= Color.OrangeRed;
							}
							else if(theta > 0.001)
							{
								c			= Color.Orange;
							}
							else
							{
								c			= Color.Yellow;
							}
							
							this.lb_MinMax.Appearance.ForeColor	= Color.Black;
							this.lb_MinMax.Appearance.ForegroundAlpha	= Infragistics.Win.Alpha.Opaque;
							this.lb_MinMax.Appearance.BackColor	= c;
							this.lb_MinMax.Appearance.BackColorAlpha	= Infragistics.Win.Alpha.UseAlphaLevel;
							this.lb_MinMax.Appearance.AlphaLevel	   = 75;
							this.lb_MinMax.Appearance.FontData.Bold	   = Infragistics.Win.DefaultableBoolean.True;

							this.lb_MinMax.Text		= String.Format("{0}: Theta-Error-Max = {1}, Reference = {2}", labelText, theta, referenceTheta);
						}
						catch
						{
							// nothing
						}
						break;

					case "IterCalc":
						try
						{
							// The reported number minus two is shown, so data 5 prints "3".
							int it	= (int)ev.data - 2;

							ResWrLn("ECP024HeatConductionViewer","CYS_76", it.ToString());
							ProgEnd();
						}
						catch
						{
							// nothing
						}	
						break;

					case "Calc":
						ResWrLn("ECP020HeatConductionViewer", "CYS_10");
						Writeln("");
						ProgEnd();
						break;

					case "Result":
						// The data is the detail that PerformFEMCalculation passed with its
						// "Result" report, with its heat flows and ResultsPsiCalc totals already
						// filled.
						PsiDetail3DElement el = ev.data as PsiDetail3DElement;
						PostProcessingResult(el.DataMacroMesh.heatFlows);
						WriteTotalHeatFlow(el.DataMacroMesh.heatFlows);
						IterCalc(el.ResultsPsiCalc.TotalHeatFlowBase, el.ResultsPsiCalc.TotalHeatFlowFromInside);
						                     
						// Ticks are 100 ns units; an elapsed time of 3725 s prints as 0d 1h 2m 5s.
						TimeSpan ts = new TimeSpan(DateTime.Now.Ticks - beginTicks);
						string end = ResourceHelper.GetString("ECP009HeatConductionViewer")+"   {0}d {1}h {2}m {3}s"; 
						string compleateTime = string.Format(end, ts.Days.ToString(), ts.Hours.ToString(), ts.Minutes.ToString(), 
												ts.Seconds.ToString());
						Writeln(compleateTime);
						Writeln("");

						ProgEnd();
						break;

					case "OutString":
							// item out
							if(lb.Items.Count > 10)
							{
								lb.SelectedIndex	  = lb.Items.Count-1;
							}
						break;

					case "WriteString":
						this.Writeln(ev.data as string);
						break;

					case "Write":
						this.Write(ev.data as string);
						break;
				}
			}
		}

		/// <summary>
		/// For the sparse stiffness matrix, every tenth number appends '#'; at 0 and 10 a new line
		/// is started first. Every 250th number also appends "(" plus the number and the ITEM text,
		/// then ends the line, so 250 gives "#(250…". Other senders get a line at every hundredth
		/// number above 1, and cast failures are swallowed.
		/// </summary>
		private void ESet_SetNumbers(MeFemEventArgs ev)
		{
			try
			{
				string item				= ResourceHelper.GetString("ITEM");
				int	   i				= (int)ev.data;

			    if(ev.sender is StiffnessMatrixSparse)
				{
					if(i%10 == 0)
					{
						if(i < 11)
						{
							this.Writeln("");
						}
						this.Write("#");
					}
					if(i%250 == 0)
					{
						string st1	= "(" + i.ToString() + item;
						this.Write(st1);
						this.Writeln("");
					}
				}
				else
				{
					if(i % 100 == 0 && i > 1)
					{
						string st2	= "(" + i.ToString() + item;
						this.Writeln(st2);
					}
				}
			}
			catch
			{
				// nothing
			}
		}

		/// <summary>
		/// Runs on the UI thread after DoWork ends. An error shows its message, a cancellation
		/// shows a notice and success beeps. In every case, Cancel is disabled and Close is enabled
		/// afterwards.
		/// </summary>
		private void worker_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
		{
			string text			= "";
			if(e.Error != null)
			{
				text			= ResourceHelper.GetString("ECP010PluginProtocol");

				DialogResult res = System.Windows.Forms.MessageBox.Show(this, text + ": \n" + e.Error.Message);
			}	
			else if(e.Cancelled)
			{
				text			= ResourceHelper.GetString("ECP011PluginProtocol");
				DialogResult res = System.Windows.Forms.MessageBox.Show(this, text);
			}
			else
			{
				SystemSounds.Beep.Play();
			}
			btn_Cancel.Enabled	= false;
			btn_Close.Enabled	= true;
		}

		private new void PostProcessingResult(List<BoundaryFlowEntry3D> flows)
		{
			try
			{
				// The "F" format without a precision uses NumberDecimalDigits, so the columns
				// below show 4 decimals; the change remains on the thread's culture after this
				// method.
				NumberFormatInfo nFI = Thread.CurrentThread.CurrentCulture.NumberFormat;
				if(!nFI.IsReadOnly)
				{
					nFI.NumberDecimalDigits	= 4;
				}
				string st2 = "{0,-5}    {1,-8} {2,10:F} {3,10:F} {4,10:F}  {5,10:F}";
				string st3 = "{0,-5}    {1,-8} {2,10:F} {3,10:F}";

				this.ResWrLn("", "ECP028HeatConductionViewer");
				this.ResWrLn("", "ECP029HeatConductionViewer");
				this.ResWrLn("", "ECP030HeatConductionViewer");

				foreach(BoundaryFlowEntry3D f in flows)
				{
					// Type 2 entries are printed without the temperature and rs columns.
					if(f.typ == 2)
					{
						string sf = string.Format(st3, f.sec, f.GetTypName(), f.q, f.area);
						this.Writeln(sf);
					}
					else
					{
						string sf = string.Format(st2, f.sec, f.GetTypName(), f.q, f.area, f.tem, f.rs);
						this.Writeln(sf);
					}
				}
			}
			catch
			{
				// nothing
			}
		}

		/// <summary>
		/// Sums q over all entries, type 2 included, but prints the total only when no entry has
		/// type 1; an empty list prints 0.
		/// </summary>
		private void WriteTotalHeatFlow(List<BoundaryFlowEntry3D> flows)
		{
			try
			{
				NumberFormatInfo nFI = Thread.CurrentThread.CurrentCulture.NumberFormat;
				if(!nFI.IsReadOnly)
				{
					nFI.NumberDecimalDigits	= 4;
				}

				bool	hasTyp1		= false;
				double	sumQ		= 0.0;

				foreach(BoundaryFlowEntry3D f in flows)
				{
					sumQ	+= f.q;
					if(f.typ == 1)
					{
						hasTyp1	= true;
					}
				}

				if(hasTyp1)
				{
					return;
				}

				this.Writeln(string.Format(ResourceHelper.GetString("TotalHeatFlow"), sumQ));
				this.Writeln("");
			}
			catch
			{
				// nothing
			}
		}

		/// <summary>
		/// The two values passed in are the detail's TotalHeatFlowBase and TotalHeatFlowFromInside,
		/// printed with 5 decimals.
		/// </summary>
		private new void IterCalc(double sollTheta, double sollQ)
		{
			try
			{
				NumberFormatInfo nFI = Thread.CurrentThread.CurrentCulture.NumberFormat;
				if(!nFI.IsReadOnly)
				{
					nFI.NumberDecimalDigits = 5;
				}

				this.Writeln(string.Format(ResourceHelper.GetString("ECP101PsiCalcSS"), sollTheta));
				this.Writeln("");
				this.Writeln(string.Format(ResourceHelper.GetString("ECP102PsiCalcSS"), sollQ));
				this.Writeln(string.Format(ResourceHelper.GetString("ECP027PsiCalcSS")));
			}
			catch
			{
				// nothing
			}
		}

		/// <summary>
		/// Builds or reads the model, solves it, then copies results into the detail. heatCond
		/// numbers nodes and boundary sections from 1, so node i of the macro mesh reads
		/// GetTemperature(i+1). A false return from any stage ends the run without results.
		/// </summary>
		private bool PerformFEMCalculation(System.ComponentModel.DoWorkEventArgs e)
		{
			this._e				= e;

			PsiDetail3DElement	detail	= parentDetail;
			HeatConduction3D heatCond	= new HeatConduction3D(worker, e);

			if(PsiTherm3D.isITT)
			{
				if(heatCond.ReadFromPsiTherm3D(parentDetail.GetResultFileName(true)) == false)
				{
					return false;
				}
			}
			else
			{
				if(Calc(heatCond) == false)
				{
					return false;
				}
			}

			// The solver variant follows the detail's CalcWithPrecondition setting.
			FemBaseStructure.eSolveTyp solveTyp  = detail.DetailProps.CalcWithPrecondition ? FemBaseStructure.eSolveTyp.Precondition : FemBaseStructure.eSolveTyp.Standard;

			if(heatCond.Solve(solveTyp) == false)
			{
				return false;
			}

			// Post processing
			MacroMesh	macroMesh	= detail.DataMacroMesh;
			int count;

			if(macroMesh != null)
			{
				for(int i=0; i<macroMesh.coords.Count; i++)
				{
					macroMesh.coords[i].temperature	= heatCond.GetTemperature(i+1);
				}
			}
			// Cleared before refilling, so repeated runs do not duplicate entries.
			macroMesh.heatFlows.Clear();
			count		= heatCond.CntBoundarySections;

			for(int i=1; i<=count; i++)
			{
				macroMesh.heatFlows.Add(heatCond.GetBoundaryFlowEntry3D(i));
			}

			// Results are written to the same file name that the isITT branch reads from.
			heatCond.WriteResults(parentDetail.GetResultFileName(true));
			
			// Totals skip type 2 entries. q above 1e-8 counts as positive and q below -1e-6 as
			// negative, so q = 5e-7 adds its area to the zero total.
			double totalQ					= 0;
			double totalFromInside			= 0;

			double totalAreaPos				= 0;
			double totalAreaNeg				= 0;
			double totalAreaZero			= 0;

			double totalQPos				= 0;

			foreach(BoundaryFlowEntry3D f in macroMesh.heatFlows)
			{
				if(f.typ != 2)
				{
					totalQ	+= f.q;

					if(f.q > 0.00000001)
					{
						totalQPos		+= f.q;
						totalAreaPos	+= f.area;
						// The sum collected here is replaced below by the sum over inside
						// boundaries only.
						totalFromInside	+= f.q;
					}
					else if(f.q < -0.000001)
					{
						totalAreaNeg	+= f.area;
					}
					else
					{
						totalAreaZero	+= f.area;
					}
				}
			}

			{
				// Only flows whose section id belongs to an inside or insideFree boundary
				// definition, and whose q is above 1e-8, form the value from inside; unmatched
				// sections are skipped.
				List<BoundaryDefinition3D> list	= detail.DataBoundaryData;

				double	adiabatCalculationCorrection	= 0.0;

				foreach(BoundaryFlowEntry3D f in macroMesh.heatFlows)
				{
					BoundaryDefinition3D	boundary	= PsiTherm3DCalcProtocol.FindBoundary(list, f);
					if(boundary == null)
					{
						continue;
					}

					switch(boundary.BoundType)
					{
						case(BoundaryType.inside):
						case(BoundaryType.insideFree):
							break;

						default:
							continue;
					}
					if(f.q > 0.00000001)
					{
						adiabatCalculationCorrection	+= f.q;
					}
				}
				totalFromInside					= adiabatCalculationCorrection;
			}

			detail.ResultsPsiCalc.TotalHeatFlowBase			= totalQPos;
			detail.ResultsPsiCalc.TotalHeatFlowFromInside	= totalFromInside;
			
			// Each flow is appended to BoundaryListPsiValues, which is then sorted by number.
			PsiTherm3DCalcProtocol.WriteToProtocol(macroMesh.heatFlows, detail.ResultsPsiCalc.BoundaryListPsiValues);

			// Stability
			double minTemp				= double.MaxValue;
			double maxTemp				= double.MinValue;

			foreach(Boundary3DItem p in detail.ResultsPsiCalc.BoundaryListPsiValues)
			{
				if(p.IsAdiabat == false)
				{
					minTemp			= Math.Min(minTemp, p.Temperature);
					maxTemp			= Math.Max(maxTemp, p.Temperature);
				}
			}

			if(minTemp < double.MaxValue && maxTemp > double.MinValue)
			{
				detail.ResultsPsiCalc.MaxDeltaTemperature = maxTemp - minTemp; 
			}
			else
			{
				detail.ResultsPsiCalc.MaxDeltaTemperature = 0.0;
			}

			// The report carries the detail, not heatCond, so clearing the solver data next does
			// not affect what the Result handler reads.
			worker.ReportProgress(0, new MeFemEventArgs("Result", this, detail));
			heatCond.ClearData();
			heatCond				= null;
			MeshSuperElement.ClearGCMemory();

			return true;
		}

		/// <summary>
		/// Switches the thread to en-US while the model is built so numbers in element strings and
		/// the boundary text use '.' as the decimal separator; finally restores the old culture on
		/// every return path. Failures are stored in Excepion, and the caller sees only false.
		/// </summary>
		private bool Calc(DraraLio.HeatConduction3D heatConduction3D)
		{
			CultureInfo oldCultureInfo	= Thread.CurrentThread.CurrentCulture;
			try
			{
				Thread.CurrentThread.CurrentCulture	= new CultureInfo("en-US", false);

				PsiDetail3DElement	detail				= parentDetail;

				beginTicks			= DateTime.Now.Ticks;
				heatConduction3D.Writeln(Strings.strFEMCalc109);

				/* Koordinaten */
				#region Set Declarations
				
				// Knoten
				int cnt							= detail.DataMacroMesh.coords.Count;
				heatConduction3D.SetCountCoordinates(cnt);
				
				for(int i=0; i<cnt; i++)
				{
					Vector3 v					= detail.DataMacroMesh.coords[i].coord;
					heatConduction3D.SetCoordinate(i+1, v.x, v.y, v.z);
				}

				// Elemente

				List<ISuperElement3D> superElements	= detail.AllSuperElements;
				// Elements are counted across all super-elements that have a mesh list, so the
				// declared count matches the elements set below.
				int cntSuperElements		= 0;

				foreach(ISuperElement3D el in superElements)
				{
					if(el.MeshMacroEleList != null)
					{
						cntSuperElements	+= el.MeshMacroEleList.Count;
					}
				}
				heatConduction3D.SetCountElements(cntSuperElements);

				// nEle runs over all elements from 1, while nSup counts only super-elements with a
				// mesh list, so an element's set number matches the material index assigned below.
				int	nEle					= 1;
				int nSup					= 1;
				heatConduction3D.Writeln(" ");

				foreach(ISuperElement3D el in superElements)
				{
					if(el.MeshMacroEleList != null)
					{
						foreach(MacroFemEle meshEle in el.MeshMacroEleList)
						{
							string surf		= meshEle.GetFileStringTyp1(nEle, nSup);
							heatConduction3D.SetElement(nEle, surf);
							nEle++;
						}
						nSup++;
					}
				}

				int cntMaterials			= 0;
				foreach(ISuperElement3D el in superElements)
				{
					if(el.MeshMacroEleList != null)
					{
						cntMaterials++;
					}
				}

				heatConduction3D.SetCountMaterial(cntMaterials);
				nSup						= 1;
				foreach(ISuperElement3D el in superElements)
				{
					if(el.MeshMacroEleList != null)
					{
						double lambdaX				= el.SuperProps.LambdaMaterial;
						double lambdaY				= el.SuperProps.LambdaMaterial;
						double lambdaZ				= el.SuperProps.LambdaMaterial;
						
						// An orthotropic material uses three separate conductivities; otherwise
						// LambdaMaterial is used in all three directions.
						if(el.SuperProps.IsOrthotropic)
						{
							lambdaX					= el.SuperProps.Lambda;
							lambdaY					= el.SuperProps.LambdaY;
							lambdaZ					= el.SuperProps.LambdaZ;
						}

						heatConduction3D.SetMaterial(nSup, lambdaX, lambdaY, lambdaZ);
						nSup++;
					}
				}

				#endregion

				#region Öffentliche Randbedingungen
				// Boundarys aus Makromesh holen
				try
				{
					// Boundaries are written as text into memory and read back. Flush is needed
					// before rewinding, or buffered text would be missing from what ReadBoundarys
					// sees.
					using(Stream		outputStream= new MemoryStream(100000))
					{
						StreamWriter	sw			= new StreamWriter(outputStream);
						if(detail.WriteBoundarys(sw) == false)
						{
							return false;
						}
						sw.Flush();
						outputStream.Seek(0, SeekOrigin.Begin);
						StreamReader	sr			= new StreamReader(outputStream);				
						heatConduction3D.ReadBoundarys(sr);
						sw.Close();
						sw.Dispose();
						sr.Dispose();
					}
				}
				catch(Exception exBound)
				{
					heatConduction3D.Excepion	= exBound;
					return false;
				}

				#endregion
				
				return true;
			}
			catch(Exception exep)
			{
				heatConduction3D.Excepion	= exep;
				return false;
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture	= oldCultureInfo;
			}
		}

		// Alternativer Berechnungsweg: Einlesen über Stream
		private bool MakeFem3DCalcData(DraraLio.HeatConduction3D heatConduction3D)
		{
			CultureInfo oldCultureInfo	= Thread.CurrentThread.CurrentCulture;
			try
			{
				Thread.CurrentThread.CurrentCulture	= new CultureInfo("en-US", false);

				PsiDetail3DElement	detail				= parentDetail;
				MacroMesh			macroMesh			= detail.DataMacroMesh;
				List<ISuperElement3D> allSuperElements	= detail.AllSuperElements;		

				// PerimeterState ermitteln
				long cntPerimeter						= MeshGenerator3D.GetPerimeterPosition(allSuperElements);

				// Stream erzeugen
				Stream						outputStream	= new MemoryStream();
				try
				{
					StreamWriter			sw				= new StreamWriter(outputStream);

					MeshGenerator3D.MakeSurfaceMesh(macroMesh, null, sw);

					// Mesh-Eltry's
					MeshGenerator3D.Check4Connection(null, allSuperElements, false, cntPerimeter, sw);
					MeshGenerator3D.MakeElementSets(allSuperElements, sw);

					// Boundarys holen
					detail.WriteBoundarys(sw);
					sw.Flush();
					outputStream.Seek(0, SeekOrigin.Begin);
					StreamReader	sr			= new StreamReader(outputStream);
					heatConduction3D.ReadAll(sr);
					sr.Close();
					sw.Dispose();
					sr.Dispose();
				}
				finally
				{
					if(outputStream != null)
					{
						outputStream.Dispose();
					}
				}
				return true;
			}
			catch(Exception exep)
			{
				heatConduction3D.Excepion	= exep;
				return false;
			}
			finally
			{
				Thread.CurrentThread.CurrentCulture	= oldCultureInfo;
			}
		}

		/// <summary>
		/// Converts each flow entry into a protocol item, with type 2 marking it adiabatic, then
		/// sorts the list by Number with a gap sort halving from n/2 down to 1 (n = 5 uses gaps 2
		/// and 1). Equal numbers are not swapped.
		/// </summary>
		private static void WriteToProtocol(List<BoundaryFlowEntry3D> list, BaseList<Boundary3DItem> boundaryFlows)
		{
			foreach(BoundaryFlowEntry3D f in list)
			{
				Boundary3DItem p	= new Boundary3DItem();
				p.HeatFlow_q		= f.q;
				p.Area				= f.area;
				p.Number			= f.sec;
				p.Rs				= f.rs;
				p.Temperature		= f.tem;
				p.Typ				= f.GetTypName();
				p.IsAdiabat			= (f.typ == 2);

				boundaryFlows.Add(p);
			}

			// Sort 

			int n					= boundaryFlows.Count;
			for(int gap=n/2; gap>0; gap /= 2)
			{
				for(int i=gap; i<n; i++)
				{
					for(int j=i-gap; j>= 0;j-=gap)
					{
						if(boundaryFlows[j].Number <= boundaryFlows[j+gap].Number)
						{
							break;
						}
						Boundary3DItem t	= boundaryFlows[j];
						boundaryFlows[j]	= boundaryFlows[j+gap];
						boundaryFlows[j+gap]= t;
					}

				}
			}
		}

		/// <summary>
		/// Returns the first definition whose entries include the flow's section id; a negative
		/// section, or no match, gives null.
		/// </summary>
		private static BoundaryDefinition3D FindBoundary(List<BoundaryDefinition3D> list, BoundaryFlowEntry3D e)
		{
			if(e.sec < 0)
			{
				return null;
			}
			foreach(BoundaryDefinition3D boundary in list)
			{
				foreach(Boundary4108Entry b in boundary.List)
				{
					if(b.id == e.sec)
					{
						return boundary;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Requests cancellation and closes; DoWork reports a cancellation once the calculation
		/// returns false with the request pending.
		/// </summary>
		private void BreakButton_Click(object sender, System.EventArgs e)
		{
			if(worker != null)
			{
				worker.CancelAsync();
			}
			Close();
			DialogResult	= DialogResult.Abort;
		}

	
		private void OKButton_Click(object sender, System.EventArgs e)
		{
			DialogResult	= DialogResult.OK;
		}

		/// <summary>
		/// The same cancellation request as Break, but with an OK result.
		/// </summary>
		private void btn_Close_Click(object sender, System.EventArgs e)
		{
			if(worker != null)
			{
				worker.CancelAsync();
			}
			Close();
			DialogResult	= DialogResult.OK;
		}
		
		/// <summary>
		/// Lines beginning with '*' are left out when they are longer than one character, so a lone
		/// "*" is kept.
		/// </summary>
		public System.Collections.Generic.List<string> GetProtoLines()
		{
			System.Collections.Generic.List<string>		liste	= new System.Collections.Generic.List<string>();

			for(int i=0; i<lb.Items.Count; i++)
			{
				string s		= lb.Items[i] as string;
				
				if(s != null)
				{
					if(s.Length > 1 && s[0] == '*')
					{
						continue;
					}
					liste.Add(s);
				}
			}
			return liste;
		}

		/// <summary>
		/// Replaces the list box content with the lines list and selects the last one; an empty
		/// list sets index -1, which leaves nothing selected.
		/// </summary>
		public void FillListView()
		{
			this.lb.Items.Clear();
			lb.ScrollAlwaysVisible = true;
			
			foreach(string s in lines)
			{
				int n	= lb.Items.Add(s);
			}
			int nn		= lb.Items.Count-1;
			lb.SelectedIndex = nn;
		}

		/// <summary>
		/// Only requests cancellation; it does not wait for the worker to stop.
		/// </summary>
		private void PsiTherm3DCalcProtocol_Closing(object sender, System.Windows.Forms.FormClosingEventArgs e)
		{
			if(worker != null)
			{
				worker.CancelAsync();
			}
		}

		/// <summary>
		/// Without a detail, no worker is created and the timer never starts. The worker is started
		/// from the timer tick rather than here in Load.
		/// </summary>
		private void PsiTherm3DCalcProtocol_Load(object sender, System.EventArgs e)
		{
			if(parentDetail != null)
			{
				btn_Cancel.Enabled	= true;
				btn_Close.Enabled	= false;
				// Aufruf des FEM-Rechenkerns
				// Arbeit in BackgroundWorker zur Arbeitsteilung verlegen
				worker					= new System.ComponentModel.BackgroundWorker();
				worker.WorkerReportsProgress		= true;
				worker.WorkerSupportsCancellation	= true;
				worker.DoWork					+= new System.ComponentModel.DoWorkEventHandler(this.DoWork);
				worker.ProgressChanged			+= new System.ComponentModel.ProgressChangedEventHandler(this.ProgressChanged);
				worker.RunWorkerCompleted		+= new System.ComponentModel.RunWorkerCompletedEventHandler(this.worker_RunWorkerCompleted);

				// Timer-Start (etwas unsauber)
				timer1.Interval					= 500;
				timer1.Start();
			}
		}

		/// <summary>
		/// The timer is stopped first so RunWorkerAsync is called once; calling it again while the
		/// worker is busy throws.
		/// </summary>
		private void timer1_Tick(object sender, System.EventArgs e)
		{
			timer1.Stop();
			worker.RunWorkerAsync();
		}

		private void PsiTherm3DCalcProtocol_Layout(object sender, System.Windows.Forms.LayoutEventArgs e)
		{
			btn_Close.Visible	 = showCont;
			btn_Cancel.Visible	 = showBreak;
		}

		/// <summary>
		/// Keeps the newest line visible once the list holds more than 10 items and repaints so
		/// progress shows during the calculation.
		/// </summary>
		private void ProgEnd()
		{
			if(lb.Items.Count > 10)
			{
				lb.SelectedIndex	  = lb.Items.Count-1;
			}
			lb.Refresh();
		}

		/// <summary>
		/// Looks up strKey and adds its text as a new line.
		/// </summary>
		public void ResWrLn(string s, string strKey)
		{
			int n					= lb.Items.Count;

			string st				= ResourceHelper.GetString(strKey);

			int nn					= lb.Items.Add(st);
		}
		
		public void ResWrLn(string s, int keyNum)
		{
			string st				= "CYS_" + keyNum.ToString();
			
			ResWrLn(s, st);
		}
		
		/// <summary>
		/// The suffix follows the resource text, as with the iteration count in "IterCalc".
		/// </summary>
		public void ResWrLn(string s, string strKey, string strAdd1)
		{
			int n					= lb.Items.Count;

			string st				= ResourceHelper.GetString(strKey) + strAdd1;
			lb.Items.Add(st);
		}

		public void ResWrLn(string s, int keyNum, string strAdd1)
		{
			string st				= "CYS_" + keyNum.ToString();
			ResWrLn(s, st, strAdd1);
		}

		/// <summary>
		/// Appends the resource text to the current last line instead of starting a new one.
		/// </summary>
		public void ResWr(string comment, string strKey)
		{
			Write(ResourceHelper.GetString(strKey));
		}

		public void Writeln(string s)
		{
			int n					= lb.Items.Count;
			int nn					= lb.Items.Add(s);
		}

		/// <summary>
		/// Appends to the last line; with an empty list nothing is written, and a null item is
		/// treated as empty text.
		/// </summary>
		public void Write(string s)
		{
			int n					= lb.Items.Count-1;
			if(n >= 0)
			{
				lb.Items[n]			= lb.Items[n]?.ToString() + s;
			}
		}

		/// <summary>
		/// Exposes the backing list itself, so callers can fill it before FillListView.
		/// </summary>
		public System.Collections.Generic.List<string> Lines
		{
			get	{return lines;}
		}

		public bool ButtonContinueShow
		{
			get	{return showCont;}
			set	{showCont	= value;}
		}

		public bool ButtonBreakShow
		{
			get	{return showBreak;}
			set	{showBreak	= value;}
		}

		public bool ShowInteractiv
		{
			get	{return showInteractiv;}
			set	{showInteractiv	= value;}
		}

		/// <summary>
		/// Die verwendeten Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Vom Windows Form-Designer generierter Code
		/// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.IContainer	components;

		private Infragistics.Win.Misc.UltraButton	btn_Close;
		private Infragistics.Win.Misc.UltraButton	btn_Cancel;
		private System.Windows.Forms.ListBox		lb;
		private System.Windows.Forms.Timer			timer1;
		private Infragistics.Win.Misc.UltraLabel	lb_MinMax;

		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PsiTherm3DCalcProtocol));
			Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
			btn_Close = new Infragistics.Win.Misc.UltraButton();
			btn_Cancel = new Infragistics.Win.Misc.UltraButton();
			lb = new System.Windows.Forms.ListBox();
			timer1 = new System.Windows.Forms.Timer(this.components);
			lb_MinMax = new Infragistics.Win.Misc.UltraLabel();
			this.SuspendLayout();
			// 
			// btn_Close
			// 
			resources.ApplyResources(this.btn_Close, "btn_Close");
			this.btn_Close.Name = "btn_Close";
			this.btn_Close.Click += new System.EventHandler(this.btn_Close_Click);
			// 
			// btn_Cancel
			// 
			resources.ApplyResources(this.btn_Cancel, "btn_Cancel");
			this.btn_Cancel.Name = "btn_Cancel";
			this.btn_Cancel.Click += new System.EventHandler(this.BreakButton_Click);
			// 
			// lb
			// 
			resources.ApplyResources(this.lb, "lb");
			this.lb.FormattingEnabled = true;
			this.lb.Name = "lb";
			// 
			// timer1
			// 
			this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
			// 
			// lb_MinMax
			// 
			appearance1.ForeColor = System.Drawing.Color.Black;
			resources.ApplyResources(appearance1, "appearance1");
			this.lb_MinMax.Appearance = appearance1;
			resources.ApplyResources(this.lb_MinMax, "lb_MinMax");
			this.lb_MinMax.Name = "lb_MinMax";
			// 
			// PsiTherm3DCalcProtocol
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.lb_MinMax);
			this.Controls.Add(this.btn_Cancel);
			this.Controls.Add(this.btn_Close);
			this.Controls.Add(this.lb);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "PsiTherm3DCalcProtocol";
			this.ShowIcon = false;
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PsiTherm3DCalcProtocol_Closing);
			this.Load += new System.EventHandler(this.PsiTherm3DCalcProtocol_Load);
			this.Layout += new System.Windows.Forms.LayoutEventHandler(this.PsiTherm3DCalcProtocol_Layout);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
