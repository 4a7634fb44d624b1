Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Infrastructure
Imports System.Data.Entity.SqlServer
Imports System.Globalization
Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.EventReporting
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Common.Settings
Imports RnD.Model.EF
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.ExtensionMethods

Namespace ExtensionMethods

''' <summary>
'''     ExtensionMethods
''' </summary>
Public Module ExtensionMethods

    <Extension()>
    Public Function [OrElse](Of T)(ByVal expr1 As Expression(Of Func(Of T, Boolean)), ByVal expr2 As Expression(Of Func(Of T, Boolean))) As Expression(Of Func(Of T, Boolean))
        Dim varParam As ParameterExpression = Expression.Parameter(GetType(T))
        Dim withLeft As Expression = New ReplaceExpressionVisitor(expr1.Parameters(0), varParam).Visit(expr1.Body)
        Dim expRight As Expression = New ReplaceExpressionVisitor(expr2.Parameters(0), varParam).Visit(expr2.Body)
        Return Expression.Lambda(Of Func(Of T, Boolean))(Expression.OrElse(withLeft, expRight), varParam)
    End Function

    <Extension()>
    Public Function [AndAlso](Of T)(ByVal expr1 As Expression(Of Func(Of T, Boolean)), ByVal expr2 As Expression(Of Func(Of T, Boolean))) As Expression(Of Func(Of T, Boolean))
        Dim varParam As ParameterExpression = Expression.Parameter(GetType(T))
        Dim withLeft As Expression = New ReplaceExpressionVisitor(expr1.Parameters(0), varParam).Visit(expr1.Body)
        Dim expRight As Expression = New ReplaceExpressionVisitor(expr2.Parameters(0), varParam).Visit(expr2.Body)
        Return Expression.Lambda(Of Func(Of T, Boolean))(Expression.AndAlso(withLeft, expRight), varParam)
    End Function

    ''' <summary>
    '''     CombineExpressions
    ''' </summary>
    Public Function CombineExpressions(Of TSrc, TDest)(ParamArray ByVal selectors As Expression(Of Func(Of TSrc, TDest))()) As Expression(Of Func(Of TSrc, TDest))
        Dim firstParam As ParameterExpression = selectors(0).Parameters(0)
        Dim firstSelectorInit As MemberInitExpression = CType(selectors(0).Body, MemberInitExpression)
        Dim bindings As List(Of MemberBinding) = New List(Of MemberBinding)(firstSelectorInit.Bindings.OfType(Of MemberAssignment)())
        For i = 1 To selectors.Length - 1
            Dim selectorInit As MemberInitExpression = CType(selectors(i).Body, MemberInitExpression)
            Dim replaceParam As ReplaceExpressionVisitor = New ReplaceExpressionVisitor(selectors(i).Parameters(0), firstParam)
            For Each assignment As MemberAssignment In selectorInit.Bindings.OfType(Of MemberAssignment)()
                bindings.Add(Expression.Bind(assignment.Member, replaceParam.VisitAndConvert(Of Expression)(assignment.Expression, "CombineExpressions")))
            Next
        Next
        Return Expression.Lambda(Of Func(Of TSrc, TDest))(Expression.MemberInit(firstSelectorInit.NewExpression, bindings), firstParam)
    End Function

    ''' <summary>
    '''     SetAuditWhatDescription
    ''' </summary>
    <Extension()>
    Public Sub SetAuditWhatDescription(ByVal aEntity As IAuditable, ByVal aWhat As String, ByVal aSession As ISession(Of RnDConnection), Optional ByVal aOldEntity As IAuditable = Nothing, Optional ByVal aAdditionalProperties As Dictionary(Of String, Object) = Nothing)
        Dim hm As New History.HistoryManager(aSession)
        aEntity.WHAT_DESCRIPTION = hm.GetWhatDescription(aEntity, aWhat, aOldEntity, aAdditionalProperties)
    End Sub

    ''' <summary>
    '''     SetCombinedAuditWhatDescription
    ''' </summary>
    <Extension()>
    Public Sub SetCombinedAuditWhatDescription(ByVal aEntity As IAuditable, ByVal aFirstWhat As String, ByVal aSecondWhat As String, ByVal aSession As ISession(Of RnDConnection), Optional ByVal aOldFirstEntity As IAuditable = Nothing, Optional ByVal aOldSecondEntity As IAuditable = Nothing, Optional ByVal aAdditionalProperties As Dictionary(Of String, Object) = Nothing)
        Dim hm As New History.HistoryManager(aSession)
        Dim firstWhatDescription = hm.GetWhatDescription(aEntity, aFirstWhat, aOldFirstEntity, aAdditionalProperties)
        Dim secondWhatDescription = hm.GetWhatDescription(aEntity, aSecondWhat, aOldSecondEntity, aAdditionalProperties)
        Dim whatDescription = String.Format("{0} {1}", firstWhatDescription, secondWhatDescription)
        aEntity.WHAT = aFirstWhat
        aEntity.WHAT_DESCRIPTION = whatDescription
    End Sub

    ''' <summary>
    ''' The entity with the given key values (in key order) read from the database without being
    ''' tracked by the context; Nothing when no row matches.
    ''' </summary>
    <Extension()>
    Public Function FindAsNoTracking(Of T As Class)(aDbSet As DbSet(Of T), aSession As ISession(Of RnDConnection), ParamArray aKeyValues() As Object) As T
        Dim lKeys = Global.RnD.Model.EF.MetaData.EntityMetaData.GetMetadata(GetType(T)).Keys
        Dim lEntity As ParameterExpression = Expression.Parameter(GetType(T), "x")
        Dim lCondition As Expression = Nothing
        For lIndex As Integer = 0 To lKeys.Count - 1
            Dim lProperty As MemberExpression = Expression.Property(lEntity, lKeys(lIndex).PropertyName)
            Dim lEquals As Expression = Expression.Equal(lProperty, Expression.Convert(Expression.Constant(aKeyValues(lIndex)), lProperty.Type))
            lCondition = If(lCondition Is Nothing, lEquals, Expression.AndAlso(lCondition, lEquals))
        Next
        Return aDbSet.AsNoTracking().FirstOrDefault(Expression.Lambda(Of Func(Of T, Boolean))(lCondition, lEntity))
    End Function

    ''' <summary>
    '''     retrieve db entity for given dto, throw if entity can't be found
    ''' </summary>
    <Extension()>
    Public Function GetEntity(Of T As {Class, IEntity})(ByVal aDTO As IBaseDTO, ByVal aSession As ISession(Of RnDConnection)) As T
        Dim lEntity = GetEntityFromContext(Of T)(aDTO, aSession)

        TypeHelpers.ThrowForNothing(lEntity, "{0} was not found ", New Object() {EntityHelpers.GetIdString(lEntity)})

        Return TryCast(lEntity, T)
    End Function

    ''' <summary>
    '''     retrieve db entity for given dto, don't throw if entity can't be found
    ''' </summary>
    <Extension()>
    Public Function TryGetEntity(Of T As {Class, IEntity})(ByVal aDTO As IBaseDTO, ByVal aSession As ISession(Of RnDConnection)) As T
        Return TryCast(GetEntityFromContext(Of T)(aDTO, aSession), T)
    End Function

    Private Function GetEntityFromContext(Of T)(ByVal aDTO As IBaseDTO, ByVal aSession As ISession(Of RnDConnection)) As Object
        Dim lEntity As IEntity = CustomMapper.MapDto(aDTO)
        TypeHelpers.ThrowForNothing(lEntity, "The following type can't be mapped: {0}", aDTO.GetType)
        TypeHelpers.ThrowForFalse(TypeOf lEntity Is T, "Type {0} does not support cast to {1}.", lEntity.GetType, GetType(T).Name)

        ' get key values
        Dim lIDs = lEntity.GetPrimaryIds()

        ' get entity in context
        Dim lEntityInContext = aSession.Context.Set(lEntity.GetType()).Find(lIDs)

        Return lEntityInContext
    End Function

    ''' <summary>
    '''     In
    ''' </summary>
    <Extension()>
    Public Function [In](Of T)(ByVal obj As T, ParamArray values As T()) As Boolean
        For i = 0 To values.Length - 1
            If Object.Equals(obj, values(i)) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    '''     TextBetween
    ''' </summary>
    <Extension()>
    Public Function TextBetween(ByVal text As String, ByVal begintag As String, ByVal endtag As String) As String
        Dim beg = text.IndexOf(begintag, StringComparison.Ordinal)
        If beg > -1 Then
            beg += begintag.Length
            Dim [end] = text.IndexOf(endtag, beg, StringComparison.Ordinal)
            If [end] > -1 Then
                Return text.Substring(beg, [end] - beg)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    '''     CompareWithDescription
    ''' </summary>
    <Extension()>
    Public Function CompareWithDescription(ByVal aEnum As EventType, ByVal aStringDescription As String) As Boolean
        Return String.Compare(aEnum.GetDescription, aStringDescription) = 0
    End Function

    ''' <summary>
    '''     Sets all properties in aObject which are included in aComparisonResult to the I-value.
    '''  </summary>
    ''' <param name="aComparisonResult">Conatins result of comparing two objects</param>
    ''' <param name="aObject">Object whose properties are being set</param>
    <Extension()>
    Public Sub SetObjectDifferenceOnly(ByVal aComparisonResult As ComparisonResult, ByVal aObject As Object)
        Dim lPropInfo As PropertyInfo

        If aComparisonResult.Differences.Any() Then
            ' only compare on properties which are settable e.g. attributes should not be compared
            For Each lDiffRecord In aComparisonResult.Differences
                If lDiffRecord.PropertyName.Length > 0 Then
                    ' Check for virtual properties
                    If lDiffRecord.PropertyName.Substring(1).Contains(".") Then
                        ' Virtual
                        Dim lVirtualProperty = lDiffRecord.PropertyName.Substring(1).Substring(0,
                                                                                                lDiffRecord.PropertyName.Substring(
                                                                                                    1).IndexOf(
                                                                                                        ".",
                                                                                                        StringComparison.Ordinal))
                        lPropInfo = aObject.GetType().GetProperty(lVirtualProperty)
                    Else
                        ' Non Virtual
                        Dim lPropertyName = lDiffRecord.PropertyName
                        lPropInfo = aObject.GetType().GetProperty(lPropertyName)
                    End If


                    If Not lPropInfo Is Nothing Then
                        ' Undo the change
                        If lPropInfo.PropertyType.IsValueType OrElse lPropInfo.PropertyType Is GetType(String) Then
                            If lPropInfo.CanWrite Then
                                If lPropInfo.PropertyType.BaseType Is GetType([Enum]) Then
                                    lPropInfo.SetValue(aObject, [Enum].Parse(lPropInfo.PropertyType, lDiffRecord.Object1Value))
                                Else
                                    Dim lNewValue As String = If(lDiffRecord.Object1Value = "(null)", Nothing, lDiffRecord.Object1Value)
                                    Dim value = TypeDescriptor.GetConverter(lPropInfo.PropertyType).ConvertFromString(lNewValue)
                                    If value Is Nothing Then
                                        Dim lType As Type = lPropInfo.PropertyType
                                        If lType.IsGenericType AndAlso lType.GetGenericTypeDefinition Is GetType(Nullable(Of )) Then
                                            If lNewValue IsNot Nothing Then
                                                value = TypeDescriptor.GetConverter(lType.GenericTypeArguments.FirstOrDefault).ConvertFromString(lNewValue)
                                            End If
                                        End If
                                    End If
                                    lPropInfo.SetValue(aObject, value)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    '''     Create a full copy of the entity including all 1-1 relations
    ''' </summary>
    ''' <param name="aEntity">The entity to be copied</param>
    ''' <returns>The copied entity</returns>
    <Extension()>
    Friend Function CreateCopy(Of T)(ByVal aEntity As T, ByVal aSession As ISession(Of RnDConnection)) As T
        'copy without the navigation properties
        Dim lastingNavProps As IEnumerable(Of String) = aSession.Cache.GetNavigationProperties(aEntity)
        Return DeepCopy(Of T)(aEntity, lastingNavProps.ToList())
    End Function

    ''' <summary>
    '''     Deep clones an object.
    ''' </summary>
    ''' <param name="aEntity">thing to clone</param>
    ''' <returns>a copy of the object</returns>
    Private Function DeepCopy(Of T)(ByVal aEntity As Object, ByVal aListOfPropertiesToIgnore As ICollection(Of String)) As T
        Try
            ' create copy by iterating over the properties

            ' 1. create a new instance
            Dim lResult As T = Activator.CreateInstance(Of T)()
            ' 2. iterate over all properties

            For Each lPropertyInfo As PropertyInfo In GetType(T).GetProperties(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
                ' 3. get value and write to new instance
                If lPropertyInfo.CanWrite AndAlso
                   Not lPropertyInfo.GetCustomAttributes(Of IgnoreSerializationAttribute)().Any() AndAlso
                   Not aListOfPropertiesToIgnore.Contains(lPropertyInfo.Name) Then

                    lPropertyInfo.SetValue(lResult, lPropertyInfo.GetValue(aEntity, Nothing), Nothing)
                End If
            Next

            Return lResult
        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    '''     Get the value by field/property name
    ''' </summary>
    ''' <param name="aSource">The object to get the value from</param>
    ''' <param name="aInfoFieldProperty">Name of the Field/Property to get the value of in the Object</param>
    ''' <param name="aNonPublic">Is the field/property non public</param>
    ''' <returns>String containing the value of the Field/Property if given name is valid, otherwise String.Empty</returns>
    <Extension()>
    Public Function GetValueByPropertyName(ByVal aSource As Object,
                                           ByVal aInfoFieldProperty As String,
                                           Optional ByVal aNonPublic As Boolean = False) As String
        Dim lResult As String
        Dim lInfo As PropertyInfo = Nothing
        If aNonPublic Then
            lInfo = aSource.GetType().BaseType.GetProperty(aInfoFieldProperty,
                                                           BindingFlags.IgnoreCase Or BindingFlags.Instance Or
                                                           BindingFlags.NonPublic)
        Else
            lInfo = aSource.GetType().GetProperty(aInfoFieldProperty,
                                                  BindingFlags.IgnoreCase Or BindingFlags.Instance Or BindingFlags.Public)
        End If
        If lInfo Is Nothing Then
            lResult = String.Empty
        ElseIf lInfo.PropertyType.BaseType Is GetType([Enum]) Then
            lResult = DirectCast(lInfo.GetValue(aSource, Nothing), [Enum]).GetDescription()
        Else
            Dim lValue = lInfo.GetValue(aSource, Nothing)
            If lValue Is Nothing Then
                lResult = String.Empty
            Else
                lResult = Convert.ToString(lValue, CultureInfo.InvariantCulture)
            End If
        End If
        Return lResult
    End Function


    ''' <summary>
    '''     Get the value by field/property name
    '''     works only for private property
    ''' </summary>
    ''' <param name="aSource">The object to get the value from</param>
    ''' <param name="aInfoFieldProperty">Name of the Field/Property to get the value of in the Object</param>
    ''' <returns>String containing the value of the Field/Property if given name is valid, otherwise String.Empty</returns>
    <Extension()>
    Public Function GetValueOfPrivateProperty(ByVal aSource As Object, ByVal aInfoFieldProperty As String) As String
        Dim lResult As String
        Dim lInfo As PropertyInfo = Nothing

        lInfo = aSource.GetType().BaseType.GetProperty(aInfoFieldProperty,
                                                       BindingFlags.IgnoreCase Or BindingFlags.Instance Or
                                                       BindingFlags.Public Or BindingFlags.NonPublic)
        If lInfo Is Nothing Then
            lResult = String.Empty
        ElseIf lInfo.PropertyType.BaseType Is GetType([Enum]) Then
            lResult = DirectCast(lInfo.GetValue(aSource, Nothing), [Enum]).GetDescription()
        Else
            Dim lValue = lInfo.GetValue(aSource, Nothing)
            If lValue Is Nothing Then
                lResult = String.Empty
            Else
                lResult = lValue.ToString()
            End If
        End If
        Return lResult
    End Function


    ''' <summary>
    '''     Returns a DbContext as ObjectContext
    ''' </summary>
    ''' <param name="aDbContext">
    '''     An instance of type <see cref="DbContext">DbContext</see>
    ''' </param>
    ''' <returns>An instance of type <see cref="ObjectContext">ObjectContext</see></returns>
    <Extension>
    Public Function AsObjectContext(ByVal aDbContext As DbContext) As ObjectContext
        Return CType(aDbContext, IObjectContextAdapter).ObjectContext
    End Function

    ''' <summary>
    '''     Append In Current Where Clause
    ''' </summary>
    <Extension()>
    Public Function AppendWhereClause(ByVal aCurrentWhereClause As StringBuilder, ByVal aPrefix As String,
                                      ByVal aColumnName As String,
                                      ByVal aOperator As String, ByVal aValue As String, Optional ByVal aIsDecimal As Boolean = False,
                                      Optional ByVal Logic As String = "AND", Optional aIsPartialExpression As Boolean = False) As StringBuilder

        Dim lWhereClause As String

        Dim lPropertyName As String = aColumnName

        If DynamicQueryHelper.PropertiesOfEntities.Any(Function(x) String.Equals(x.EntityIdName, lPropertyName)) Then

            lWhereClause =
             String.Format("{0}.{1} {2} {3}", aPrefix, lPropertyName, aOperator, aValue)

        ElseIf aOperator.Equals("CONTAINS", StringComparison.InvariantCultureIgnoreCase) Then

            If aIsDecimal Then

                lWhereClause =
             String.Format("{0}.{1} {2} {3}", aPrefix, lPropertyName, "=", aValue)

            Else

                If aPrefix = "NavigationAlias" Then

                    Dim lPrefixString As String = String.Format("{0}.{1}", aPrefix, lPropertyName.ToUpper())

                    lWhereClause = String.Format("Contains({0},{1})", InjectToUpperSQL(lPrefixString),
                                                 InjectToUpperSQL(aValue))

                Else


                    Dim lPrefixString As String = String.Format("{0}.{1}", ToUpperString(aPrefix),
                                                                lPropertyName.ToUpper())
                    Dim lValueString As String = String.Format("{0}", ToUpperString(aValue))

                    lWhereClause = String.Format("Contains({0},{1})", InjectToUpperSQL(lPrefixString),
                                                 InjectToUpperSQL(lValueString))

                End If

            End If


        ElseIf aOperator.Equals("NOTCONTAINS", StringComparison.InvariantCultureIgnoreCase) Then

            If aPrefix = "NavigationAlias" Then
                lWhereClause = String.Format("NOT Contains({0},{1})",
                                             InjectToUpperSQL(String.Format("{0}.{1}", aPrefix, lPropertyName.ToUpper())),
                                             InjectToUpperSQL(aValue))
            Else
                lWhereClause = String.Format("NOT Contains({0},{1})",
                                             InjectToUpperSQL(String.Format("{0}.{1}", ToUpperString(aPrefix), lPropertyName.ToUpper())),
                                             InjectToUpperSQL(ToUpperString(aValue)))
            End If

        ElseIf aOperator.Equals("STARTSWITH", StringComparison.InvariantCultureIgnoreCase) Then
            Dim lValueString As String = String.Format("{0}", InjectToUpperSQL(ToUpperString(aValue)))
            Dim lPrefix As String = String.Format("{0}", ToUpperString(aPrefix))
            Dim lColName As String = String.Format("{0}", lPropertyName.ToUpper())
            lColName = String.Format("{0}", InjectToUpperSQL(String.Format("{0}.{1}", lPrefix, lPropertyName)))

            lWhereClause = String.Format("StartsWith({0}, {1})", lColName, lValueString)
        ElseIf aOperator = "IN" OrElse aOperator = "NOT IN" Then
            lWhereClause = String.Format("{0}.{1} {2} ", aPrefix, lPropertyName, aOperator)
            lWhereClause &= "{" & aValue & "}"
        Else

            If aIsDecimal Then

                lWhereClause =
             String.Format("{0}.{1} {2} {3}", aPrefix, lPropertyName, aOperator, aValue)

            Else
                Dim lValueString As String = InjectToUpperSQL(aValue)
                lWhereClause = String.Format("{0} {1} {2}",
                                             InjectToUpperSQL(String.Format("{0}.{1}", aPrefix, lPropertyName)),
                                             aOperator,
                                             lValueString)

            End If

        End If


        If aCurrentWhereClause.Length = 0 Then

            ' Empty Where Clause
            ' check whether its a partial expression
            ' if it's a partial expression then don't add "WHERE"

            If aIsPartialExpression = True Then
                aCurrentWhereClause.AppendFormat("{0}", lWhereClause)
            Else
                ' Add where clause
                aCurrentWhereClause.AppendFormat(" WHERE {0}", lWhereClause)
            End If

        Else

            ' Already Setup. Need to add with ADD/OR
            aCurrentWhereClause.AppendFormat(" " & Logic & " {0}", lWhereClause)

        End If

        Return aCurrentWhereClause

    End Function

    ''' <summary>
    '''     Returns an SQL statement for checking the specified Date field.
    ''' </summary>
    ''' <param name="aValue">Is the Date String As YYYY/MM/DD</param>
    <Extension()>
    Public Function AppendWhereClauseForDate(ByVal aCurrentWhereClause As StringBuilder, ByVal aPrefix As String,
                                             ByVal aColumnName As String,
                                             ByVal aOperator As String, ByVal aValue As String, Optional ByVal Logic As String = "AND",
                                             Optional ByVal aDateValue As String = Nothing, Optional ByVal aIsPartialExpression As Boolean = False) _
        As StringBuilder

        Dim lWhereClause As String
        lWhereClause = ""

        If aOperator = "=" Then
            'Equal records means greater than the actual date & less than the actual day+1
            If aDateValue IsNot Nothing Then
                lWhereClause =
                    String.Format("{0}.{1} {2} {3} {4} {5}.{6} {7} {8}", aPrefix, aColumnName, ">=", aValue, " AND ",
                                  aPrefix, aColumnName, "<",
                                  aDateValue)
            Else
                lWhereClause = String.Format("{0}.{1} {2} {3}", aPrefix, aColumnName, aOperator, aValue)
            End If
        Else

            lWhereClause = String.Format("{0}.{1} {2} {3}", aPrefix, aColumnName, aOperator, aValue)

        End If
        If aCurrentWhereClause.Length = 0 Then

            ' Empty Where Clause
            ' check whether its a partial expression
            ' if it's a partial expression then don't add "WHERE"

            If aIsPartialExpression = True Then
                aCurrentWhereClause.AppendFormat("{0}", lWhereClause)
            Else
                ' Add where clause
                aCurrentWhereClause.AppendFormat(" WHERE {0}", lWhereClause)
            End If

        Else

            ' Already Setup. Need to add with ADD/OR
            aCurrentWhereClause.AppendFormat(" " & Logic & " {0}", lWhereClause)

        End If

        Return aCurrentWhereClause

    End Function


    ''' <summary>
    '''     Converts an IQueryable to a List of objects
    ''' </summary>
    <Extension()>
    Public Function ToObjectList(ByVal aSource As IQueryable) As List(Of Object)
        If aSource Is Nothing Then
            Return Nothing
        Else
            Return aSource.Cast(Of Object).ToList()
        End If
    End Function


    ''' <summary>
    '''     Get the ObjectType of a specified Entity
    ''' </summary>
    ''' <returns>Returns the EntityObjectAttr.ObjectType of the given Entity</returns>
    ''' <remarks>Throws an ArgumentException if the given Entity has no EntityObjectAttr.ObjectType</remarks>
    <Extension()>
    Public Function GetObjectType(ByVal aEntity As IEntity) As ObjectTypeAttribute
        Dim lEntityType As Type = aEntity.GetType()
        Dim lAttrib As ObjectTypeAttribute =
                DirectCast(
                    Global.System.Attribute.GetCustomAttributes(lEntityType, GetType(ObjectTypeAttribute), True).FirstOrDefault(),
                    ObjectTypeAttribute)
        If lAttrib Is Nothing Then
            Throw New ArgumentException(String.Format("Object of type '{0}' has no ObjectType value specified!",
                                                      lEntityType.Name))
        Else
            Return lAttrib
        End If
    End Function

    ''' <summary>
    ''' Converts the Value to SQL statement toupper(Value) based on the flag TaskSearchWithUpperCaseValueFlag
    ''' </summary>
    ''' <param name="aValue"> The string value to be converted</param>
    Private Function InjectToUpperSQL(ByVal aValue As String) As String
        If DynamicQueryHelper.TaskSearchWithUpperCaseValueFlag = False Then
            Return aValue
        End If
        Return String.Format("ToUpper({0})", aValue)
    End Function

    '''<summary>
    ''' Converts the Value to upper case if the flag TaskSearchWithUpperCaseValueFlag is set
    ''' </summary>
    ''' <param name="aValue">The string value to be converted to upper case</param>
    Private Function ToUpperString(ByVal aValue As String) As String
        ' if TaskSearchWithUpperCaseValueFlag value is set as original case
        ' then the value returned should be the same as the value being passed
        ' it's originally 'ToUpper' hence the values passed irrespective of their case were changed to UPPER

        If DynamicQueryHelper.TaskSearchWithUpperCaseValueFlag = False Then
            Return aValue
        End If

        Return aValue.ToUpper()
    End Function
End Module
End Namespace
