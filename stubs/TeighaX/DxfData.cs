// Stand-in for the DWG/DXF COM server: the groups of one DXF object and typed reads of them.
using System;
using System.Collections.Generic;
using System.Globalization;

namespace TeighaXServer
{
    internal class DxfData
    {
        internal readonly List<DxfGroup> Groups = new List<DxfGroup>();

        internal string Type
        {
            get { return Groups.Count > 0 && Groups[0].Code == 0 ? Groups[0].Value : string.Empty; }
        }

        internal bool Has(int code)
        {
            return Groups.Exists(g => g.Code == code);
        }

        internal string String(int code, string fallback)
        {
            foreach (DxfGroup g in Groups)
            {
                if (g.Code == code)
                {
                    return g.Value;
                }
            }
            return fallback;
        }

        internal double Double(int code, double fallback)
        {
            string s = String(code, null);
            return s == null ? fallback : double.Parse(s, NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        internal int Int(int code, int fallback)
        {
            string s = String(code, null);
            return s == null ? fallback : int.Parse(s, NumberStyles.Integer, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// The point of the x code xCode (y = xCode+10, z = xCode+20; missing parts are 0).
        /// </summary>
        internal double[] Point(int xCode)
        {
            return new double[] { Double(xCode, 0.0), Double(xCode + 10, 0.0), Double(xCode + 20, 0.0) };
        }

        /// <summary>
        /// All values of one code, in file order.
        /// </summary>
        internal List<double> Doubles(int code)
        {
            List<double> list = new List<double>();
            foreach (DxfGroup g in Groups)
            {
                if (g.Code == code)
                {
                    list.Add(double.Parse(g.Value, NumberStyles.Float, CultureInfo.InvariantCulture));
                }
            }
            return list;
        }

        /// <summary>
        /// The extrusion direction (group 210), (0,0,1) when absent.
        /// </summary>
        internal double[] Normal
        {
            get { return Has(210) ? Point(210) : new double[] { 0.0, 0.0, 1.0 }; }
        }
    }
}
