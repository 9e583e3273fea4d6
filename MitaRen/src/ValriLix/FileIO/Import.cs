using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using ValriLix.Entities;

namespace ValriLix.FileIO
{
    public static class Import
    {
        /// <summary>
        /// Reads an ASCII coordinate file, one point a line, fields split by spaces, tabs, commas
        /// or semicolons: "x y z" or "name x y z" (anything after z is ignored). Lines that do not
        /// parse, such as headers and comments, are skipped; an unnamed point is named by its
        /// order in the file. Numbers use the invariant culture (decimal point).
        /// </summary>
        public static List<sTopoPoint> ImportCoordFile(string filename)
        {
            var list = new List<sTopoPoint>();
            foreach (string line in File.ReadAllLines(filename))
            {
                string[] f = line.Split(new[] { ' ', '\t', ',', ';' }, StringSplitOptions.RemoveEmptyEntries);
                if (f.Length < 3) continue;
                double[] v = new double[4];
                bool[] ok = new bool[Math.Min(f.Length, 4)];
                for (int i = 0; i < ok.Length; i++)
                    ok[i] = double.TryParse(f[i], NumberStyles.Float, CultureInfo.InvariantCulture, out v[i]);
                sTopoPoint p;
                if (ok.Length == 4 && ok[1] && ok[2] && ok[3])
                    p = new sTopoPoint { Name = f[0], x = v[1], y = v[2], z = v[3] };
                else if (ok[0] && ok[1] && ok[2])
                    p = new sTopoPoint { Name = (list.Count + 1).ToString(CultureInfo.InvariantCulture), x = v[0], y = v[1], z = v[2] };
                else continue;
                list.Add(p);
            }
            return list;
        }
    }
}
