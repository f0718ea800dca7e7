// Stand-in for NeqSim's component database: small tables shipped as CSV resources (data/*.csv,
// values from the public references named in each file). getResultSet answers the query form
// 023 sends, "SELECT * FROM table [WHERE column=value]".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using neqsim.thermo.atomElement;
using neqsim.thermo.component;

namespace neqsim.util.database
{
    public class NeqSimDataBase
    {
        private static readonly Dictionary<string, List<Row>> tables = new Dictionary<string, List<Row>>();

        public java.sql.ResultSet getResultSet(string sqlQuery)
        {
            // Only SELECT * from one table with at most one column=value test is accepted, and any
            // other query throws ArgumentException, whereas NeqSim's class passes the text to an
            // SQL database through JDBC. For example, "SELECT * FROM comp WHERE name='methane'"
            // gives table comp, column name and value methane, and rows match ignoring case.
            Match m = Regex.Match(sqlQuery, @"^\s*SELECT\s+\*\s+FROM\s+(\w+)(?:\s+WHERE\s+(\w+)\s*=\s*'?([^']*?)'?)?\s*$", RegexOptions.IgnoreCase);
            if (!m.Success)
            {
                throw new ArgumentException("query not supported by the database stand-in: " + sqlQuery);
            }
            IEnumerable<Row> rows = table(m.Groups[1].Value);
            if (m.Groups[2].Success)
            {
                rows = rows.Where(r => string.Equals(r[m.Groups[2].Value], m.Groups[3].Value, StringComparison.OrdinalIgnoreCase));
            }
            return new ResultSet(rows.ToList());
        }

        /// <summary>
        /// The returned connection opens nothing and its close does nothing, unlike NeqSim's, which
        /// returns a JDBC connection to its database.
        /// </summary>
        public java.sql.Connection getConnection() => new Connection();

        /// <summary>A table row; columns by case-insensitive name.</summary>
        public sealed class Row : Dictionary<string, string>
        {
            public Row() : base(StringComparer.OrdinalIgnoreCase)
            {
            }

            public new string this[string column] => TryGetValue(column, out string v) ? v : throw new ArgumentException("no column " + column);

            public double number(string column)
            {
                string v = this[column];
                return v.Length == 0 ? 0.0 : double.Parse(v, CultureInfo.InvariantCulture);
            }
        }

        internal static List<Row> table(string name)
        {
            lock (tables)
            {
                if (!tables.TryGetValue(name.ToLowerInvariant(), out List<Row> rows))
                {
                    Stream stream = typeof(NeqSimDataBase).Assembly.GetManifestResourceStream("neqsim.data." + name.ToLowerInvariant() + ".csv")
                        ?? throw new ArgumentException("no table " + name + " in the database");
                    rows = new List<Row>();
                    using (var reader = new StreamReader(stream))
                    {
                        string[] header = null;
                        string line;
                        while ((line = reader.ReadLine()) != null)
                        {
                            if (line.Length == 0 || line.StartsWith("#"))
                            {
                                continue;
                            }
                            string[] cells = line.Split(',').Select(c => c.Trim()).ToArray();
                            if (header == null)
                            {
                                header = cells;
                                continue;
                            }
                            var row = new Row();
                            for (int i = 0; i < header.Length; i++)
                            {
                                // Missing trailing cells become empty strings, where a JDBC
                                // getString on an SQL NULL gives null.
                                row.Add(header[i], i < cells.Length ? cells[i] : "");
                            }
                            rows.Add(row);
                        }
                    }
                    tables.Add(name.ToLowerInvariant(), rows);
                }
                return rows;
            }
        }

        /// <summary>The component's row of table comp (name compared without case).</summary>
        internal static Row component(string name)
        {
            return table("comp").FirstOrDefault(r => string.Equals(r["name"], name, StringComparison.OrdinalIgnoreCase))
                ?? throw new ArgumentException("component " + name + " is not in the database");
        }

        /// <summary>A binary parameter of table inter, i in j: column model + "12" on row (i, j), model + "21" on row (j, i); 0 where the pair is absent.</summary>
        internal static double binary(string i, string j, string model)
        {
            foreach (Row r in table("inter"))
            {
                bool ij = string.Equals(r["comp1"], i, StringComparison.OrdinalIgnoreCase) && string.Equals(r["comp2"], j, StringComparison.OrdinalIgnoreCase);
                bool ji = string.Equals(r["comp1"], j, StringComparison.OrdinalIgnoreCase) && string.Equals(r["comp2"], i, StringComparison.OrdinalIgnoreCase);
                if (ij || ji)
                {
                    return r.ContainsKey(model) ? r.number(model) : r.number(model + (ij ? "12" : "21"));
                }
            }
            return 0.0;
        }

        internal static UnifacGroup unifacGroup(int subgroup, double n)
        {
            Row g = table("unifacgroups").FirstOrDefault(r => (int)r.number("subgroup") == subgroup)
                ?? throw new ArgumentException("UNIFAC subgroup " + subgroup + " is not in the database");
            return new UnifacGroup(subgroup, (int)g.number("maingroup"), g.number("r"), g.number("q"), n);
        }

        internal static List<UnifacGroup> unifacGroups(string component)
        {
            List<UnifacGroup> groups = table("unifaccomp")
                .Where(r => string.Equals(r["name"], component, StringComparison.OrdinalIgnoreCase))
                .Select(r => unifacGroup((int)r.number("subgroup"), r.number("count")))
                .OrderBy(g => g.getSubGroup()).ToList();
            if (groups.Count == 0)
            {
                throw new ArgumentException("no UNIFAC groups for " + component + " in the database");
            }
            return groups;
        }

        /// <summary>Group interaction matrix over the component's group list: row MainGroup=m, column "n" + main group of n.</summary>
        internal static double[][] unifacMatrix(string name, ComponentGEUnifac component)
        {
            int groups = component.getNumberOfUNIFACgroups();
            double[][] m = new double[groups][];
            for (int i = 0; i < groups; i++)
            {
                m[i] = new double[groups];
                Row row = table(name).First(r => (int)r.number("MainGroup") == component.getUnifacGroup(i).getMainGroup());
                for (int j = 0; j < groups; j++)
                {
                    m[i][j] = row.number("n" + component.getUnifacGroup(j).getMainGroup());
                }
            }
            return m;
        }

        /// <summary>Langmuir constants A (K/atm), B (K) of table hydrate; null where the guest does not enter the cavity.</summary>
        internal static double[] langmuir(string component, int structure, int cavity)
        {
            Row r = table("hydrate").FirstOrDefault(h => string.Equals(h["name"], component, StringComparison.OrdinalIgnoreCase)
                && (int)h.number("structure") == structure && (int)h.number("cavity") == cavity);
            return r == null ? null : new[] { r.number("a"), r.number("b") };
        }

        private sealed class ResultSet : java.sql.ResultSet
        {
            private readonly List<Row> rows;
            private int cursor = -1;

            public ResultSet(List<Row> rows)
            {
                this.rows = rows;
            }

            public bool next() => ++cursor < rows.Count;
            /// <summary>
            /// An unknown column throws ArgumentException here, where a JDBC ResultSet throws
            /// SQLException; getClob gives the cell's string rather than a Clob.
            /// </summary>
            public string getString(string columnLabel) => rows[cursor][columnLabel];
            public object getClob(string columnLabel) => rows[cursor][columnLabel];
            public void close()
            {
            }
        }

        private sealed class Connection : java.sql.Connection
        {
            public void close()
            {
            }
        }
    }
}
