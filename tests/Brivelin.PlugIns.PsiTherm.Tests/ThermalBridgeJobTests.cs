using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using Brivelin.PlugIns.PsiTherm.Forms;
using Infragistics.Win.UltraWinToolbars;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Brivelin.PlugIns.PsiTherm.Elements.Evaluation;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Brivelin.PlugIns.PsiTherm.Elements.Pages;
using Brivelin.PlugIns.PsiTherm.Elements.Tools;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Controls;
using Torvolio.Tests;
using Torvolio.ZenlaFen;
using Xunit;
using CyApp = Torvolio.CyCore.Application;

namespace Brivelin.PlugIns.PsiTherm.Tests
{
	/// <summary>
	/// The thermal bridge jobs as a user does them in the program's window (File/New gives a thermal bridge
	/// detail): drawing material areas, setting boundaries, calculating, printing the protocol.
	/// </summary>
	public class ThermalBridgeJobTests
	{
		const string Category = "83bb95a6-c60a-11d3-b8e3-0004aca99325";
		const string RectangularArea = "c4b0aace-bf97-11d4-98c0-00104b7a562d";
		const string PolygonalArea = "420c9620-c875-11d5-98ca-00104b7a562d";
		const string InsideBoundaryLine = "eacbf90c-7165-42d9-a6b0-25ba0ce875d8";
		const string OutsideBoundaryLine = "fe580961-fa92-4bf2-a95b-3b046e2741ef";
		// the tool bar's tools that show the rectangle's and the polygon's area tool and start it
		const string RectangularAreas = "c4b0aaac-bf97-11d4-98c0-00104b7a562d";
		const string PolygonalAreas = "2202ac98-c860-11d5-98ca-00104b7a562d";
		const string MeshAndCalculate = "a2d9c9ef-38a4-4af2-8be1-8de6abac9724";
		const string UValueSection = "d0e49760-dce1-11d5-98e9-00104b7a562d";
		const string PrintBox = "491b8241-573f-4834-8e56-355704e0a491";
		const string ShowTemperatureColours = "a27f119d-70ac-4c08-9aad-bf14f26ed8e9";
		const string EvaluationLine = "706e826c-f842-11d5-98f4-00104b7a562d";

		/// <summary>A new thermal bridge detail (File/New), its category's tools shown.</summary>
		internal static PsiDetailElement NewDetail(MDIParent window)
		{
			ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
			System.Windows.Forms.Application.DoEvents();
			window.InvokeToolClickEvent(Category);
			return PsiDetailElement.Find(CyApp.ActiveView.ActiveFoil);
		}

		/// <summary>A user OKs the boxes of a calculation and leaves its protocol window, which runs it and
		/// closes itself.</summary>
		internal static Button OkButCalculation(Form form)
		{
			if (form is PsiThermCalcProtocol)
				return null;
			return ProgramWindow.AllControls(form).OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "OK");
		}

		static void SetBoundaryDefaults(int kind, double temperature, double rs)
		{
			BoundaryPropertries props = (BoundaryPropertries)CyApp.BaseProps.FindBaseProperties(typeof(BoundaryElement), kind, typeof(BoundaryPropertries));
			props.Data.psiTemp = temperature;
			props.Data.psiRs = rs;
			props.Data.fTemp = temperature;
			props.Data.fRs = kind == 0 ? 0.25 : rs;
		}

		/// <summary>The running tool's material: a material of the database, with the given λ if one is given.</summary>
		static void UseMaterial(string name, double lambda = 0)
		{
			Tool tool = CyApp.ActiveDocument.ToolStack.Peek();
			SuperElementBaseProperties props = tool.Properties.Cast<object>().OfType<SuperElementBaseProperties>().Single();
			AECMaterial material = AECManager.MaterialDatabase.FindMaterial(name);
			Assert.NotNull(material);
			((AECMaterial)props.Material).CopyValuesFrom(material);
			if (lambda > 0)
				((AECMaterial)props.Material).SetThermalConductivity(lambda);
		}

		/// <summary>A wall of 0.2 m reinforced concrete (rectangle tool) and 0.16 m insulation (polygon tool), 1 m
		/// high, inside at x = 0 and outside at x = 0.36, drawn in a new detail and calculated.</summary>
		static PsiDetailElement CalculatedWall(MDIParent window)
		{
			PsiDetailElement detail = NewDetail(window);
			Assert.NotNull(detail);

			window.InvokeToolClickEvent(RectangularArea);
			Assert.IsType<ToolSuperElementRect>(CyApp.ActiveDocument.ToolStack.Peek());
			UseMaterial("Beiblatt 2 - Stahlbeton");
			ProgramWindow.Point(0.0, 0.0);
			ProgramWindow.Point(0.2, 1.0);

			window.InvokeToolClickEvent(PolygonalArea);
			Assert.IsType<ToolSuperElementPoly>(CyApp.ActiveDocument.ToolStack.Peek());
			UseMaterial("Beiblatt 2 - Dämmung");
			foreach (double[] p in new[] { new[] { 0.2, 0.0 }, new[] { 0.36, 0.0 }, new[] { 0.36, 1.0 }, new[] { 0.2, 1.0 }, new[] { 0.2, 0.0 } })
				ProgramWindow.Point(p[0], p[1]);
			BoundAndCalculate(window, 0.36);
			return detail;
		}

		/// <summary>The wall's inside surface at x = 0 and its outside surface at x = width (1 m high unless given) get their
		/// boundaries (DIN 4108 supplement 2, as a user sets their defaults: inside 20 °C, Rsi 0.13; outside -5 °C, Rse
		/// 0.04); the detail is calculated.</summary>
		static void BoundAndCalculate(MDIParent window, double width, double height = 1.0)
		{
			SetBoundaryDefaults(0, 20.0, 0.13);
			SetBoundaryDefaults(1, -5.0, 0.04);
			window.InvokeToolClickEvent(InsideBoundaryLine);
			ProgramWindow.Point(0.0, 0.0);
			ProgramWindow.Point(0.0, height);
			window.InvokeToolClickEvent(OutsideBoundaryLine);
			ProgramWindow.Point(width, 0.0);
			ProgramWindow.Point(width, height);
			ProgramWindow.Answering(OkButCalculation, () => window.InvokeToolClickEvent(MeshAndCalculate));
		}

		/// <summary>A detail made by Tools > Plug-ins > Thermal bridges in an open detail's view (its question
		/// answered No) is drawn into its own foil: the wall drawn there is its areas and gives the wall's L2D.</summary>
		[Fact]
		public void ADetailMadeFromAnOpenDetailDrawsIntoItsOwnFoil()
		{
			ProgramWindow.Run(window =>
			{
				PsiDetailElement first = NewDetail(window);
				UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
				PopupMenuTool plugIns = (PopupMenuTool)((PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools["ToolsMenu"]).Tools["PlugIns"];
				ProgramWindow.Answering("No", () => window.InvokeToolClickEvent(plugIns.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Thermal bridges").Key));
				PsiDetailElement detail = PsiDetailElement.Find(CyApp.ActiveView.ActiveFoil);
				Assert.NotNull(detail);
				Assert.NotSame(first, detail);
				window.InvokeToolClickEvent(RectangularArea);
				UseMaterial("Beiblatt 2 - Stahlbeton");
				ProgramWindow.Point(0.0, 0.0);
				ProgramWindow.Point(0.2, 1.0);
				BoundAndCalculate(window, 0.2);
				Assert.Single(detail.Foil.BaseObjectList.Cast<object>().OfType<SuperElementRect>());
				Assert.Equal(1.0 / (0.13 + 0.2 / 2.3 + 0.04), detail.ResultsPsiCalc.Value_L2D, 2);
			});
		}

		/// <summary>In a thermal bridge detail (File/New, and one made from a plan) the category's tools are on the tool
		/// bar and start from a click there; in a plan they are off.</summary>
		[Fact]
		public void TheDetailsToolsStartFromTheToolBarAndAreOffInAPlan()
		{
			ProgramWindow.Run(window =>
			{
				ProgramWindow.Answering("OK", () => window.InvokeToolClickEvent("New"));
				ClickOnToolBar(window, RectangularAreas);
				Assert.IsType<ToolSuperElementRect>(CyApp.ActiveDocument.ToolStack.Peek());
				Assert.True(ToolBarItem(window, MeshAndCalculate).Enabled);
				CyApp.ActiveDocument.ToolStack.AbortAllTools();
				window.InvokeToolClickEvent("New2DView");
				Assert.False(ToolBarItem(window, MeshAndCalculate).Enabled);
				UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
				PopupMenuTool plugIns = (PopupMenuTool)((PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools["ToolsMenu"]).Tools["PlugIns"];
				ProgramWindow.Answering("No", () => window.InvokeToolClickEvent(plugIns.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Thermal bridges").Key));
				ClickOnToolBar(window, PolygonalAreas);
				Assert.IsType<ToolSuperElementPoly>(CyApp.ActiveDocument.ToolStack.Peek());
			});
		}

		/// <summary>The item that shows a tool on the window's tool bars.</summary>
		static ToolStripItem ToolBarItem(MDIParent window, string key)
		{
			return window.Controls.OfType<UltraToolbarsDockArea>().SelectMany(area => area.Controls.OfType<ToolStrip>())
				.SelectMany(strip => strip.Items.Cast<ToolStripItem>()).Single(item => item.Tag is ToolBase tool && tool.Key == key);
		}

		/// <summary>A user's click on a tool shown on the window's tool bars.</summary>
		static void ClickOnToolBar(MDIParent window, string key)
		{
			ToolStripItem item = ToolBarItem(window, key);
			Assert.True(item.Available && item.Enabled, key);
			int x = item.Bounds.X + item.Bounds.Width / 2, y = item.Bounds.Y + item.Bounds.Height / 2;
			ProgramWindow.Mouse(item.Owner, "MouseMove", x, y, MouseButtons.None);
			ProgramWindow.Click(item.Owner, x, y);
		}

		/// <summary>The inside boundary's Rsi typed in its Properties dialog (Rs Psi, OK) is the one the next calculation
		/// takes: the wall 0.25 m thick, 1.2 m high, λ 0.6 gives L2D = 1.2 / (Rsi + 0.25/0.6 + 0.04).</summary>
		[Fact]
		public void ABoundarysValueTypedInItsDialogIsTheOneCalculated()
		{
			ProgramWindow.Run(window =>
			{
				PsiDetailElement detail = NewDetail(window);
				window.InvokeToolClickEvent(RectangularArea);
				UseMaterial("Beiblatt 2 - Stahlbeton", 0.6);
				ProgramWindow.Point(0.0, 0.0);
				ProgramWindow.Point(0.25, 1.2);
				BoundAndCalculate(window, 0.25, 1.2);
				Assert.Equal(1.2 / (0.13 + 0.25 / 0.6 + 0.04), detail.ResultsPsiCalc.Value_L2D, 3);
				CyApp.ActiveDocument.SelectObject(detail.Foil.BaseObjectList.Cast<BaseObject>().OfType<BoundaryElement>().Single(b => b.BoundProps.Data.psiTemp > 0), true);
				Assert.Single(ProgramWindow.Answering(form =>
				{
					NumericEditor rs = ProgramWindow.AllControls(ProgramWindow.AllControls(form).OfType<BoundaryElementPage>().Single()).OfType<NumericEditor>().ElementAt(1);
					TextBox field = ProgramWindow.AllControls(rs).OfType<TextBox>().Single();
					Raise(field, "OnEnter");
					field.Text = 0.25.ToString(CultureInfo.CurrentCulture);
					Raise(field, "OnLeave");
					return ProgramWindow.Confirm(form);
				}, () => window.InvokeToolClickEvent("EditProperties")));
				ProgramWindow.Answering(OkButCalculation, () => window.InvokeToolClickEvent(MeshAndCalculate));
				Assert.Equal(1.2 / (0.25 + 0.25 / 0.6 + 0.04), detail.ResultsPsiCalc.Value_L2D, 3);
			});
		}

		/// <summary>An event that a user's typing raises on a control (OnEnter, OnLeave).</summary>
		static void Raise(Control control, string what)
		{
			typeof(Control).GetMethod(what, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(EventArgs) }, null).Invoke(control, new object[] { EventArgs.Empty });
		}

		/// <summary>A new detail's frame is drawn snappable: with the rectangular area tool running, the mouse two
		/// pixels off the frame's corner puts the tool's point on the corner.</summary>
		[Fact]
		public void TheAreaToolSnapsToTheDetailsFrame()
		{
			ProgramWindow.Run(window =>
			{
				NewDetail(window);
				window.InvokeToolClickEvent(RectangularArea);
				View2D view = (View2D)window.ActiveMdiChild;
				System.Drawing.Point corner = ((Torvolio.CyCore.ViewMap2D)view.ViewMap).WCtoDC(new Torvolio.CyMath.Vector3(0.5, 0.5, 0));
				ProgramWindow.Mouse(view, "MouseMove", corner.X + 2, corner.Y + 2, MouseButtons.None);
				Torvolio.CyMath.Vector3 point = CyApp.ActiveDocument.ToolStack.Peek().CurrentPoint;
				Assert.Equal(0.5, point.x, 9);
				Assert.Equal(0.5, point.y, 9);
			});
		}

		/// <summary>The print box tool draws one print box into the detail from two clicked corners.</summary>
		[Fact]
		public void ThePrintBoxToolDrawsAPrintBox()
		{
			ProgramWindow.Run(window =>
			{
				PsiDetailElement detail = NewDetail(window);
				window.InvokeToolClickEvent(PrintBox);
				ProgramWindow.Point(0.0, 0.0);
				ProgramWindow.Point(1.0, 1.0);
				Assert.Single(detail.Foil.BaseObjectList.Cast<object>().OfType<PsiPrintBoxElement>());
			});
		}

		/// <summary>The drawn wall's areas carry their materials, and its L2D is the one-dimensional value
		/// 1 / (Rsi + d/λ... + Rse).</summary>
		[Fact]
		public void DrawnAreasWithBoundariesGiveTheWallsCoupling()
		{
			ProgramWindow.Run(window =>
			{
				PsiDetailElement detail = CalculatedWall(window);

				var objects = detail.Foil.BaseObjectList.Cast<object>().ToList();
				SuperElementRect concrete = objects.OfType<SuperElementRect>().Single();
				SuperElementPoly insulation = objects.OfType<SuperElementPoly>().Single();
				Assert.Equal(2.3, concrete.SuperProps.Lambda);
				Assert.Equal(0.04, insulation.SuperProps.Lambda);
				Assert.Equal(2, objects.OfType<BoundaryElement>().Count());
				Assert.True(detail.IsCalculated());
				double l2d = 1.0 / (0.13 + 0.2 / 2.3 + 0.16 / 0.04 + 0.04);
				Assert.Equal(l2d, detail.ResultsPsiCalc.Value_L2D, 2);
			});
		}

		/// <summary>The view draws each material area of the calculated wall and, once the user shows the temperature
		/// colours, the colour field of the results.</summary>
		[Fact]
		public void TheViewDrawsTheAreasAndTheChosenResults()
		{
			ProgramWindow.Run(window =>
			{
				PsiDetailElement detail = CalculatedWall(window);
				ViewMan2D view = (ViewMan2D)CyApp.ActiveView.ViewMap.ViewMan;
				var objects = detail.Foil.BaseObjectList.Cast<BaseObject>().ToList();
				foreach (BaseObject area in objects.Where(o => o is ISuperElement))
					Assert.Contains(view.ObjectV2DDictionary[area].Cast<V2DObject>(), drawn => drawn.Visible);
				window.InvokeToolClickEvent(ShowTemperatureColours);
				Assert.Contains(view.ObjectV2DDictionary[objects.OfType<PsiColorElement>().Single()].Cast<V2DObject>(), drawn => drawn.Visible);
			});
		}

		/// <summary>An evaluation line drawn across the calculated wall (its start, its end, then the point below the
		/// wall where its diagrams go) draws with the program's defaults the temperature curve's diagram at that
		/// point, not only the curve on the line.</summary>
		[Fact]
		public void AnEvaluationLineDrawsItsTemperatureDiagramWhereItsThirdPointIs()
		{
			ProgramWindow.Run(window =>
			{
				CalculatedWall(window);
				window.InvokeToolClickEvent(EvaluationLine);
				ProgramWindow.Point(0.0, 0.5);
				ProgramWindow.Point(0.36, 0.5);
				ProgramWindow.Point(0.0, -0.5);
				ViewMan2D view = (ViewMan2D)CyApp.ActiveView.ViewMap.ViewMan;
				EvaluationLineElement line = CyApp.ActiveView.ActiveFoil.BaseObjectList.Cast<object>().OfType<EvaluationLineElement>().Single();
				Assert.Contains(view.ObjectV2DDictionary[line].Cast<V2DObject>(), drawn => drawn is V2DText text && text.Position.y < -0.4);
			});
		}

		/// <summary>A concrete strip (0.1 m) through the middle of the wall's insulation is a thermal bridge. The
		/// U-value section tool's polygon picks the inside surface, one of its points on the surface beside the strip:
		/// the section cuts there across the undisturbed wall (the wall's one-dimensional U, for the surface's 1 m),
		/// and the program's psi = L2D - U·l is that of an independent finite-volume solution of the same detail on
		/// a 0.5 cm grid.</summary>
		[Fact]
		public void AConcreteStripThroughTheInsulationGivesThePsiOfAnIndependentGrid()
		{
			ProgramWindow.Run(window =>
			{
				PsiDetailElement detail = NewDetail(window);
				foreach (double[] r in new[] { new[] { 0.0, 0.0, 0.2, 1.0 }, new[] { 0.2, 0.45, 0.36, 0.55 } })
				{
					window.InvokeToolClickEvent(RectangularArea);
					UseMaterial("Beiblatt 2 - Stahlbeton");
					ProgramWindow.Point(r[0], r[1]);
					ProgramWindow.Point(r[2], r[3]);
				}
				foreach (double[] y in new[] { new[] { 0.0, 0.45 }, new[] { 0.55, 1.0 } })
				{
					window.InvokeToolClickEvent(PolygonalArea);
					UseMaterial("Beiblatt 2 - Dämmung");
					foreach (double[] p in new[] { new[] { 0.2, y[0] }, new[] { 0.36, y[0] }, new[] { 0.36, y[1] }, new[] { 0.2, y[1] }, new[] { 0.2, y[0] } })
						ProgramWindow.Point(p[0], p[1]);
				}
				BoundAndCalculate(window, 0.36);
				window.InvokeToolClickEvent(UValueSection);
				foreach (double[] p in new[] { new[] { -0.05, -0.05 }, new[] { 0.05, -0.05 }, new[] { 0.05, 1.05 }, new[] { -0.05, 1.05 }, new[] { 0.0, 0.25 }, new[] { -0.05, -0.05 } })
					ProgramWindow.Point(p[0], p[1]);
				double u = 1.0 / (0.13 + 0.2 / 2.3 + 0.16 / 0.04 + 0.04);
				UValueSectionElement section = detail.Foil.BaseObjectList.Cast<object>().OfType<UValueSectionElement>().Single();
				Assert.Equal(1.0, section.UValProps.UValueLenght, 6);
				Assert.Equal(u, section.UValProps.UValue, 3);
				ProgramWindow.Answering(OkButCalculation, () => window.InvokeToolClickEvent(MeshAndCalculate));

				double psi = GridCoupling(0.005, 0.36, 1.0, (x, y) => x < 0.2 || (y > 0.45 && y < 0.55) ? 2.3 : 0.04, 0.13, 0.04) - u * 1.0;
				// the grid gives 0.570 (0.572 on a 0.25 cm grid), the program's mesh about 0.579
				Assert.InRange(detail.ResultsPsiCalc.Value_Psi, psi - 0.015, psi + 0.015);
			});
		}

		/// <summary>A mortar strip (λ 1.0, y 0.70 to 0.80) through the EPS (λ 0.035, 0.12 m) on 0.20 m concrete: the
		/// outline's outside surface is split where the strip meets it, yet the U-value section picked on it at y 0.30 is
		/// one section across the undisturbed wall standing for the surface's whole 1 m (it gave three: the strip's with
		/// U 2.65 and psi 0.17), and psi is that of an independent grid (about 0.41).</summary>
		[Fact]
		public void AUValueSectionPickedOnASurfaceSplitByAStripStandsForTheWholeSurface()
		{
			ProgramWindow.Run(window =>
			{
				PsiDetailElement detail = NewDetail(window);
				foreach (double[] r in new[] { new[] { 0.0, 0.0, 0.2, 1.0, 2.3 }, new[] { 0.2, 0.0, 0.32, 0.7, 0.035 }, new[] { 0.2, 0.7, 0.32, 0.8, 1.0 }, new[] { 0.2, 0.8, 0.32, 1.0, 0.035 } })
				{
					window.InvokeToolClickEvent(RectangularArea);
					UseMaterial("Beiblatt 2 - Stahlbeton", r[4]);
					ProgramWindow.Point(r[0], r[1]);
					ProgramWindow.Point(r[2], r[3]);
				}
				BoundAndCalculate(window, 0.32);
				window.InvokeToolClickEvent(UValueSection);
				foreach (double[] p in new[] { new[] { 0.27, -0.05 }, new[] { 0.37, -0.05 }, new[] { 0.37, 1.05 }, new[] { 0.27, 1.05 }, new[] { 0.32, 0.30 }, new[] { 0.27, -0.05 } })
					ProgramWindow.Point(p[0], p[1]);
				double u = 1.0 / (0.13 + 0.2 / 2.3 + 0.12 / 0.035 + 0.04);
				UValueSectionElement section = detail.Foil.BaseObjectList.Cast<object>().OfType<UValueSectionElement>().Single();
				Assert.Equal(1.0, section.UValProps.UValueLenght, 6);
				Assert.Equal(u, section.UValProps.UValue, 3);
				ProgramWindow.Answering(OkButCalculation, () => window.InvokeToolClickEvent(MeshAndCalculate));

				double psi = GridCoupling(0.005, 0.32, 1.0, (x, y) => x < 0.2 ? 2.3 : y > 0.7 && y < 0.8 ? 1.0 : 0.035, 0.13, 0.04) - u * 1.0;
				Assert.InRange(detail.ResultsPsiCalc.Value_Psi, psi - 0.015, psi + 0.015);
			});
		}

		/// <summary>The coupling (W/mK) of a width × height detail, conducting λ(x, y), between an inside surface
		/// at x = 0 (Rsi) and an outside surface at x = width (Rse), its top and bottom adiabatic: a finite-volume
		/// grid of cells h wide, solved by over-relaxation.</summary>
		static double GridCoupling(double h, double width, double height, Func<double, double, double> lambda, double rsi, double rse)
		{
			int nx = (int)Math.Round(width / h), ny = (int)Math.Round(height / h);
			double[,] l = new double[nx, ny], t = new double[nx, ny];
			for (int i = 0; i < nx; i++)
				for (int j = 0; j < ny; j++)
					l[i, j] = lambda((i + 0.5) * h, (j + 0.5) * h);
			Func<double, double, double> g = (a, b) => 1.0 / (0.5 / a + 0.5 / b);
			double change = 1;
			for (int iteration = 0; iteration < 100000 && change > 1e-10; iteration++)
			{
				change = 0;
				for (int i = 0; i < nx; i++)
					for (int j = 0; j < ny; j++)
					{
						double sum = 0, sumT = 0, c;
						if (i == 0) { c = h / (rsi + 0.5 * h / l[i, j]); sum += c; sumT += c * 1.0; }
						else { c = g(l[i, j], l[i - 1, j]); sum += c; sumT += c * t[i - 1, j]; }
						if (i == nx - 1) { c = h / (rse + 0.5 * h / l[i, j]); sum += c; }
						else { c = g(l[i, j], l[i + 1, j]); sum += c; sumT += c * t[i + 1, j]; }
						if (j > 0) { c = g(l[i, j], l[i, j - 1]); sum += c; sumT += c * t[i, j - 1]; }
						if (j < ny - 1) { c = g(l[i, j], l[i, j + 1]); sum += c; sumT += c * t[i, j + 1]; }
						double next = t[i, j] + 1.9 * (sumT / sum - t[i, j]);
						change = Math.Max(change, Math.Abs(next - t[i, j]));
						t[i, j] = next;
					}
			}
			double q = 0;
			for (int j = 0; j < ny; j++)
				q += h / (rsi + 0.5 * h / l[0, j]) * (1.0 - t[0, j]);
			return q;
		}

		/// <summary>After the wall is calculated, the panel's "show protocol" button shows the calculation's protocol:
		/// the lines the calculation wrote, kept with the detail.</summary>
		[Fact]
		public void TheCalculationProtocolIsShownAfterTheCalculation()
		{
			ProgramWindow.Run(window =>
			{
				PsiDetailElement detail = CalculatedWall(window);
				UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
				PopupMenuTool settings = (PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools["Settings"];
				window.InvokeToolClickEvent(settings.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Thermal bridge settings...").Key);
				PsiThermMainCrtl panel = ProgramWindow.AllControls(window).OfType<PsiThermMainCrtl>().Single();
				Button showProtocol = (Button)typeof(PsiThermMainCrtl).GetField("ultraButton1", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(panel);
				Control group = showProtocol.Parent;
				while (!(group is Infragistics.Win.Misc.UltraExpandableGroupBox))
					group = group.Parent;
				ProgramWindow.Mouse(group, "MouseClick", 10, 5);
				int shown = -1;
				ProgramWindow.Answering(form =>
				{
					shown = ProgramWindow.AllControls(form).OfType<ListBox>().Single().Items.Count;
					return ProgramWindow.AllControls(form).OfType<Button>().Single(b => b.Visible && b.Text == "OK");
				}, showProtocol.PerformClick);
				Assert.True(shown > 10);
				Assert.Equal(detail.PsiProps.CalcProtocolStrings.Count, shown);
			});
		}

		/// <summary>Settings > thermal bridge settings shows the plug-in's panel; its short PDF report of the calculated
		/// wall, saved under a name the user types, is written through the report engine with the wall's L2D.</summary>
		[Fact]
		public void ShortReportOfTheCalculatedWallIsWrittenWithItsCoupling()
		{
			string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			string pdf = Path.Combine(folder, "wall.pdf");
			double l2d = 0;
			try
			{
				ProgramWindow.Run(window =>
				{
					l2d = CalculatedWall(window).ResultsPsiCalc.Value_L2D;
					UltraToolbarsManager toolbars = window.Controls.OfType<UltraToolbarsDockArea>().First().ToolbarsManager;
					PopupMenuTool settings = (PopupMenuTool)toolbars.Toolbars["MainMenubar"].Tools["Settings"];
					window.InvokeToolClickEvent(settings.Tools.Cast<ToolBase>().Single(t => t.SharedProps.Caption == "Thermal bridge settings...").Key);
					PsiThermMainCrtl panel = ProgramWindow.AllControls(window).OfType<PsiThermMainCrtl>().Single();
					Button shortReport = (Button)typeof(PsiThermMainCrtl).GetField("ultraButton4", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(panel);
					// the user opens the panel's print group by a click on its header
					Control group = shortReport.Parent;
					while (!(group is Infragistics.Win.Misc.UltraExpandableGroupBox))
						group = group.Parent;
					ProgramWindow.Mouse(group, "MouseClick", 10, 5);
					// the user OKs the planner's address and types the file name into the save dialog
					ProgramWindow.Answering(form =>
					{
						Button save = ProgramWindow.AllControls(form).OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "Save");
						ComboBox name = ProgramWindow.AllControls(form).OfType<ComboBox>().FirstOrDefault(c => c.DropDownStyle == ComboBoxStyle.DropDown);
						if (save == null || name == null)
							return OkButCalculation(form);
						name.Text = pdf;
						return save;
					}, shortReport.PerformClick);
				});

				string report = File.ReadAllText(pdf, Encoding.GetEncoding("ISO-8859-1"));
				Assert.Contains(l2d.ToString("0.0000", CultureInfo.InvariantCulture), report);
			}
			finally
			{
				Directory.Delete(folder, true);
			}
		}
	}
}
