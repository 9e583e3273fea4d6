// Part of the stand-in for Microsoft.Office.Interop.Word: how the stand-in Word reads the RTF files
// that Range.InsertFile gets (text, fonts, sizes, bold, italic, tabs, line and page breaks, table
// cells; pictures, colours, styles and other destinations are left out) and how Document.SaveAs
// writes a document as RTF or plain text.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Microsoft.Office.Interop.Word
{
    /// <summary>
    /// Read scans the RTF one character at a time: '{' pushes a copy of the formatting State and
    /// '}' restores the saved one, so a group's font, bold or skip flag ends with the group.
    /// Control words change that State or end paragraphs, cells, rows and pages. The nested Text
    /// function sends each piece of text to the font table, the current table cell or the current
    /// paragraph, where it joins the last run when font, size, bold and italic all match. Write
    /// numbers the distinct run fonts for its font table, and Escape turns tabs, breaks, fields and
    /// non-ASCII characters back into RTF.
    /// </summary>
    internal static class Rtf
    {
        sealed class State { public int Font, HalfPoints = 24, Uc = 1; public bool Bold, Italic, Skip, FontTable; }

        static readonly HashSet<string> Skipped = new HashSet<string> { "colortbl", "stylesheet", "info", "pict", "object", "header", "headerl",
            "headerr", "headerf", "footer", "footerl", "footerr", "footerf", "footnote", "listtable", "listoverridetable", "fldinst", "themedata",
            "latentstyles", "datastore", "rsidtbl", "revtbl", "xmlnstbl", "colorschememapping", "generator" };

        /// <summary>The paragraphs of an RTF text; text that is not RTF gives one paragraph a line.</summary>
        public static List<Para> Read(string s)
        {
            var paras = new List<Para>();
            if (!s.TrimStart().StartsWith("{\\rtf"))
            {
                paras.AddRange(s.Replace("\r\n", "\n").TrimEnd('\n').Split('\n').Select(l => new Para { Runs = { new Run { Text = l } } }));
                return paras;
            }
            var fonts = new Dictionary<int, string>();
            var stack = new Stack<State>();
            var st = new State();
            var para = new Para(); Table table = null;
            var row = new List<string>(); var cell = new StringBuilder(); var fontName = new StringBuilder();
            bool inTable = false; int fontNum = 0, deff = 0, skipChars = 0;

            void Text(string t)
            {
                if (st.Skip) return;
                if (skipChars > 0) { skipChars--; return; }
                if (st.FontTable)
                {
                    foreach (char ch in t) if (ch == ';') { fonts[fontNum] = fontName.ToString().Trim(); fontName.Clear(); } else fontName.Append(ch);
                    return;
                }
                if (inTable) { cell.Append(t); return; }
                string font = fonts.TryGetValue(st.Font, out var f) ? f : "Times New Roman";
                var last = para.Runs.LastOrDefault();
                if (last != null && last.Font == font && last.HalfPoints == st.HalfPoints && last.Bold == st.Bold && last.Italic == st.Italic) last.Text += t;
                else para.Runs.Add(new Run { Text = t, Font = font, HalfPoints = st.HalfPoints, Bold = st.Bold, Italic = st.Italic });
            }
            // Paragraphs with no runs are dropped, so an empty line in the file (two \par in a
            // row) leaves no paragraph here, whereas Word keeps it as an empty paragraph.
            void EndPara() { if (para.Runs.Count > 0 || para.PageBreak) paras.Add(para); para = new Para(); }

            for (int i = 0; i < s.Length; i++)
            {
                char c = s[i];
                if (c == '{') { stack.Push(st); st = new State { Font = st.Font, HalfPoints = st.HalfPoints, Uc = st.Uc, Bold = st.Bold, Italic = st.Italic, Skip = st.Skip, FontTable = st.FontTable }; }
                else if (c == '}') { if (stack.Count > 0) st = stack.Pop(); }
                else if (c == '\r' || c == '\n') { }
                else if (c != '\\') Text(c.ToString());
                else if (i + 1 < s.Length && "\\{}".IndexOf(s[i + 1]) >= 0) Text(s[++i].ToString());
                else if (i + 1 < s.Length && s[i + 1] == '\'') { Text(Encoding.GetEncoding(1252).GetString(new[] { Convert.ToByte(s.Substring(i + 2, 2), 16) })); i += 3; }
                else if (i + 1 < s.Length && !char.IsLetter(s[i + 1]))
                {
                    char sym = s[++i];
                    if (sym == '*') st.Skip = true;
                    else if (sym == '~') Text("\u00A0");
                    else if (sym == '_') Text("-");
                }
                else
                {
                    int j = i + 1; while (j < s.Length && char.IsLetter(s[j])) j++;
                    string word = s.Substring(i + 1, j - i - 1);
                    int k = j; if (k < s.Length && s[k] == '-') k++; while (k < s.Length && char.IsDigit(s[k])) k++;
                    int? arg = k > j && s.Substring(j, k - j) != "-" ? int.Parse(s.Substring(j, k - j)) : (int?)null;
                    i = k < s.Length && s[k] == ' ' ? k : k - 1;
                    if (Skipped.Contains(word)) { st.Skip = true; continue; }
                    if (st.Skip) continue;
                    switch (word)
                    {
                        case "fonttbl": st.FontTable = true; break;
                        case "deff": deff = arg ?? 0; st.Font = deff; break;
                        case "f": if (st.FontTable) { fontNum = arg ?? 0; fontName.Clear(); } else st.Font = arg ?? deff; break;
                        case "fs": st.HalfPoints = arg ?? 24; break;
                        case "b": st.Bold = arg != 0; break;
                        case "i": st.Italic = arg != 0; break;
                        case "plain": st.Font = deff; st.HalfPoints = 24; st.Bold = st.Italic = false; break;
                        case "uc": st.Uc = arg ?? 1; break;
                        case "u": Text(((char)((arg ?? 0) + (arg < 0 ? 65536 : 0))).ToString()); skipChars = st.Uc; break;
                        case "tab": Text("\t"); break;
                        case "line": Text("\n"); break;
                        case "par": if (inTable) cell.Append('\n'); else { EndPara(); table = null; } break;
                        case "page": EndPara(); paras.Add(new Para { PageBreak = true }); table = null; break;
                        case "pard": inTable = false; break;
                        case "intbl": inTable = true; break;
                        case "cell": row.Add(cell.ToString().TrimEnd('\n')); cell.Clear(); break;
                        case "row":
                            if (table == null) { EndPara(); table = new Table(); paras.Add(new Para { Table = table }); }
                            table.Rows.Add(row); row = new List<string>(); break;
                    }
                }
            }
            EndPara();
            return paras;
        }

        /// <summary>The document as RTF: the page header (right-aligned when so set, with PAGE and NUMPAGES
        /// fields), the paragraphs with their fonts, page breaks, and tables as rows of plain cells.</summary>
        public static string Write(Document d)
        {
            var fonts = d.Paras.Concat(new[] { d.Header }).SelectMany(p => p.Runs).Select(r => r.Font).Distinct().ToList();
            if (fonts.Count == 0) fonts.Add("Times New Roman");
            var sb = new StringBuilder("{\\rtf1\\ansi\\deff0{\\fonttbl" + string.Concat(fonts.Select((f, n) => "{\\f" + n + " " + f + ";}")) + "}\n");
            string Runs(Para p) => string.Concat(p.Runs.Select(r => "{\\f" + fonts.IndexOf(r.Font) + "\\fs" + r.HalfPoints + (r.Bold ? "\\b" : "") + (r.Italic ? "\\i" : "") + " " + Escape(r.Text) + "}"));
            if (d.Header.Runs.Count > 0) sb.Append("{\\header\\pard" + (d.Header.Right ? "\\qr " : " ") + Runs(d.Header) + "\\par}\n");
            for (int n = 0; n < d.Paras.Count; n++)
            {
                var p = d.Paras[n];
                if (p.PageBreak) sb.Append("\\page\n");
                else if (p.Table != null)
                    foreach (var row in p.Table.Rows)
                    {
                        int w = p.Table.FitWindow ? 9638 / Math.Max(1, row.Count) : 1800; // fitted: the A4 text width shared out
                        sb.Append("\\trowd\\trpaddl" + (int)(p.Table.LeftPad * 20) + "\\trpaddr" + (int)(p.Table.RightPad * 20) + "\\trpaddfl3\\trpaddfr3" + (p.Table.AutoHeight ? "\\trrh0" : ""))
                          .Append(string.Concat(row.Select((_, k) => "\\cellx" + w * (k + 1))))
                          .Append("\\pard\\intbl ").Append(string.Concat(row.Select(c => Escape(c) + "\\cell "))).Append("\\row\n");
                    }
                else sb.Append("\\pard" + (p.Right ? "\\qr " : " ") + Runs(p) + (n < d.Paras.Count - 1 ? "\\par\n" : "\n"));
            }
            return sb.Append("}\n").ToString();
        }

        /// <summary>The document as plain text: a line a paragraph, table cells split by tabs, a form feed a
        /// page break; the page header is left out.</summary>
        public static string PlainText(Document d) => string.Join(Environment.NewLine, d.Paras.Select(p =>
            p.PageBreak ? "\f" : p.Table != null ? string.Join(Environment.NewLine, p.Table.Rows.Select(r => string.Join("\t", r)))
            : string.Concat(p.Runs.Select(r => r.Text))));

        static string Escape(string s) => string.Concat(s.Select(c => c == '\\' || c == '{' || c == '}' ? "\\" + c : c == '\t' ? "\\tab " : c == '\n' ? "\\line "
            : c == '\u0001' ? "{\\field{\\*\\fldinst PAGE}{\\fldrslt 1}}" : c == '\u0002' ? "{\\field{\\*\\fldinst NUMPAGES}{\\fldrslt 1}}"
            : c > 127 ? "\\u" + (short)c + "?" : c.ToString()));
    }
}
