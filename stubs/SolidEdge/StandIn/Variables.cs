// Stand-in for Solid Edge's variable table (Framework Variables, VariableList, variable; FrameworkSupport
// Dimension): the variables kept in the document's DocumentFile. A formula's leading number is its value.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    public class VariablesObject : Variables
    {
        private readonly Document doc;
        internal VariablesObject(Document doc) { this.doc = doc; }

        public int Count { get { return doc.Data.Variables.Count; } }

        public object Item(object Index)
        {
            VariableData v = Index is string ? Find((string)Index) : doc.Data.Variables.ElementAtOrDefault(Convert.ToInt32(Index) - 1);
            if (v == null) throw new COMException("No variable " + Index);
            return Wrap(v);
        }

        public object Add(string Name, string Formula)
        {
            var v = new VariableData { Name = Name };
            doc.Data.Variables.Add(v);
            SetFormula(v, Formula);
            return Wrap(v);
        }

        public void Edit(string Name, string Formula)
        {
            VariableData v = Find(Name);
            if (v == null) throw new COMException("No variable " + Name);
            SetFormula(v, Formula);
        }

        /// <summary>The variables whose names match the pattern (* and ? wildcards).</summary>
        public object Query(string pFindCriterium)
        {
            return new VariableListObject(doc.Data.Variables.Where(v => LikeOperator.LikeString(v.Name, pFindCriterium, CompareMethod.Text)).Select(Wrap).ToList());
        }

        public object Translate(string Name)
        {
            VariableData v = Find(Name);
            if (v == null) throw new COMException("No variable " + Name);
            return Wrap(v);
        }

        private VariableData Find(string name) { return doc.Data.Variables.FirstOrDefault(v => string.Equals(v.Name, name, StringComparison.OrdinalIgnoreCase)); }

        private object Wrap(VariableData v) { return v.IsDimension ? (object)new SolidEdge.FrameworkSupport.Interop.Dimension(doc, v) : new VariableObject(doc, v); }

        internal static void SetFormula(VariableData v, string formula)
        {
            v.Formula = formula ?? "";
            // For "12.5 mm" the scan stops at the space, so Value becomes 12.5. For "Length/2"
            // nothing is taken, the parse fails and Value keeps its old number. Solid Edge
            // evaluates the whole formula.
            string number = new string(v.Formula.TrimStart().TakeWhile(c => char.IsDigit(c) || c == '.' || c == '-' || c == '+' || c == 'e' || c == 'E').ToArray());
            double d;
            if (double.TryParse(number, NumberStyles.Float, CultureInfo.InvariantCulture, out d)) v.Value = d;
        }
    }

    public class VariableListObject : VariableList
    {
        private readonly List<object> items;
        internal VariableListObject(List<object> items) { this.items = items; }
        public int Count { get { return items.Count; } }
        public object Item(object Index) { return items[Convert.ToInt32(Index) - 1]; }
    }

    public class VariableObject : variable
    {
        internal readonly Document Doc;
        internal readonly VariableData V;
        internal VariableObject(Document doc, VariableData v) { Doc = doc; V = v; }

        public string Name { get { return V.Name; } set { V.Name = value; } }
        public string DisplayName { get { return V.Name; } }
        public string Formula { get { return V.Formula; } set { VariablesObject.SetFormula(V, value); } }
        public double Value { get { return V.Value; } set { V.Value = value; V.Formula = ""; } }
        public string ExposeName { get { return V.ExposeName; } set { V.ExposeName = value; } }
        public int UnitsType { get { return V.UnitsType; } }
        public object AttributeSets { get { return new AttributeSetsObject(Doc, "variable:" + V.Name); } }
        /// <summary>
        /// This stub gives only the bare number, such as "0.025", in invariant culture with no unit
        /// text. Solid Edge returns the value formatted with its units.
        /// </summary>
        public void GetValue(out string ValueWithUnits) { ValueWithUnits = V.Value.ToString(CultureInfo.InvariantCulture); }
    }
}
