/*
 * Checks that a unique TextVariableList rejects a range holding the same variable twice.
 */
using System;
using Torvolio.CyGUI.Drawing;
using Xunit;

namespace Torvolio.CyGUI.Tests
{
    public class TextVariableTests
    {
        private class Variable : TextVariable { public Variable() : base("[$A]", "A") { } }

        [Fact]
        public void AUniqueListRefusesARangeThatHoldsAVariableTwice()
        {
            Variable variable = new Variable();
            TextVariableList list = new TextVariableList { IsUnique = true };
            Assert.Throws<NotSupportedException>(() => list.AddRange(new TextVariable[] { variable, variable }));
            // The throw leaves the list empty, so no part of the range is added first.
            Assert.Empty(list);
        }
    }
}
