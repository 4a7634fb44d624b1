Imports System.Linq.Expressions
Imports System.Reflection
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Versioning
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.Attributes

Namespace Versioning
    ''' <summary>
    ''' Lists the stored versions of one object: the entity carrying the object type's
    ''' ObjectTypeAttribute is filtered on the given key columns and its VERSION column read.
    ''' </summary>
    Public Class VersionHelper
        Inherits SessionObject
        Implements IVersionHelper

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Keys are column names with their values as text, e.g. {"PP", "12"}. The versions come
        ''' back in ascending order.
        ''' </summary>
        Public Function GetVersions(ByVal objType As ObjectType, ByVal aKeyList As Dictionary(Of String, String)) As Decimal() Implements IVersionHelper.GetVersions
            ' Scans the exported types of the assembly that holds RnDConnection. It takes the
            ' first type whose own ObjectTypeAttribute names objType; passing False means
            ' inherited attributes are not considered. If several types carry the attribute, the
            ' first one in reflection order is used.
            Dim lEntityType = GetType(RnDConnection).Assembly.GetExportedTypes().FirstOrDefault(
                Function(x) x.GetCustomAttributes(GetType(ObjectTypeAttribute), False).Cast(Of ObjectTypeAttribute)().Any(Function(a) a.ObjectType = objType))
            ' A type without a VERSION property cannot be asked for versions, so it is rejected
            ' with the same message as an object type that has no entity.
            If lEntityType Is Nothing OrElse lEntityType.GetProperty("VERSION") Is Nothing Then
                Throw New BusinessException(String.Format("Objects of type '{0}' have no versions.", objType))
            End If
            ' GetEntityVersions is generic in an entity type that is only known at run time, so it
            ' is closed over lEntityType by reflection. It is a private instance method, which is
            ' why NonPublic and Instance are given.
            Dim lMethod = GetType(VersionHelper).GetMethod(NameOf(GetEntityVersions), BindingFlags.NonPublic Or BindingFlags.Instance).MakeGenericMethod(lEntityType)
            Return CType(lMethod.Invoke(Me, New Object() {aKeyList}), Decimal())
        End Function

        Private Function GetEntityVersions(Of TEntity As Class)(ByVal aKeyList As Dictionary(Of String, String)) As Decimal()
            ' Builds x => True AndAlso x.K1 = v1 AndAlso x.K2 = v2 and so on. With an empty key
            ' list the filter stays True, and the versions of every row of the entity are
            ' returned.
            Dim lEntity = Expression.Parameter(GetType(TEntity), "x")
            Dim lFilter As Expression = Expression.Constant(True)
            For Each lKey In aKeyList
                Dim lColumn = Expression.Property(lEntity, lKey.Key)
                ' For a nullable column the text is converted to the underlying type, e.g. "12"
                ' becomes Decimal 12 for a Decimal? column. The constant is then typed back to the
                ' column type so Equal gets matching operands. Text that does not parse makes
                ' ChangeType throw, and a key naming no property makes Expression.Property throw.
                Dim lValueType = If(Nullable.GetUnderlyingType(lColumn.Type), lColumn.Type)
                Dim lValue = Expression.Constant(Convert.ChangeType(lKey.Value, lValueType, Globalization.CultureInfo.InvariantCulture), lColumn.Type)
                lFilter = Expression.AndAlso(lFilter, Expression.Equal(lColumn, lValue))
            Next
            Dim lWhere = Expression.Lambda(Of Func(Of TEntity, Boolean))(lFilter, lEntity)
            ' VERSION is converted to Decimal so the selector has a fixed result type, whatever
            ' the column's own type is.
            Dim lVersion = Expression.Lambda(Of Func(Of TEntity, Decimal))(Expression.Convert(Expression.Property(lEntity, "VERSION"), GetType(Decimal)), lEntity)
            ' Distinct followed by OrderBy gives each version once, in ascending order, e.g. 1, 2,
            ' 3 for rows with versions 2, 1, 2, 3.
            Return Session.Context.Set(Of TEntity)().Where(lWhere).Select(lVersion).Distinct().OrderBy(Function(x) x).ToArray()
        End Function

    End Class
End Namespace
