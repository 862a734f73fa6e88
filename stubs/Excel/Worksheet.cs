// Stands in for Excel's Sheets, Worksheet and Range objects: a Range is one cell, holding a value
// (Double, Boolean or String) or a formula with the value last calculated from it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

namespace Excel
{
    public class Sheets : IEnumerable
    {
        readonly Workbook workbook;
        readonly List<Worksheet> list = new List<Worksheet>();

        internal Sheets(Workbook workbook)
        {
            this.workbook = workbook;
        }

        public int Count => list.Count;

        /// <summary>
        /// By number from 1 or by name; a missing sheet throws, as through COM.
        /// </summary>
        public Worksheet this[object index] => Find(list, index, w => w.Name);

        internal static T Find<T>(List<T> list, object index, Func<T, string> name) where T : class
        {
            return (index is string s ? list.FirstOrDefault(x => string.Equals(name(x), s, StringComparison.OrdinalIgnoreCase))
                : list.ElementAtOrDefault(Convert.ToInt32(index) - 1)) ?? throw new COMException("Invalid index.", unchecked((int)0x8002000B));
        }

        /// <summary>
        /// A new active sheet, named "SheetN" with the first N not in use.
        /// </summary>
        public Worksheet Add()
        {
            int n = 1;
            while (list.Any(w => string.Equals(w.Name, "Sheet" + n, StringComparison.OrdinalIgnoreCase)))
                n++;
            var sheet = new Worksheet(workbook, "Sheet" + n);
            list.Add(sheet);
            workbook.ActiveSheet = sheet;
            workbook.Application.Dirty = true;
            return sheet;
        }

        public IEnumerator GetEnumerator() => list.GetEnumerator();
    }

    public class Worksheet
    {
        /// <summary>
        /// The cells made so far, in row-major order.
        /// </summary>
        internal readonly SortedDictionary<long, Range> Ranges = new SortedDictionary<long, Range>();
        string name;

        internal Worksheet(Workbook workbook, string name)
        {
            Workbook = workbook;
            this.name = name;
            Cells = new Cells(this);
        }

        internal Workbook Workbook { get; }

        public string Name
        {
            get { return name; }
            set
            {
                name = value;
                Workbook.Application.Dirty = true;
            }
        }

        /// <summary>
        /// -1 is xlSheetVisible: every sheet is shown.
        /// </summary>
        public int Visible => -1;

        public Cells Cells { get; }

        internal static long Key(int row, int column) => (long)row << 20 | (uint)column;

        internal Range Peek(int row, int column) => Ranges.TryGetValue(Key(row, column), out Range r) ? r : null;

        /// <summary>
        /// Enters each comma-separated field of the file (one may be double-quoted) into a cell.
        /// </summary>
        internal void ReadCsv(string path)
        {
            var lines = File.ReadAllLines(path);
            for (int row = 0; row < lines.Length; row++)
            {
                var fields = Regex.Matches(lines[row], "(?<=^|,)(\"(?:[^\"]|\"\")*\"|[^,]*)");
                for (int column = 0; column < fields.Count; column++)
                {
                    var field = fields[column].Value;
                    if (field.StartsWith("\""))
                        field = field.Substring(1, field.Length - 2).Replace("\"\"", "\"");
                    if (field != "")
                        Cells[row + 1, column + 1].Enter(field);
                }
            }
        }
    }

    public class Cells
    {
        readonly Worksheet worksheet;

        internal Cells(Worksheet worksheet)
        {
            this.worksheet = worksheet;
        }

        public Range this[int row, int column]
        {
            get
            {
                var key = Worksheet.Key(row, column);
                if (!worksheet.Ranges.TryGetValue(key, out Range range))
                    worksheet.Ranges[key] = range = new Range(worksheet, row, column);
                return range;
            }
        }

        /// <summary>
        /// Empties every cell of the sheet.
        /// </summary>
        public void Clear()
        {
            foreach (var range in worksheet.Ranges.Values)
                range.Enter("");
        }
    }

    public class Range
    {
        object value;
        string formula;
        int pass;

        internal Range(Worksheet worksheet, int row, int column)
        {
            Worksheet = worksheet;
            Row = row;
            Column = column;
        }

        public Worksheet Worksheet { get; }

        public int Row { get; }

        public int Column { get; }

        public string Address => $"${ColumnName(Column)}${Row}";

        internal bool HasFormula => formula != null;

        /// <summary>
        /// Read during a calculation, a formula cell not yet calculated in it is calculated
        /// first. Text is taken as typed.
        /// </summary>
        public object Value
        {
            get
            {
                var application = Worksheet.Workbook.Application;
                if (formula != null && application.Calculating && pass != application.Pass)
                    Calculate();
                return value;
            }
            set
            {
                if (value is string text)
                    Enter(text);
                else
                {
                    formula = null;
                    this.value = Normalize(value);
                    Worksheet.Workbook.Application.Dirty = true;
                }
            }
        }

        public object Value2
        {
            get { return Value; }
            set { Value = value; }
        }

        public string Formula
        {
            get { return formula ?? Display(value); }
            set { Enter(value ?? ""); }
        }

        public string Text => Display(Value);

        /// <summary>
        /// Takes text as typed: "=..." a formula, a number a Double, TRUE or FALSE a Boolean,
        /// anything else the text itself; "" empties the cell.
        /// </summary>
        internal void Enter(string text)
        {
            formula = text.StartsWith("=") ? text : null;
            value = formula != null || text == "" ? null
                : double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out double number) ? number
                : bool.TryParse(text, out bool truth) ? truth : (object)text;
            Worksheet.Workbook.Application.Dirty = true;
        }

        internal void Calculate()
        {
            var application = Worksheet.Workbook.Application;
            var caller = application.Caller;
            pass = application.Pass;
            application.Caller = this;
            try
            {
                value = Normalize(Evaluator.Evaluate(this, formula));
            }
            catch (Exception e)
            {
                value = e is FormulaException ? e.Message : "#VALUE!";
            }
            finally
            {
                application.Caller = caller;
            }
        }

        internal static object Deref(object v) => v is Range r ? r.Value : v;

        /// <summary>
        /// A cell holds Empty (null), Double, Boolean or String: other numbers become Double.
        /// </summary>
        static object Normalize(object v)
        {
            v = Deref(v);
            return v == null || v is string || v is bool || v is double ? v : ((IConvertible)v).ToDouble(CultureInfo.InvariantCulture);
        }

        internal static string Display(object v) => v is bool b ? (b ? "TRUE" : "FALSE") : Convert.ToString(v);

        internal static string ColumnName(int column) => column < 1 ? "" : ColumnName((column - 1) / 26) + (char)('A' + (column - 1) % 26);
    }
}
