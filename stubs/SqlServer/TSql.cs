// Stand-in for Microsoft SQL Server (see Server.cs): gives the T-SQL that LegalDocumentSign sends
// its SQL Server meaning on PostgreSQL, and no more.
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    /// <summary>An error that SQL Server itself raises, with its number.</summary>
    public class SqlServerError : System.Exception
    {
        public readonly int Number;
        public SqlServerError(int number, string message) : base(message) => Number = number;
    }

    public static class TSql
    {
        private const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Singleline;

        // DECLARE @ids table(id T) INSERT INTO t (...) OUTPUT INSERTED.key INTO @ids VALUES (...) SELECT TOP 1 @out=id FROM @ids;
        private static readonly Regex InsertOutput = new Regex(
            @"DECLARE\s+@(\w+)\s+table\s*\(\s*(\w+)\s+(\w+)\s*(?:\(\s*(\d+)\s*\))?\s*\)\s*INSERT\s+INTO\s+(.+?)\s+OUTPUT\s+INSERTED\.(\w+)\s+INTO\s+@\1\s+(VALUES\s*\(.*\))\s*SELECT\s+TOP\s+1\s+@(\w+)\s*=\s*\2\s+FROM\s+@\1\s*;?", I);

        private static readonly (Regex, string)[] Rewrites =
        {
            (new Regex(@"\[([^\]]+)\]", I), "$1"),
            (new Regex(@"\bISNULL\s*\(", I), "COALESCE("),
            (new Regex(@"\bGETDATE\s*\(\s*\)", I), "LOCALTIMESTAMP"),
            (new Regex(@"\bNEWID\s*\(\s*\)", I), "gen_random_uuid()"),
            (new Regex(@"\bCROSS\s+APPLY\b", I), "CROSS JOIN LATERAL"),
            (new Regex(@"\buniqueidentifier\b", I), "uuid"),
            (new Regex(@"\bdatetime\b", I), "timestamp(3)"),
            (new Regex(@"\bbit\b", I), "smallint"),
            (new Regex(@"\bsysobjects\b", I), "(SELECT table_name::varchar AS name, 'U'::varchar AS xtype FROM information_schema.tables WHERE table_schema = current_schema() AND table_type = 'BASE TABLE') sysobjects"),
        };

        private static readonly Regex Top = new Regex(@"\bSELECT\s+(DISTINCT\s+)?TOP\s*\(?\s*(\d+)\s*\)?\s+", I);
        private static readonly Regex SetEnd = new Regex(@"\G\s*(UNION|EXCEPT|INTERSECT)\b", I);

        /// <summary>The PostgreSQL form of a T-SQL batch; output names the variable its insert sets, if any,
        /// and keyType the type and length its table variable declares for the key.</summary>
        public static string Translate(string sql, out string output, out (string, int) keyType)
        {
            var literals = new List<string>();
            // String literals stand aside while the text around them is rewritten.
            var text = Regex.Replace(sql, @"N?'(?:[^']|'')*'", m =>
            {
                literals.Add(m.Value.StartsWith("N", System.StringComparison.OrdinalIgnoreCase) ? m.Value.Substring(1) : m.Value);
                return "\u0001" + (literals.Count - 1) + "\u0001";
            });

            output = null;
            keyType = (null, 0);
            var insert = InsertOutput.Match(text);
            if (insert.Success)
            {
                output = insert.Groups[8].Value;
                keyType = (insert.Groups[3].Value, insert.Groups[4].Success ? int.Parse(insert.Groups[4].Value) : 1);
                text = text.Substring(0, insert.Index) + "INSERT INTO " + insert.Groups[5].Value + " " + insert.Groups[7].Value
                       + " RETURNING " + insert.Groups[6].Value + text.Substring(insert.Index + insert.Length);
            }
            foreach (var (pattern, replacement) in Rewrites) text = pattern.Replace(text, replacement);
            text = LimitTops(text);
            return Regex.Replace(text, "\u0001(\\d+)\u0001", m => literals[int.Parse(m.Groups[1].Value)]);
        }

        /// <summary>The key as the table variable holds it: char and varchar (one character when no length is
        /// declared) take its text if it fits, else SQL Server's error 8170; other types take it as it is.</summary>
        public static object Declared(object key, (string, int) keyType)
        {
            var (type, length) = keyType;
            if (!Regex.IsMatch(type, "^n?(var)?char$", I) || key is System.DBNull) return key;
            var text = System.Convert.ToString(key, System.Globalization.CultureInfo.InvariantCulture);
            if (text.Length <= length) return text;
            throw new SqlServerError(8170, "Insufficient result space to convert " + (key is System.Guid ? "uniqueidentifier" : key.GetType().Name.ToLowerInvariant()) + " value to char.");
        }

        /// <summary>SELECT TOP n ... becomes SELECT ... LIMIT n, in parentheses when a UNION follows.</summary>
        private static string LimitTops(string text)
        {
            for (var top = Top.Match(text); top.Success; top = Top.Match(text))
            {
                int depth = 0, end = top.Index + top.Length;
                bool union = false;
                for (; end < text.Length; end++)
                {
                    var c = text[end];
                    if (c == '(') depth++;
                    else if (c == ')' && --depth < 0) break;
                    else if (c == ';' && depth == 0) break;
                    else if (depth == 0 && (end == 0 || !char.IsLetterOrDigit(text[end - 1])) && SetEnd.IsMatch(text, end)) { union = true; break; }
                }
                var select = "SELECT " + top.Groups[1].Value + text.Substring(top.Index + top.Length, end - top.Index - top.Length).TrimEnd()
                             + " LIMIT " + top.Groups[2].Value + " ";
                if (union) select = "(" + select + ") ";
                text = text.Substring(0, top.Index) + select + text.Substring(end);
            }
            return text;
        }
    }
}
