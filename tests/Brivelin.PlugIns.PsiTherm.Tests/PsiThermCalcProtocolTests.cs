using Brivelin.PlugIns.PsiTherm.Forms;
using Torvolio.Tests;
using Xunit;

namespace Brivelin.PlugIns.PsiTherm.Tests
{
	/// <summary>
	/// How the calculation protocol window keeps its lines (list box and stored lines).
	/// </summary>
	public class PsiThermCalcProtocolTests
	{
		/// <summary>Write appends to the last line; before the first line the text is dropped. (The window is made on
		/// the program window's thread: a form made on another thread stalls that window's later forms under Mono.)</summary>
		[Fact]
		public void WriteAppendsToTheLastLine()
		{
			ProgramWindow.Run(window =>
			{
				using (PsiThermCalcProtocol protocol = new PsiThermCalcProtocol())
				{
					protocol.Write("lost", false);
					protocol.Writeln("Nodes: ", false);
					protocol.Write("42", false);
					protocol.Writeln("done", false);

					Assert.Equal(new[] { "Nodes: 42", "done" }, protocol.Lines.ToArray());
					Assert.Equal(protocol.Lines, protocol.GetProtoLines());
				}
			});
		}
	}
}
