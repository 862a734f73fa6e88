// Stands in for Excel's formula calculation: + - * / with parentheses and unary minus on
// numbers, text in double quotes, TRUE and FALSE, A1-style cell references ($ allowed) and calls
// of a loaded add-in's worksheet functions, whose arguments may be omitted.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text.RegularExpressions;

namespace Excel
{
    /// <summary>
    /// An error value such as "#NAME?", which becomes the cell's value.
    /// </summary>
    class FormulaException : Exception
    {
        public FormulaException(string error) : base(error)
        {
        }
    }

    class Evaluator
    {
        /// <summary>
        /// An argument left out, as the 3rd in =F(1,,3).
        /// </summary>
        internal static readonly object Omitted = new object();

        static readonly Regex token = new Regex(@"\G\s*(?<t>(?<number>(\d+\.?\d*|\.\d+)(e[+-]?\d+)?)|(?<text>""([^""]|"""")*"")|(?<name>[a-z_$][\w.$]*)|\S)", RegexOptions.IgnoreCase);
        static readonly Regex reference = new Regex(@"^\$?([a-z]{1,3})\$?(\d+)$", RegexOptions.IgnoreCase);
        readonly Worksheet worksheet;
        readonly List<Match> tokens = new List<Match>();
        int i;

        Evaluator(Worksheet worksheet, string formula)
        {
            this.worksheet = worksheet;
            for (var m = token.Match(formula, 1); m.Success; m = m.NextMatch())
                tokens.Add(m);
        }

        /// <summary>
        /// The formula's value: a Range for a bare cell reference.
        /// </summary>
        internal static object Evaluate(Range cell, string formula)
        {
            var evaluator = new Evaluator(cell.Worksheet, formula);
            var value = evaluator.Sum();
            // Excel refuses to take a formula that does not parse; here it is taken and shows
            // #NAME?, also for a space between references, which Excel reads as their
            // intersection.
            if (evaluator.i < evaluator.tokens.Count)
                throw new FormulaException("#NAME?");
            return value;
        }

        string Peek => i < tokens.Count ? tokens[i].Groups["t"].Value : "";

        bool Take(string symbol)
        {
            if (Peek != symbol)
                return false;
            i++;
            return true;
        }

        object Sum()
        {
            var left = Product();
            while (true)
            {
                if (Take("+"))
                    left = Number(left) + Number(Product());
                else if (Take("-"))
                    left = Number(left) - Number(Product());
                else
                    return left;
            }
        }

        object Product()
        {
            var left = Unary();
            while (true)
            {
                if (Take("*"))
                    left = Number(left) * Number(Unary());
                else if (Take("/"))
                {
                    var divisor = Number(Unary());
                    left = divisor == 0 ? throw new FormulaException("#DIV/0!") : Number(left) / divisor;
                }
                else
                    return left;
            }
        }

        object Unary()
        {
            if (Take("-"))
                return -Number(Unary());
            return Take("+") ? Unary() : Primary();
        }

        object Primary()
        {
            if (i >= tokens.Count)
                throw new FormulaException("#NAME?");
            var m = tokens[i++];
            var t = m.Groups["t"].Value;
            if (m.Groups["number"].Success)
                return double.Parse(t, CultureInfo.InvariantCulture);
            if (m.Groups["text"].Success)
                return t.Substring(1, t.Length - 2).Replace("\"\"", "\"");
            if (t == "(")
            {
                var value = Sum();
                return Take(")") ? value : throw new FormulaException("#NAME?");
            }
            if (m.Groups["name"].Success)
            {
                if (Take("("))
                    return Call(t);
                if (bool.TryParse(t, out bool truth))
                    return truth;
                var r = reference.Match(t);
                // Here any one to three letters and any digits make a reference, so A0 or ZZZ1 is
                // a cell, where Excel reads these as names.
                if (r.Success)
                    return worksheet.Cells[int.Parse(r.Groups[2].Value), Column(r.Groups[1].Value)];
            }
            throw new FormulaException("#NAME?");
        }

        object Call(string name)
        {
            var args = new List<object>();
            if (!Take(")"))
            {
                do
                    args.Add(Peek == "," || Peek == ")" ? Omitted : Sum());
                while (Take(","));
                if (!Take(")"))
                    throw new FormulaException("#NAME?");
            }
            return worksheet.Workbook.Application.Call(name, args);
        }

        static int Column(string letters)
        {
            int column = 0;
            foreach (var c in letters.ToUpperInvariant())
                column = column * 26 + c - 'A' + 1;
            return column;
        }

        /// <summary>
        /// A value as a number: empty is 0, TRUE 1, text its number, else #VALUE!.
        /// </summary>
        static double Number(object v)
        {
            // An error in a referenced cell is held as text, so it becomes #VALUE! here, where
            // Excel passes on the same error.
            v = Range.Deref(v);
            if (v == null)
                return 0;
            if (v is double d)
                return d;
            if (v is bool b)
                return b ? 1 : 0;
            if (v is string s && double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, out d))
                return d;
            throw new FormulaException("#VALUE!");
        }
    }
}
