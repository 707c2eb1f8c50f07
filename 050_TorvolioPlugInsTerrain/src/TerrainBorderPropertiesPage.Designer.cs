using System;
using System.ComponentModel;
using System.Linq;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CaltaRa.Elements.Profile;
using Torvolio.CaltaRa.Elements.Terrain;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Graphics3D;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI.Sketches;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo.IO;
namespace Torvolio.PlugIns.Terrain
{
	partial class TerrainBorderPropertiesPage
	{
		/// <summary>
		/// Creates the page's controls: each in its group (texts, places and sizes from the page's
		/// resources), and wires their events.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TerrainBorderPropertiesPage));
			this.d = new NumericEditor();
			this.f = new NumericEditor();
			this.g = new GroupBox();
			this.h = new Label();
			this.i = new Label();
			this.j = new GroupBox();
			this.k = new Label();
			this.l = new Button();
			this.m = new Button();
			this.n = new Button();
			this.o = new Button();
			this.p = new Button();
			this.q = new Button();
			this.r = new SketchProfile();
			this.s = new Label();
			this.t = new CatalogFileSelector();
			this.u = new Label();
			this.v = new ComboBox();
			this.w = new Label();
			this.aa = new Label();
			this.ab = new AECMaterialSelector();
			this.ac = new TextureTransformSelector();
			this.ad = new NumericEditor();
			this.ae = new Label();
			this.af = new CheckBox();
			this.ag = new Panel();
			this.SuspendLayout();
			this.d.Name = "d";
			resources.ApplyResources(this.d, "d");
			this.f.Name = "f";
			resources.ApplyResources(this.f, "f");
			this.g.Name = "g";
			resources.ApplyResources(this.g, "g");
			this.h.Name = "h";
			resources.ApplyResources(this.h, "h");
			this.h.AutoSize = true;
			this.i.Name = "i";
			resources.ApplyResources(this.i, "i");
			this.i.AutoSize = true;
			this.j.Name = "j";
			resources.ApplyResources(this.j, "j");
			this.k.Name = "k";
			resources.ApplyResources(this.k, "k");
			this.k.AutoSize = true;
			this.l.Name = "l";
			resources.ApplyResources(this.l, "l");
			this.m.Name = "m";
			resources.ApplyResources(this.m, "m");
			this.n.Name = "n";
			resources.ApplyResources(this.n, "n");
			this.o.Name = "o";
			resources.ApplyResources(this.o, "o");
			this.p.Name = "p";
			resources.ApplyResources(this.p, "p");
			this.q.Name = "q";
			resources.ApplyResources(this.q, "q");
			this.r.Name = "r";
			resources.ApplyResources(this.r, "r");
			this.s.Name = "s";
			resources.ApplyResources(this.s, "s");
			this.s.AutoSize = true;
			this.t.Name = "t";
			resources.ApplyResources(this.t, "t");
			this.u.Name = "u";
			resources.ApplyResources(this.u, "u");
			this.u.AutoSize = true;
			this.v.Name = "v";
			resources.ApplyResources(this.v, "v");
			this.w.Name = "w";
			resources.ApplyResources(this.w, "w");
			this.w.AutoSize = true;
			this.aa.Name = "aa";
			resources.ApplyResources(this.aa, "aa");
			this.aa.AutoSize = true;
			this.ab.Name = "ab";
			resources.ApplyResources(this.ab, "ab");
			this.ac.Name = "ac";
			resources.ApplyResources(this.ac, "ac");
			this.ad.Name = "ad";
			resources.ApplyResources(this.ad, "ad");
			this.ae.Name = "ae";
			resources.ApplyResources(this.ae, "ae");
			this.ae.AutoSize = true;
			this.af.Name = "af";
			resources.ApplyResources(this.af, "af");
			this.af.AutoSize = true;
			this.ag.Name = "ag";
			resources.ApplyResources(this.ag, "ag");
			this.v.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.v.Items.AddRange(new object[] { "Rectangle", "Circle", "Profile", "3D object" });
			// the page selects the border's profile type by its value: the types after the four above (the border's
			// Normal, the Complex one) are listed by their names, in their order
			this.v.Items.AddRange(Enum.GetNames(typeof(ProfileType)).Skip(this.v.Items.Count).ToArray<object>());
			this.g.Controls.Add(this.h);
			this.g.Controls.Add(this.d);
			this.g.Controls.Add(this.i);
			this.g.Controls.Add(this.f);
			this.j.Controls.Add(this.s);
			this.j.Controls.Add(this.t);
			this.j.Controls.Add(this.r);
			this.j.Controls.Add(this.k);
			this.j.Controls.Add(this.l);
			this.j.Controls.Add(this.m);
			this.j.Controls.Add(this.n);
			this.j.Controls.Add(this.o);
			this.j.Controls.Add(this.p);
			this.j.Controls.Add(this.q);
			this.ag.Controls.Add(this.u);
			this.ag.Controls.Add(this.v);
			this.ag.Controls.Add(this.g);
			this.ag.Controls.Add(this.w);
			this.ag.Controls.Add(this.ab);
			this.ag.Controls.Add(this.aa);
			this.ag.Controls.Add(this.ac);
			this.ag.Controls.Add(this.ae);
			this.ag.Controls.Add(this.ad);
			this.ag.Controls.Add(this.j);
			this.Controls.Add(this.af);
			this.Controls.Add(this.ag);
			resources.ApplyResources(this, "$this");
			this.WireEvents();
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Hands the controls' changes to the page's handlers (a value change to OnDialogPageChanged).
		/// </summary>
		private void WireEvents()
		{
			this.l.Click += this.am;
			this.m.Click += this.an;
			this.n.Click += this.ao;
			this.o.Click += this.ap;
			this.p.Click += this.aq;
			this.q.Click += this.ar;
			this.t.FileChanged += this.al;
			this.d.ValueChanged += this.at;
			this.f.ValueChanged += this.at;
			this.v.SelectedIndexChanged += this.au;
			this.ab.MaterialChanged += this.OnDialogPageChanged;
			this.ac.TextureTransformed += this.OnDialogPageChanged;
			this.ad.ValueChanged += this.OnDialogPageChanged;
			this.af.CheckedChanged += this.OnDialogPageChanged;
		}
	}
}
