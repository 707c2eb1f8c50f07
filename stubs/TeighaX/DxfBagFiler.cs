// Stand-in for the DWG/DXF COM server: the filer (ProgId TeighaX.OdaBagFiler) that gives an object's DXF groups as
// codes (short[]) and typed values (object[]): the x/y/z groups of a point as one double[3]
// under the x code, integers as short or int by their code range, reals as double, the rest
// as strings.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using TeighaX;

namespace TeighaXServer
{
    [ProgId("TeighaX.OdaBagFiler")]
    public class DxfBagFiler : OdaBagFiler
    {
        public void ObjectToBuffer(IAcadObject pObj, ref object codes, ref object values)
        {
            AcadObjectBase obj = pObj as AcadObjectBase;
            if (obj == null)
            {
                throw new ArgumentException("The object is not one of this drawing server.", "pObj");
            }
            List<DxfGroup> groups = obj.data.Groups;
            List<short> codeList = new List<short>();
            List<object> valueList = new List<object>();
            for (int i = 0; i < groups.Count; i++)
            {
                int code = groups[i].Code;
                if (code == 0)
                {
                    continue;
                }
                codeList.Add((short)code);
                if (IsPointX(code))
                {
                    double[] p = new double[3];
                    p[0] = ParseDouble(groups[i].Value);
                    if (i + 1 < groups.Count && groups[i + 1].Code == code + 10)
                    {
                        p[1] = ParseDouble(groups[++i].Value);
                        if (i + 1 < groups.Count && groups[i + 1].Code == code + 20)
                        {
                            p[2] = ParseDouble(groups[++i].Value);
                        }
                    }
                    valueList.Add(p);
                }
                else
                {
                    valueList.Add(Typed(code, groups[i].Value));
                }
            }
            codes = codeList.ToArray();
            values = valueList.ToArray();
        }

        private static bool IsPointX(int code)
        {
            return (code >= 10 && code <= 18) || (code >= 110 && code <= 112) || code == 210 || (code >= 1010 && code <= 1013);
        }

        private static double ParseDouble(string s)
        {
            return double.Parse(s, NumberStyles.Float, CultureInfo.InvariantCulture);
        }

        private static object Typed(int code, string s)
        {
            if ((code >= 10 && code <= 59) || (code >= 110 && code <= 149) || (code >= 210 && code <= 239) || (code >= 460 && code <= 469) || (code >= 1010 && code <= 1059))
            {
                return ParseDouble(s);
            }
            if ((code >= 60 && code <= 79) || (code >= 170 && code <= 179) || (code >= 270 && code <= 289) || (code >= 370 && code <= 389) || (code >= 400 && code <= 409) || (code >= 1060 && code <= 1070))
            {
                return short.Parse(s, NumberStyles.Integer, CultureInfo.InvariantCulture);
            }
            if ((code >= 90 && code <= 99) || (code >= 420 && code <= 459) || code == 1071)
            {
                return int.Parse(s, NumberStyles.Integer, CultureInfo.InvariantCulture);
            }
            return s;
        }
    }
}
