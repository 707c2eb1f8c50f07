// Stand-in for the Microsoft Script Control (MSScriptControl.ScriptControlClass) without COM: it keeps the added
// objects and code and runs a Sub of the code whose statements set a property of an added object
// (Obj.Prop = value) or call a method of one (Obj.Method or Obj.Method(arg, ...)); arguments and values are
// string or number literals or the names of added objects. No other script statements are understood.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Text.RegularExpressions;

namespace MSScriptControl
{
    public class ScriptControlClass
    {
        private readonly Dictionary<string, object> objects = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private readonly List<string> code = new List<string>();

        /// <summary>
        /// Only stored: the code is always read as the narrow statement set above, while the real
        /// control picks its script engine by this value.
        /// </summary>
        public string Language { get; set; }

        /// <summary>
        /// AddMembers is ignored, so objects are reached only by name; the real control with true
        /// also exposes their members unqualified.
        /// </summary>
        public void AddObject(string Name, object Object, bool AddMembers = false)
        {
            objects[Name] = Object;
        }

        public void AddCode(string Code)
        {
            code.AddRange(Code.Replace("\r\n", "\n").Split('\n'));
        }

        /// <summary>
        /// Parameters are ignored and the result is always null; the real control passes them to
        /// the procedure and returns a Function's value, while only a Sub is found here.
        /// </summary>
        public object Run(string ProcedureName, params object[] Parameters)
        {
            int start = code.FindIndex(l => Regex.IsMatch(l, @"^\s*Sub\s+" + Regex.Escape(ProcedureName) + @"\s*(\(\s*\))?\s*$", RegexOptions.IgnoreCase));
            if (start < 0) throw new MissingMethodException("Script procedure not found: " + ProcedureName);
            for (int i = start + 1; i < code.Count; i++)
            {
                string line = code[i].Trim();
                if (Regex.IsMatch(line, @"^End\s+Sub$", RegexOptions.IgnoreCase)) return null;
                if (line.Length == 0 || line.StartsWith("'")) continue;
                Execute(line);
            }
            throw new InvalidOperationException("Script procedure without End Sub: " + ProcedureName);
        }

        private void Execute(string line)
        {
            Match set = Regex.Match(line, @"^(\w+)\.(\w+)\s*=\s*(.+)$");
            if (set.Success)
            {
                object target = Lookup(set.Groups[1].Value);
                PropertyInfo property = target.GetType().GetProperty(set.Groups[2].Value, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
                if (property == null) throw new MissingMemberException(set.Groups[1].Value, set.Groups[2].Value);
                property.SetValue(target, Convert.ChangeType(Value(set.Groups[3].Value), property.PropertyType, CultureInfo.InvariantCulture), null);
                return;
            }
            Match call = Regex.Match(line, @"^(\w+)\.(\w+)\s*(?:\((.*)\))?$");
            if (!call.Success) throw new NotSupportedException("Script statement not supported: " + line);
            object obj = Lookup(call.Groups[1].Value);
            List<object> args = new List<object>();
            if (call.Groups[3].Success && call.Groups[3].Value.Trim().Length > 0)
                foreach (string arg in call.Groups[3].Value.Split(',')) args.Add(Value(arg));
            foreach (MethodInfo method in obj.GetType().GetMethods(BindingFlags.Public | BindingFlags.Instance))
            {
                ParameterInfo[] parameters = method.GetParameters();
                if (!string.Equals(method.Name, call.Groups[2].Value, StringComparison.OrdinalIgnoreCase) || parameters.Length != args.Count) continue;
                for (int i = 0; i < args.Count; i++)
                    args[i] = Convert.ChangeType(args[i], parameters[i].ParameterType, CultureInfo.InvariantCulture);
                method.Invoke(obj, args.ToArray());
                return;
            }
            throw new MissingMethodException(call.Groups[1].Value, call.Groups[2].Value);
        }

        private object Lookup(string name)
        {
            object obj;
            if (!objects.TryGetValue(name, out obj)) throw new MissingMemberException("Unknown script object: " + name);
            return obj;
        }

        private object Value(string text)
        {
            text = text.Trim();
            if (text.Length >= 2 && text[0] == '"' && text[text.Length - 1] == '"') return text.Substring(1, text.Length - 2).Replace("\"\"", "\"");
            double number;
            if (double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out number)) return number;
            object obj = Lookup(text);
            // An added control stands for its value in the script, as its default property does.
            if (obj is System.Windows.Forms.NumericUpDown) return ((System.Windows.Forms.NumericUpDown)obj).Value;
            System.Windows.Forms.Control control = obj as System.Windows.Forms.Control;
            return control != null ? control.Text : obj;
        }
    }
}
