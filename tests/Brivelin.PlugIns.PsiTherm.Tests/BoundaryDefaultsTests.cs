/*
 * Two tests that BoundaryPropertries defaults survive a round trip through a CyConfigCategory.
 * Values are written by one object and read into a fresh one. A category without the keys leaves
 * the reading object's values unchanged.
 */
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;
using Xunit;

namespace Brivelin.PlugIns.PsiTherm.Tests
{
	/// <summary>
	/// The defaults of a heat boundary are written into a configuration category and read back.
	/// </summary>
	public class BoundaryDefaultsTests
	{
		[Fact]
		public void WrittenDefaultsAreReadBack()
		{
			BoundaryPropertries written = new BoundaryPropertries(typeof(BoundaryElement), 1, BoundaryType.outside);
			written.TakeFx = false;
			written.FactorFx = 0.35;
			written.TableIndex = 2;
			written.Data.name = "Outside air";
			CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs();
			args.ConfigCategory = new CyConfigCategory("BoundaryDefaults");
			Assert.True(written.WriteDefaults(args));

			// Built with the same arguments as the writer, so only ReadDefaults can carry the
			// changed values over.
			BoundaryPropertries read = new BoundaryPropertries(typeof(BoundaryElement), 1, BoundaryType.outside);
			Assert.True(read.ReadDefaults(args));
			Assert.False(read.TakeFx);
			Assert.Equal(0.35, read.FactorFx);
			Assert.Equal(2, read.TableIndex);
			Assert.Equal("Outside air", read.Data.name);
		}

		/// <summary>A category without the keys leaves the values as they are.</summary>
		[Fact]
		public void MissingDefaultsKeepTheValues()
		{
			BoundaryPropertries read = new BoundaryPropertries(typeof(BoundaryElement), 0, BoundaryType.inside);
			read.FactorFx = 0.5;
			CyDialogDefaultsEventArgs args = new CyDialogDefaultsEventArgs();
			args.ConfigCategory = new CyConfigCategory("Empty");
			Assert.True(read.ReadDefaults(args));
			// ReadDefaults still returns true; TakeFx keeps true, which is the value the
			// constructor gave.
			Assert.True(read.TakeFx);
			Assert.Equal(0.5, read.FactorFx);
		}
	}
}
