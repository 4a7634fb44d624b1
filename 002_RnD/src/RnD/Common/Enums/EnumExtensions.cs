/*
 * Wraps most lambda-taking System.Linq.Queryable operators so that every lambda passes through a
 * shared expression visitor before the standard operator receives it, and adds two enum helpers.
 * Each wrapper calls ReWriteGeneric for one-parameter lambdas or ReWriteGeneric2 for two-parameter
 * lambdas. Both run the single static memberVisitor and cast the result back to the original
 * lambda type. Arguments that are not lambdas, such as comparers, seeds and inner sequences, are
 * forwarded untouched. GetDescription maps an enum value to its DescriptionAttribute text, and
 * ConvertEnumToString runs an entity predicate through the separate nodeVisitor.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;


namespace RnD.Common.Enums
{
    /// <summary>
    /// Each public query method mirrors a System.Linq.Queryable signature, so it changes behaviour
    /// only where the compiler binds a call to this class instead of to Queryable, including a call
    /// written in query syntax. Operators that take no lambda have no wrapper here.
    /// </summary>
    public static class EnumExtensions
    {
        /// <summary>
        /// One visitor instance is created when the class is initialised and is reused by every
        /// wrapper on every thread; all rewriting of query lambdas goes through it.
        /// </summary>
        private readonly static EnumRewriterMemberVisitor memberVisitor = new EnumRewriterMemberVisitor();
        /// <summary>
        /// Used only by ConvertEnumToString; the query wrappers never touch it, so its rewrite does
        /// not apply to them.
        /// </summary>
        private readonly static EnumRewriterNodeVisitor nodeVisitor = new EnumRewriterNodeVisitor();

        #region Linq Extensions

        /// <summary>
        /// Public, so callers can also rewrite a lambda themselves before using it elsewhere. The
        /// `as` cast yields null when the visitor returns anything other than a lambda of the exact
        /// same delegate type, and that null is then handed on to the Queryable operator, which
        /// rejects null lambdas with ArgumentNullException.
        /// </summary>
        public static Expression<Func<TSource, TResult>> ReWriteGeneric<TSource, TResult>(this Expression<Func<TSource, TResult>> aPredicate)
        {
            return memberVisitor.Visit(aPredicate) as Expression<Func<TSource, TResult>>;
        }

        /// <summary>
        /// Two-parameter counterpart of ReWriteGeneric, used for indexed lambdas, accumulators and
        /// result selectors. Type inference fills TCollection with the second parameter's type,
        /// e.g. int for an index or IEnumerable&lt;TSource&gt; for a GroupBy result selector. It
        /// has the same null-on-mismatch cast.
        /// </summary>
        private static Expression<Func<TSource, TCollection, TResult>> ReWriteGeneric2<TSource, TCollection, TResult>(this Expression<Func<TSource, TCollection, TResult>> aPredicate)
        {
            return memberVisitor.Visit(aPredicate) as Expression<Func<TSource, TCollection, TResult>>;
        }

        /// <summary>
        /// Scalar operators like this one execute the query immediately, so the rewrite and the
        /// provider's execution happen within one call.
        /// </summary>
        public static bool Any<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, bool>> aPredicate)
        {
            return System.Linq.Queryable.Any(aSource, aPredicate.ReWriteGeneric());
        }

        /// <summary>
        /// Both parameters and the result share TSource, so ReWriteGeneric2 is inferred with all
        /// three type arguments equal to TSource.
        /// </summary>
        public static TSource Aggregate<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, TSource, TSource>> aFunc)
        {            
            return System.Linq.Queryable.Aggregate(aSource, aFunc.ReWriteGeneric2());
        }

        /// <summary>
        /// The seed is passed as a plain value; only the accumulator lambda is rewritten.
        /// </summary>
        public static TAccumulate Aggregate<TSource, TAccumulate>(this IQueryable<TSource> aSource, TAccumulate aSeed, Expression<Func<TAccumulate, TSource, TAccumulate>> aFunc)
        {            
            return System.Linq.Queryable.Aggregate(aSource, aSeed, aFunc.ReWriteGeneric2());
        }

        /// <summary>
        /// Two separate rewrites: the accumulator goes through ReWriteGeneric2 and the final
        /// selector through ReWriteGeneric. Each is visited on its own, so the visitor never sees
        /// them as one tree.
        /// </summary>
        public static TResult Aggregate<TSource, TAccumulate, TResult>(this IQueryable<TSource> aSource, TAccumulate aSeed, Expression<Func<TAccumulate, TSource, TAccumulate>> aFunc, Expression<Func<TAccumulate, TResult>> aSelector)
        {
            return System.Linq.Queryable.Aggregate(aSource, aSeed, aFunc.ReWriteGeneric2(), aSelector.ReWriteGeneric());
        }

        /// <summary>
        /// The Average overloads keep Queryable's return types: decimal stays decimal, float stays
        /// float, and int, long and double come back as double.
        /// </summary>
        public static decimal Average<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, decimal>> aSelector)
        {
            return System.Linq.Queryable.Average(aSource, aSelector.ReWriteGeneric());
        }

        public static double Average<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, double>> aSelector)
        {
            return System.Linq.Queryable.Average(aSource, aSelector.ReWriteGeneric());
        }

        /// <summary>
        /// An int selector averages to double, e.g. values 1 and 2 give 1.5 rather than an integer,
        /// because the underlying Queryable overload returns double.
        /// </summary>
        public static double Average<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, int>> aSelector)
        {
            return System.Linq.Queryable.Average(aSource, aSelector.ReWriteGeneric());
        }

        public static double Average<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, long>> aSelector)
        {
            return System.Linq.Queryable.Average(aSource, aSelector.ReWriteGeneric());
        }

        /// <summary>
        /// Nullable overloads return a nullable average; how an empty source or all-null values are
        /// handled is left entirely to Queryable and the query provider.
        /// </summary>
        public static decimal? Average<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, decimal?>> aSelector)
        {
            return System.Linq.Queryable.Average(aSource, aSelector.ReWriteGeneric());
        }

        public static double? Average<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, double?>> aSelector)
        {
            return System.Linq.Queryable.Average(aSource, aSelector.ReWriteGeneric());
        }

        public static double? Average<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, int?>> aSelector)
        {
            return System.Linq.Queryable.Average(aSource, aSelector.ReWriteGeneric());
        }

        public static double? Average<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, long?>> aSelector)
        {
            return System.Linq.Queryable.Average(aSource, aSelector.ReWriteGeneric());
        }

        public static float? Average<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, float?>> aSelector)
        {
            return System.Linq.Queryable.Average(aSource, aSelector.ReWriteGeneric());
        }

        public static float Average<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, float>> aSelector)
        {
            return System.Linq.Queryable.Average(aSource, aSelector.ReWriteGeneric());
        }

        /// <summary>
        /// Only the predicate overload is wrapped; a plain Count() with no lambda is not defined
        /// here.
        /// </summary>
        public static int Count<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, bool>> aPredicate)
        {
            return System.Linq.Queryable.Count(aSource, aPredicate.ReWriteGeneric());
        }

        /// <summary>
        /// First throws on no match while FirstOrDefault returns default(TSource); both behaviours
        /// come from Queryable, and the wrapper adds only the rewrite.
        /// </summary>
        public static TSource First<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, bool>> aPredicate)
        {            
            return System.Linq.Queryable.First(aSource, aPredicate.ReWriteGeneric());
        }

        public static TSource FirstOrDefault<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, bool>> aPredicate)
        {
            return System.Linq.Queryable.FirstOrDefault(aSource, aPredicate.ReWriteGeneric());
        }

        /// <summary>
        /// Only the key selector is rewritten; the grouping itself is built by Queryable from the
        /// rewritten tree.
        /// </summary>
        public static IQueryable<IGrouping<TKey, TSource>> GroupBy<TSource, TKey>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector)
        {
            return System.Linq.Queryable.GroupBy(aSource, aKeySelector.ReWriteGeneric());
        }

        /// <summary>
        /// The comparer is forwarded as is; whether the provider can use it is up to that provider.
        /// </summary>
        public static IQueryable<IGrouping<TKey, TSource>> GroupBy<TSource, TKey>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector, IEqualityComparer<TKey> aComparer)
        {
            return System.Linq.Queryable.GroupBy(aSource, aKeySelector.ReWriteGeneric(), aComparer);
        }

        public static IQueryable<IGrouping<TKey, TElement>> GroupBy<TSource, TKey, TElement>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector, Expression<Func<TSource, TElement>> aElementSelector)
        {
            return System.Linq.Queryable.GroupBy(aSource, aKeySelector.ReWriteGeneric(), aElementSelector.ReWriteGeneric());
        }

        /// <summary>
        /// The result selector takes the key and the group's elements, so it goes through
        /// ReWriteGeneric2 with TCollection inferred as IEnumerable&lt;TSource&gt;.
        /// </summary>
        public static IQueryable<TResult> GroupBy<TSource, TKey, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector, Expression<Func<TKey, IEnumerable<TSource>, TResult>> aResultSelector)
        {
            return System.Linq.Queryable.GroupBy(aSource, aKeySelector.ReWriteGeneric(), aResultSelector.ReWriteGeneric2());
        }

        public static IQueryable<IGrouping<TKey, TElement>> GroupBy<TSource, TKey, TElement>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector, Expression<Func<TSource, TElement>> aElementSelector, IEqualityComparer<TKey> aComparer)
        {
            return System.Linq.Queryable.GroupBy(aSource, aKeySelector.ReWriteGeneric(), aElementSelector.ReWriteGeneric(), aComparer);
        }

        public static IQueryable<TResult> GroupBy<TSource, TKey, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector, Expression<Func<TKey, IEnumerable<TSource>, TResult>> aResultSelector, IEqualityComparer<TKey> aComparer)
        {
            return System.Linq.Queryable.GroupBy(aSource, aKeySelector.ReWriteGeneric(), aResultSelector.ReWriteGeneric2(), aComparer);
        }

        /// <summary>
        /// Three lambdas get three independent rewrites, in argument order: key, element, then
        /// result selector.
        /// </summary>
        public static IQueryable<TResult> GroupBy<TSource, TKey, TElement, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector, Expression<Func<TSource, TElement>> aElementSelector, Expression<Func<TKey, IEnumerable<TElement>, TResult>> aResultSelector)
        {
            return System.Linq.Queryable.GroupBy(aSource, aKeySelector.ReWriteGeneric(), aElementSelector.ReWriteGeneric(), aResultSelector.ReWriteGeneric2());
        }

        public static IQueryable<TResult> GroupBy<TSource, TKey, TElement, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector, Expression<Func<TSource, TElement>> aElementSelector, Expression<Func<TKey, IEnumerable<TElement>, TResult>> aResultSelector, IEqualityComparer<TKey> aComparer)
        {
            return System.Linq.Queryable.GroupBy(aSource, aKeySelector.ReWriteGeneric(), aElementSelector.ReWriteGeneric(), aResultSelector.ReWriteGeneric2(), aComparer);
        }

        /// <summary>
        /// The inner sequence is not rewritten; only the outer key, inner key and result selector
        /// lambdas are visited.
        /// </summary>
        public static IQueryable<TResult> GroupJoin<TOuter, TInner, TKey, TResult>(this IQueryable<TOuter> aOuter, IEnumerable<TInner> aInner, Expression<Func<TOuter, TKey>> aOuterKeySelector, Expression<Func<TInner, TKey>> aInnerKeySelector, Expression<Func<TOuter, IEnumerable<TInner>, TResult>> aResultSelector)
        {
            return System.Linq.Queryable.GroupJoin(aOuter, aInner, aOuterKeySelector.ReWriteGeneric(), aInnerKeySelector.ReWriteGeneric(), aResultSelector.ReWriteGeneric2());
        }

        public static IQueryable<TResult> GroupJoin<TOuter, TInner, TKey, TResult>(this IQueryable<TOuter> aOuter, IEnumerable<TInner> aInner, Expression<Func<TOuter, TKey>> aOuterKeySelector, Expression<Func<TInner, TKey>> aInnerKeySelector, Expression<Func<TOuter, IEnumerable<TInner>, TResult>> aResultSelector, IEqualityComparer<TKey> aComparer)
        {
            return System.Linq.Queryable.GroupJoin(aOuter, aInner, aOuterKeySelector.ReWriteGeneric(), aInnerKeySelector.ReWriteGeneric(), aResultSelector.ReWriteGeneric2(), aComparer);
        }

        /// <summary>
        /// Same shape as GroupJoin, except that the result selector receives a single inner element
        /// rather than a sequence.
        /// </summary>
        public static IQueryable<TResult> Join<TOuter, TInner, TKey, TResult>(this IQueryable<TOuter> aOuter, IEnumerable<TInner> aInner, Expression<Func<TOuter, TKey>> aOuterKeySelector, Expression<Func<TInner, TKey>> aInnerKeySelector, Expression<Func<TOuter, TInner, TResult>> aResultSelector)
        {
            return System.Linq.Queryable.Join(aOuter, aInner, aOuterKeySelector.ReWriteGeneric(), aInnerKeySelector.ReWriteGeneric(), aResultSelector.ReWriteGeneric2());
        }

        public static IQueryable<TResult> Join<TOuter, TInner, TKey, TResult>(this IQueryable<TOuter> aOuter, IEnumerable<TInner> aInner, Expression<Func<TOuter, TKey>> aOuterKeySelector, Expression<Func<TInner, TKey>> aInnerKeySelector, Expression<Func<TOuter, TInner, TResult>> aResultSelector, IEqualityComparer<TKey> aComparer)
        {
            return System.Linq.Queryable.Join(aOuter, aInner, aOuterKeySelector.ReWriteGeneric(), aInnerKeySelector.ReWriteGeneric(), aResultSelector.ReWriteGeneric2(), aComparer);
        }

        /// <summary>
        /// Rewrites the predicate and forwards it; any restriction a provider places on Last or
        /// LastOrDefault is unchanged.
        /// </summary>
        public static TSource Last<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, bool>> aPredicate)
        {
            return System.Linq.Queryable.Last(aSource, aPredicate.ReWriteGeneric());
        }

        public static TSource LastOrDefault<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, bool>> aPredicate)
        {
            return System.Linq.Queryable.LastOrDefault(aSource, aPredicate.ReWriteGeneric());
        }

        /// <summary>
        /// Same as Count but returns long, for counts beyond int.MaxValue.
        /// </summary>
        public static long LongCount<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, bool>> aPredicate)
        {
            return System.Linq.Queryable.LongCount(aSource, aPredicate.ReWriteGeneric());
        }

        /// <summary>
        /// Max and Min are generic in TResult, so one wrapper each covers every selector result
        /// type.
        /// </summary>
        public static TResult Max<TSource, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, TResult>> aSelector)
        {
            return System.Linq.Queryable.Max(aSource, aSelector.ReWriteGeneric());
        }

        public static TResult Min<TSource, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, TResult>> aSelector)
        {
            return System.Linq.Queryable.Min(aSource, aSelector.ReWriteGeneric());
        }

        /// <summary>
        /// The ordering wrappers return IOrderedQueryable, so ThenBy and ThenByDescending can chain
        /// on them. The rewrite is applied when OrderBy is called, not when the query is
        /// enumerated.
        /// </summary>
        public static IOrderedQueryable<TSource> OrderBy<TSource, TKey>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector)
        {
            return System.Linq.Queryable.OrderBy(aSource, aKeySelector.ReWriteGeneric());
        }

        public static IOrderedQueryable<TSource> OrderBy<TSource, TKey>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector, IComparer<TKey> aComparer)
        {
            return System.Linq.Queryable.OrderBy(aSource, aKeySelector.ReWriteGeneric(), aComparer);
        }

        public static IOrderedQueryable<TSource> OrderByDescending<TSource, TKey>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector)
        {
            return System.Linq.Queryable.OrderByDescending(aSource, aKeySelector.ReWriteGeneric());
        }

        public static IOrderedQueryable<TSource> OrderByDescending<TSource, TKey>(this IQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector, IComparer<TKey> aComparer)
        {
            return System.Linq.Queryable.OrderByDescending(aSource, aKeySelector.ReWriteGeneric(), aComparer);
        }

        /// <summary>
        /// For deferred operators, the rewritten lambda is stored in the returned query's
        /// expression tree, so later composition sees the rewritten form.
        /// </summary>
        public static IQueryable<TResult> Select<TSource, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, TResult>> aSelector)
        {
            return System.Linq.Queryable.Select(aSource, aSelector.ReWriteGeneric());
        }

        /// <summary>
        /// Indexed projection: the int is the element's position, and the two-parameter lambda goes
        /// through ReWriteGeneric2 with TCollection inferred as int.
        /// </summary>
        public static IQueryable<TResult> Select<TSource, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, int, TResult>> aSelector)
        {
            return System.Linq.Queryable.Select(aSource, aSelector.ReWriteGeneric2());
        }

        /// <summary>
        /// The flattening selector returns a sequence per element; its single-parameter lambda uses
        /// ReWriteGeneric.
        /// </summary>
        public static IQueryable<TResult> SelectMany<TSource, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, IEnumerable<TResult>>> aSelector)
        {
            return System.Linq.Queryable.SelectMany(aSource, aSelector.ReWriteGeneric());
        }

        public static IQueryable<TResult> SelectMany<TSource, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, int, IEnumerable<TResult>>> aSelector)
        {
            return System.Linq.Queryable.SelectMany(aSource, aSelector.ReWriteGeneric2());
        }

        public static IQueryable<TResult> SelectMany<TSource, TCollection, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, IEnumerable<TCollection>>> aCollectionSelector, Expression<Func<TSource, TCollection, TResult>> aResultSelector)
        {
            return System.Linq.Queryable.SelectMany(aSource, aCollectionSelector.ReWriteGeneric(), aResultSelector.ReWriteGeneric2());
        }

        /// <summary>
        /// Both lambdas here take two parameters: the collection selector takes the element and its
        /// index, and the result selector takes the element and a collection item.
        /// </summary>
        public static IQueryable<TResult> SelectMany<TSource, TCollection, TResult>(this IQueryable<TSource> aSource, Expression<Func<TSource, int, IEnumerable<TCollection>>> aCollectionSelector, Expression<Func<TSource, TCollection, TResult>> aResultSelector)
        {
            return System.Linq.Queryable.SelectMany(aSource, aCollectionSelector.ReWriteGeneric2(), aResultSelector.ReWriteGeneric2());
        }

        /// <summary>
        /// Because of the class constraint, only sources with reference-type elements can bind to
        /// this wrapper and to SingleOrDefault below.
        /// </summary>
        public static T Single<T>(this IQueryable<T> aSelf, Expression<Func<T, bool>> aPredicate)
            where T : class
        {            
            return System.Linq.Queryable.Single(aSelf, aPredicate.ReWriteGeneric());
        }

        public static T SingleOrDefault<T>(this IQueryable<T> aSelf, Expression<Func<T, bool>> aPredicate)
            where T : class
        {            
            return System.Linq.Queryable.SingleOrDefault(aSelf, aPredicate.ReWriteGeneric());
        }

        /// <summary>
        /// SkipWhile and TakeWhile come in plain and indexed forms; the indexed form uses
        /// ReWriteGeneric2.
        /// </summary>
        public static IQueryable<TSource> SkipWhile<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, bool>> aPredicate)
        {
            return System.Linq.Queryable.SkipWhile(aSource, aPredicate.ReWriteGeneric());
        }

        public static IQueryable<TSource> SkipWhile<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, int, bool>> aPredicate)
        {
            return System.Linq.Queryable.SkipWhile(aSource, aPredicate.ReWriteGeneric2());
        }

        /// <summary>
        /// Each Sum overload returns the selector's own numeric type, unlike Average, which widens
        /// int and long to double.
        /// </summary>
        public static decimal Sum<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, decimal>> aSelector)
        {
            return System.Linq.Queryable.Sum(aSource, aSelector.ReWriteGeneric());
        }

        public static double Sum<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, double>> aSelector)
        {
            return System.Linq.Queryable.Sum(aSource, aSelector.ReWriteGeneric());
        }

        public static int Sum<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, int>> aSelector)
        {
            return System.Linq.Queryable.Sum(aSource, aSelector.ReWriteGeneric());
        }

        public static long Sum<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, long>> aSelector)
        {
            return System.Linq.Queryable.Sum(aSource, aSelector.ReWriteGeneric());
        }

        public static float Sum<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, float>> aSelector)
        {
            return System.Linq.Queryable.Sum(aSource, aSelector.ReWriteGeneric());
        }

        public static decimal? Sum<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, decimal?>> aSelector)
        {
            return System.Linq.Queryable.Sum(aSource, aSelector.ReWriteGeneric());
        }

        public static double? Sum<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, double?>> aSelector)
        {
            return System.Linq.Queryable.Sum(aSource, aSelector.ReWriteGeneric());
        }

        /// <summary>
        /// Nullable sums return the nullable type; overflow and empty-source results are decided by
        /// Queryable and the provider.
        /// </summary>
        public static int? Sum<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, int?>> aSelector)
        {
            return System.Linq.Queryable.Sum(aSource, aSelector.ReWriteGeneric());
        }

        public static long? Sum<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, long?>> aSelector)
        {
            return System.Linq.Queryable.Sum(aSource, aSelector.ReWriteGeneric());
        }

        public static float? Sum<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, float?>> aSelector)
        {
            return System.Linq.Queryable.Sum(aSource, aSelector.ReWriteGeneric());
        }

        public static IQueryable<TSource> TakeWhile<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, bool>> aPredicate)
        {
            return System.Linq.Queryable.TakeWhile(aSource, aPredicate.ReWriteGeneric());
        }

        public static IQueryable<TSource> TakeWhile<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, int, bool>> aPredicate)
        {
            return System.Linq.Queryable.TakeWhile(aSource, aPredicate.ReWriteGeneric2());
        }

        /// <summary>
        /// Takes an IOrderedQueryable, so it applies only after OrderBy or OrderByDescending.
        /// </summary>
        public static IOrderedQueryable<TSource> ThenBy<TSource, TKey>(this IOrderedQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector)
        {
            return System.Linq.Queryable.ThenBy(aSource, aKeySelector.ReWriteGeneric());
        }

        public static IOrderedQueryable<TSource> ThenBy<TSource, TKey>(this IOrderedQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector, IComparer<TKey> aComparer)
        {
            return System.Linq.Queryable.ThenBy(aSource, aKeySelector.ReWriteGeneric(), aComparer);
        }

        public static IOrderedQueryable<TSource> ThenByDescending<TSource, TKey>(this IOrderedQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector)
        {
            return System.Linq.Queryable.ThenByDescending(aSource, aKeySelector.ReWriteGeneric());
        }

        public static IOrderedQueryable<TSource> ThenByDescending<TSource, TKey>(this IOrderedQueryable<TSource> aSource, Expression<Func<TSource, TKey>> aKeySelector, IComparer<TKey> aComparer)
        {
            return System.Linq.Queryable.ThenByDescending(aSource, aKeySelector.ReWriteGeneric(), aComparer);
        }

        /// <summary>
        /// Predicate filter; chained Where calls each rewrite their own lambda independently.
        /// </summary>
        public static IQueryable<TSource> Where<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, bool>> aPredicate)
        {
            return System.Linq.Queryable.Where(aSource, aPredicate.ReWriteGeneric());
        }

        /// <summary>
        /// Indexed filter in which the second lambda parameter is the element's position.
        /// </summary>
        public static IQueryable<TSource> Where<TSource>(this IQueryable<TSource> aSource, Expression<Func<TSource, int, bool>> aPredicate)
        {
            return System.Linq.Queryable.Where(aSource, aPredicate.ReWriteGeneric2());
        }

        #endregion

        /// <summary>
        /// Returns the DescriptionAttribute text of the enum member, or the ToString text when
        /// there is none. Calling it on a null Enum fails at ToString.
        /// </summary>
        public static string GetDescription(this Enum aValue)
        {
            // For a defined member this is its name. For a combined flags value it is a comma list
            // such as "A, B", and for an undefined value it is the number, e.g. "7".
            string lEnumText = aValue.ToString();
            // GetField finds only a field with that exact name, so the comma-list and numeric
            // texts above give null here.
            var lField = aValue.GetType().GetField(lEnumText);
            // The null check guards the lookup above; GetCustomAttribute returns null when the
            // field has no DescriptionAttribute.
            var lAttributes = lField == null ? null : lField.GetCustomAttribute(typeof(DescriptionAttribute)) as DescriptionAttribute;
            // Falls back to the ToString text, e.g. an undefined value 7 returns "7", and a member
            // without the attribute returns its name.
            if (lAttributes != null)
                return lAttributes.Description;
            else
                return lEnumText;
        }

        /// <summary>
        /// Not an extension method, so it is called as EnumExtensions.ConvertEnumToString(expr); T
        /// must implement IEntity.
        /// </summary>
        public static Expression<Func<T, bool>> ConvertEnumToString<T>(Expression<Func<T, bool>> aExpr)
            where T : IEntity
        {            
            // Uses nodeVisitor, not memberVisitor, so this rewrite is separate from the one the
            // query wrappers apply.
            var lRet = nodeVisitor.Visit(aExpr);
            // A direct cast rather than `as`: if the visitor returns a non-null expression of
            // another type, this throws InvalidCastException instead of yielding null.
            return (Expression<Func<T, bool>>)lRet;
        }
    }
}
