// Stand-in for System.Web.Http.OData (the OData v3 query options of ASP.NET Web API), which is not
// served: only the types and members the code uses. The options are read from the request's query
// string ($filter, $orderby, $skip, $top) and ApplyTo applies them to a queryable as the package does;
// $filter knows the v3 comparison and logical operators and the string functions the code's queries use.
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Net.Http;

namespace System.Web.Http.OData
{
    /// <summary>The element type the query options of a request apply to.</summary>
    public class ODataQueryContext
    {
        /// <summary>
        /// Takes only the element type, unlike the package, whose context is built from an EDM
        /// model together with the type; this stub has no model.
        /// </summary>
        public ODataQueryContext(Type elementClrType)
        {
            ElementClrType = elementClrType ?? throw new ArgumentNullException(nameof(elementClrType));
        }

        public Type ElementClrType { get; }
    }
}

namespace System.Web.Http.OData.Query
{
    /// <summary>One query option as it stands in the request.</summary>
    public abstract class QueryOptionBase
    {
        protected QueryOptionBase(string rawValue, ODataQueryContext context)
        {
            RawValue = rawValue;
            Context = context;
        }

        public string RawValue { get; }
        public ODataQueryContext Context { get; }
    }

    public class FilterQueryOption : QueryOptionBase
    {
        public FilterQueryOption(string rawValue, ODataQueryContext context) : base(rawValue, context) { }

        public IQueryable ApplyTo(IQueryable query)
        {
            var parameter = Expression.Parameter(query.ElementType, "it");
            var body = new FilterParser(RawValue, parameter).Parse();
            return Call(query, "Where", new[] { query.ElementType }, Expression.Lambda(body, parameter));
        }

        internal static IQueryable Call(IQueryable query, string method, Type[] typeArguments, LambdaExpression lambda)
        {
            var call = Expression.Call(typeof(Queryable), method, typeArguments, query.Expression, Expression.Quote(lambda));
            return query.Provider.CreateQuery(call);
        }
    }

    public class OrderByQueryOption : QueryOptionBase
    {
        public OrderByQueryOption(string rawValue, ODataQueryContext context) : base(rawValue, context) { }

        public IQueryable ApplyTo(IQueryable query)
        {
            var first = true;
            foreach (var clause in RawValue.Split(',').Select(c => c.Trim()).Where(c => c.Length > 0))
            {
                var parts = clause.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                var descending = parts.Length > 1 && parts[1].Equals("desc", StringComparison.OrdinalIgnoreCase);
                var parameter = Expression.Parameter(query.ElementType, "it");
                var key = FilterParser.Member(parameter, parts[0]);
                var method = (first ? "OrderBy" : "ThenBy") + (descending ? "Descending" : "");
                query = FilterQueryOption.Call(query, method, new[] { query.ElementType, key.Type }, Expression.Lambda(key, parameter));
                first = false;
            }
            return query;
        }
    }

    public class SkipQueryOption : QueryOptionBase
    {
        public SkipQueryOption(string rawValue, ODataQueryContext context) : base(rawValue, context)
        {
            Value = int.Parse(rawValue);
        }

        public int Value { get; }

        public IQueryable ApplyTo(IQueryable query) => Take(query, "Skip", Value);

        internal static IQueryable Take(IQueryable query, string method, int count)
        {
            var call = Expression.Call(typeof(Queryable), method, new[] { query.ElementType }, query.Expression, Expression.Constant(count));
            return query.Provider.CreateQuery(call);
        }
    }

    public class TopQueryOption : QueryOptionBase
    {
        public TopQueryOption(string rawValue, ODataQueryContext context) : base(rawValue, context)
        {
            Value = int.Parse(rawValue);
        }

        public int Value { get; }

        public IQueryable ApplyTo(IQueryable query) => SkipQueryOption.Take(query, "Take", Value);
    }

    /// <summary>The query options ($filter, $orderby, $top, ...) of one OData request.</summary>
    public class ODataQueryOptions
    {
        public ODataQueryOptions(ODataQueryContext context, HttpRequestMessage request)
        {
            Context = context ?? throw new ArgumentNullException(nameof(context));
            Request = request ?? throw new ArgumentNullException(nameof(request));
            foreach (var pair in ParseQuery(request.RequestUri))
            {
                switch (pair.Key)
                {
                    case "$filter": Filter = new FilterQueryOption(pair.Value, context); break;
                    case "$orderby": OrderBy = new OrderByQueryOption(pair.Value, context); break;
                    case "$skip": Skip = new SkipQueryOption(pair.Value, context); break;
                    case "$top": Top = new TopQueryOption(pair.Value, context); break;
                }
            }
        }

        public ODataQueryContext Context { get; }
        public HttpRequestMessage Request { get; }
        public FilterQueryOption Filter { get; }
        public OrderByQueryOption OrderBy { get; }
        public SkipQueryOption Skip { get; }
        public TopQueryOption Top { get; }

        /// <summary>Applies $filter, $orderby, $skip and $top, in that order, as the package does.</summary>
        public virtual IQueryable ApplyTo(IQueryable query)
        {
            if (query == null) throw new ArgumentNullException(nameof(query));
            if (Filter != null) query = Filter.ApplyTo(query);
            if (OrderBy != null) query = OrderBy.ApplyTo(query);
            // No stable ordering is added here. When $skip or $top is given without $orderby, the
            // package by default first orders by the entity's key properties, while this stub
            // keeps the source order.
            if (Skip != null) query = Skip.ApplyTo(query);
            if (Top != null) query = Top.ApplyTo(query);
            return query;
        }

        private static IEnumerable<KeyValuePair<string, string>> ParseQuery(Uri uri)
        {
            var query = uri == null ? "" : (uri.IsAbsoluteUri ? uri.Query : (uri.OriginalString.Contains("?") ? uri.OriginalString.Substring(uri.OriginalString.IndexOf('?')) : ""));
            foreach (var part in query.TrimStart('?').Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var i = part.IndexOf('=');
                var key = Uri.UnescapeDataString((i < 0 ? part : part.Substring(0, i)).Replace('+', ' '));
                var value = i < 0 ? "" : Uri.UnescapeDataString(part.Substring(i + 1).Replace('+', ' '));
                yield return new KeyValuePair<string, string>(key, value);
            }
        }
    }

    /// <summary>The query options of a request for entities of type TEntity.</summary>
    public class ODataQueryOptions<TEntity> : ODataQueryOptions
    {
        public ODataQueryOptions(ODataQueryContext context, HttpRequestMessage request) : base(context, request) { }
    }

    /// <summary>Turns an OData v3 $filter into a predicate over the element type.</summary>
    internal class FilterParser
    {
        private readonly List<string> mTokens = new List<string>();
        private readonly ParameterExpression mParameter;
        private int mPosition;

        public FilterParser(string text, ParameterExpression parameter)
        {
            mParameter = parameter;
            var i = 0;
            while (i < text.Length)
            {
                var c = text[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '(' || c == ')' || c == ',') { mTokens.Add(c.ToString()); i++; continue; }
                var start = i;
                if (c == '\'')
                {
                    i++;
                    while (i < text.Length && !(text[i] == '\'' && (i + 1 >= text.Length || text[i + 1] != '\''))) i += text[i] == '\'' ? 2 : 1;
                    i++;
                }
                else
                {
                    while (i < text.Length && !char.IsWhiteSpace(text[i]) && "(),".IndexOf(text[i]) < 0)
                    {
                        if (text[i] == '\'') { i++; while (i < text.Length && text[i] != '\'') i++; }
                        i++;
                    }
                }
                mTokens.Add(text.Substring(start, Math.Min(i, text.Length) - start));
            }
        }

        public Expression Parse()
        {
            var result = ParseOr();
            if (mPosition < mTokens.Count) throw new ODataException("Unexpected '" + mTokens[mPosition] + "' in $filter.");
            return result;
        }

        private string Peek => mPosition < mTokens.Count ? mTokens[mPosition] : null;

        private bool Accept(string token)
        {
            if (Peek == null || !Peek.Equals(token, StringComparison.Ordinal)) return false;
            mPosition++;
            return true;
        }

        private void Expect(string token)
        {
            if (!Accept(token)) throw new ODataException("'" + token + "' expected in $filter.");
        }

        private Expression ParseOr()
        {
            var left = ParseAnd();
            while (Accept("or")) left = Expression.OrElse(left, ParseAnd());
            return left;
        }

        private Expression ParseAnd()
        {
            var left = ParseNot();
            while (Accept("and")) left = Expression.AndAlso(left, ParseNot());
            return left;
        }

        private Expression ParseNot() => Accept("not") ? Expression.Not(ParseNot()) : ParseComparison();

        private Expression ParseComparison()
        {
            var left = ParsePrimary();
            var op = Peek;
            if (op != "eq" && op != "ne" && op != "gt" && op != "ge" && op != "lt" && op != "le") return left;
            mPosition++;
            var right = ParsePrimary();
            Align(ref left, ref right);
            if (left.Type == typeof(string) && op != "eq" && op != "ne")
            {
                left = Expression.Call(typeof(string).GetMethod("Compare", new[] { typeof(string), typeof(string), typeof(StringComparison) }), left, right, Expression.Constant(StringComparison.Ordinal));
                right = Expression.Constant(0);
            }
            switch (op)
            {
                case "eq": return Expression.Equal(left, right);
                case "ne": return Expression.NotEqual(left, right);
                case "gt": return Expression.GreaterThan(left, right);
                case "ge": return Expression.GreaterThanOrEqual(left, right);
                case "lt": return Expression.LessThan(left, right);
                default: return Expression.LessThanOrEqual(left, right);
            }
        }

        private Expression ParsePrimary()
        {
            var token = Peek ?? throw new ODataException("Unexpected end of $filter.");
            mPosition++;
            if (token == "(")
            {
                var inner = ParseOr();
                Expect(")");
                return inner;
            }
            if (token.StartsWith("'")) return Expression.Constant(token.Substring(1, token.Length - 2).Replace("''", "'"));
            if (token == "null") return Expression.Constant(null);
            if (token == "true" || token == "false") return Expression.Constant(token == "true");
            if (token.StartsWith("datetimeoffset'")) return Expression.Constant(DateTimeOffset.Parse(Quoted(token), System.Globalization.CultureInfo.InvariantCulture));
            if (token.StartsWith("datetime'")) return Expression.Constant(DateTime.Parse(Quoted(token), System.Globalization.CultureInfo.InvariantCulture));
            if (token.StartsWith("guid'")) return Expression.Constant(Guid.Parse(Quoted(token)));
            if (char.IsDigit(token[0]) || token[0] == '-') return Number(token);
            if (Peek == "(") return Function(token);
            return Member(mParameter, token);
        }

        private static string Quoted(string token) => token.Substring(token.IndexOf('\'') + 1).TrimEnd('\'');

        private static Expression Number(string token)
        {
            var inv = System.Globalization.CultureInfo.InvariantCulture;
            var last = char.ToUpperInvariant(token[token.Length - 1]);
            var digits = char.IsLetter(last) ? token.Substring(0, token.Length - 1) : token;
            if (last == 'M') return Expression.Constant(decimal.Parse(digits, inv));
            if (last == 'D') return Expression.Constant(double.Parse(digits, inv));
            if (last == 'F') return Expression.Constant(float.Parse(digits, inv));
            if (last == 'L') return Expression.Constant(long.Parse(digits, inv));
            if (digits.Contains(".") || digits.Contains("E") || digits.Contains("e")) return Expression.Constant(decimal.Parse(digits, System.Globalization.NumberStyles.Float, inv));
            return int.TryParse(digits, System.Globalization.NumberStyles.Integer, inv, out var i) ? Expression.Constant(i) : Expression.Constant(long.Parse(digits, inv));
        }

        private Expression Function(string name)
        {
            Expect("(");
            var args = new List<Expression>();
            if (!Accept(")"))
            {
                do args.Add(ParseOr()); while (Accept(","));
                Expect(")");
            }
            Expression Str(int i) => args[i].Type == typeof(string) ? args[i] : Expression.Convert(args[i], typeof(string));
            switch (name)
            {
                case "substringof": return Expression.Call(Str(1), typeof(string).GetMethod("Contains", new[] { typeof(string) }), Str(0));
                case "startswith": return Expression.Call(Str(0), typeof(string).GetMethod("StartsWith", new[] { typeof(string) }), Str(1));
                case "endswith": return Expression.Call(Str(0), typeof(string).GetMethod("EndsWith", new[] { typeof(string) }), Str(1));
                case "tolower": return Expression.Call(Str(0), typeof(string).GetMethod("ToLower", Type.EmptyTypes));
                case "toupper": return Expression.Call(Str(0), typeof(string).GetMethod("ToUpper", Type.EmptyTypes));
                case "trim": return Expression.Call(Str(0), typeof(string).GetMethod("Trim", Type.EmptyTypes));
                case "length": return Expression.Property(Str(0), "Length");
                case "indexof": return Expression.Call(Str(0), typeof(string).GetMethod("IndexOf", new[] { typeof(string) }), Str(1));
                // Only these functions are known here. The package's OData v3 $filter also takes
                // others, such as year, round or cast, which throw ODataException in this stub.
                default: throw new ODataException("Unknown function '" + name + "' in $filter.");
            }
        }

        /// <summary>A property path such as Status or Parent/Description on the element.</summary>
        internal static Expression Member(Expression instance, string path)
        {
            foreach (var name in path.Split('/'))
            {
                // Property names match ignoring case, unlike the package, where OData v3 property
                // names are case-sensitive.
                var property = instance.Type.GetProperty(name, System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.IgnoreCase)
                    ?? throw new ODataException("The type '" + instance.Type.Name + "' has no property '" + name + "'.");
                // A null property partway along a path such as Parent/Description throws
                // NullReferenceException when the query runs in memory. The package by default
                // adds null checks for in-memory queries instead.
                instance = Expression.Property(instance, property);
            }
            return instance;
        }

        /// <summary>Brings both sides of a comparison to one type (nullable where one side is).</summary>
        private static void Align(ref Expression left, ref Expression right)
        {
            if (left.Type == right.Type) return;
            if (IsNull(right)) { right = Expression.Constant(null, MakeNullable(left.Type)); left = Expression.Convert(left, right.Type); return; }
            if (IsNull(left)) { left = Expression.Constant(null, MakeNullable(right.Type)); right = Expression.Convert(right, left.Type); return; }
            var target = Underlying(left.Type);
            if (right is ConstantExpression c && !(left is ConstantExpression))
            {
                right = Expression.Constant(ChangeType(c.Value, target), target);
                if (right.Type != left.Type) right = Expression.Convert(right, left.Type);
                return;
            }
            target = Underlying(right.Type);
            if (left is ConstantExpression lc)
            {
                left = Expression.Constant(ChangeType(lc.Value, target), target);
                if (left.Type != right.Type) left = Expression.Convert(left, right.Type);
                return;
            }
            var common = MakeNullable(Underlying(left.Type));
            left = Expression.Convert(left, common);
            right = Expression.Convert(right, common);
        }

        private static bool IsNull(Expression e) => e is ConstantExpression c && c.Value == null && c.Type == typeof(object);

        private static Type Underlying(Type t) => System.Nullable.GetUnderlyingType(t) ?? t;

        private static Type MakeNullable(Type t) => t.IsValueType && System.Nullable.GetUnderlyingType(t) == null ? typeof(Nullable<>).MakeGenericType(t) : t;

        private static object ChangeType(object value, Type target)
        {
            if (target.IsEnum) return value is string s ? Enum.Parse(target, s, true) : Enum.ToObject(target, value);
            return Convert.ChangeType(value, target, System.Globalization.CultureInfo.InvariantCulture);
        }
    }

    /// <summary>An option of the request that can't be read or applied.</summary>
    internal class ODataException : Exception
    {
        public ODataException(string message) : base(message) { }
    }
}
