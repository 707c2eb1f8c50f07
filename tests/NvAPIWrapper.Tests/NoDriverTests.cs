using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

namespace NvAPIWrapper.Tests
{
    // On a machine without an NVIDIA driver the API answers "library not found" to its
    // initialisation; NvSettings shows that failure on its test form (run under Xvfb).
    public class NoDriverTests
    {
        [Fact]
        public void WithoutDriverTheFormShowsTheFailure()
        {
            string message = null, result = null;
            Color resultColor = Color.Empty;
            EventHandler onIdle = null;
            onIdle = (s, e) =>
            {
                if (Application.OpenForms.Count == 0)
                    return;
                Form form = Application.OpenForms[0];
                message = form.Controls["lblMessage"].Text;
                result = form.Controls["lblResult"].Text;
                resultColor = form.Controls["lblResult"].ForeColor;
                Application.Idle -= onIdle;
                form.Close();
            };
            Application.Idle += onIdle;
            MethodInfo main = typeof(NVIDIA).GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
            main.Invoke(null, new object[] { new[] { "1" } });

            Assert.Equal("Fehler: LibraryNotFound", message);
            Assert.Equal("NVidia Test fehlgeschlagen.", result);
            Assert.Equal(Color.Red.ToArgb(), resultColor.ToArgb());
        }
    }
}
