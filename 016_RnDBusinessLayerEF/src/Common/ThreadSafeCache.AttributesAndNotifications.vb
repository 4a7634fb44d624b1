' Keeps lookup tables that map an attribute entity type's name to three things: a loader that
' reads that type's rows for a parent id from an RnDConnection, a finder that picks one entity out
' of a loaded set by an id array, and the key property names used to build a filter lambda at run
' time. Each table is filled for all thirteen type names whenever a missing name is asked for.
' Notifications raised for after changes are saved go into a bag that is created on first use and
' read back as a copy.
Imports System.Collections.Concurrent
Imports System.Linq.Expressions
Imports System.Threading
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace Common

    Partial Public NotInheritable Class ThreadSafeCache

        ''' <summary>
        ''' For example, GetType(RndvWsAu).Name yields a function returning RndvWsAu rows whose WS
        ''' equals the id. A name outside the thirteen below is still missing after the fill, so
        ''' each such call repeats all the TryAdd calls and the final lookup throws.
        ''' </summary>
        Public Function GetAttributeQueryExpression(aType As String) As Func(Of RnDConnection, Decimal, IEnumerable(Of IAttributeEntity))
            ' Filled on first use. Two threads can both find the name missing; TryAdd keeps
            ' the first entry for each name and ignores the second.
            If Not mAttributeQueryCachedFuncs.ContainsKey(aType) Then
                ' The query is deferred. It runs against the database only when the result is
                ' enumerated, filtered by the parent object's id.
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvRqAu).Name, Function(aContext, aID) aContext.RndvRqAu.Where(Function(x) x.RQ = aID))
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvRqIcAu).Name, Function(aContext, aID) aContext.RndvRqIcAu.Where(Function(x) x.RQ = aID))
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvWsAu).Name, Function(aContext, aID) aContext.RndvWsAu.Where(Function(x) x.WS = aID))
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvWsIcAu).Name, Function(aContext, aID) aContext.RndvWsIcAu.Where(Function(x) x.WS = aID))
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvPlAu).Name, Function(aContext, aID) aContext.RndvPlAu.Where(Function(x) x.PL = aID))
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvPlIcAu).Name, Function(aContext, aID) aContext.RndvPlIcAu.Where(Function(x) x.PL = aID))
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvScAu).Name, AddressOf LoadScAuAttributes)
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvScPgAu).Name, AddressOf LoadScPgAuAttributes)
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvScPaAu).Name, AddressOf LoadScPaAuAttributes)
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvScMeAu).Name, AddressOf LoadScMeAuAttributes)
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvScIcAu).Name, AddressOf LoadScIcAuAttributes)
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvWpAu).Name, AddressOf LoadWpAuAttributes)
                mAttributeQueryCachedFuncs.TryAdd(GetType(RndvPcAu).Name, AddressOf LoadPcAuAttributes)
            End If

            Return mAttributeQueryCachedFuncs(aType)
        End Function

        ''' <summary>
        ''' Filled the same way as the loaders. In these lambdas the first parameter, though called
        ''' aContext, is the collection of already loaded entities, and the second is the id array
        ''' passed unchanged to the matching Find method.
        ''' </summary>
        Public Function GetAttributeSearchExpression(aType As String) As Func(Of IEnumerable(Of IAttributeEntity), Decimal(), IAttributeEntity)
            If Not mAttributeSearchCachedFuncs.ContainsKey(aType) Then
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvRqAu).Name, Function(aContext, aID) FindRequestAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvRqIcAu).Name, Function(aContext, aID) FindRequestIcAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvWsAu).Name, Function(aContext, aID) FindWorkspaceAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvWsIcAu).Name, Function(aContext, aID) FindWorkspaceIcAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvPlAu).Name, Function(aContext, aID) FindPlanAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvPlIcAu).Name, Function(aContext, aID) FindPlanIcAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvScAu).Name, Function(aContext, aID) FindScenarioAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvScPgAu).Name, Function(aContext, aID) FindScenarioPageAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvScPaAu).Name, Function(aContext, aID) FindScenarioPartAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvScMeAu).Name, Function(aContext, aID) FindScenarioMeasureAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvScIcAu).Name, Function(aContext, aID) FindScenarioIcAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvWpAu).Name, Function(aContext, aID) FindWorkPackageAuthorisation(aContext, aID))
                mAttributeSearchCachedFuncs.TryAdd(GetType(RndvPcAu).Name, Function(aContext, aID) FindPackageCellAuthorisation(aContext, aID))
            End If

            Return mAttributeSearchCachedFuncs(aType)
        End Function

        ''' <summary>
        ''' Appends "AU_VERSION" after the names DynamicQueryHelper reports for T, so the version
        ''' column is always the last name that GetDynamicWhereExpression compares.
        ''' </summary>
        Private Function GetEntityKeys(Of T As IAttributeEntity)() As List(Of String)
            Dim x = DynamicQueryHelper.GetPropertyKeys(GetType(T)).ToList
            x.Add("AU_VERSION")
            Return x
        End Function

        ''' <summary>
        ''' Builds x =&gt; x.k1 = aIds(0) AndAlso x.k2 = aIds(1) and so on, over T's key names from
        ''' index 1 onward; name 0 is never compared. With names {k0, k1, k2, "AU_VERSION"} and aIds
        ''' {10, 20, 30}, the result is x.k1 = 10 AndAlso x.k2 = 20 AndAlso x.AU_VERSION = 30. Ids
        ''' beyond Count - 1 are ignored.
        ''' </summary>
        Private Function GetDynamicWhereExpression(Of T As IAttributeEntity)(aIds As Decimal()) As Expression(Of Func(Of T, Boolean))
            ' A T outside these thirteen types makes the Item lookup below throw.
            If Not mEntityPrimaryKeys.ContainsKey(GetType(T).Name) Then
                mEntityPrimaryKeys.TryAdd(GetType(RndvRqAu).Name, GetEntityKeys(Of RndvRqAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvRqIcAu).Name, GetEntityKeys(Of RndvRqIcAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvWsAu).Name, GetEntityKeys(Of RndvWsAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvWsIcAu).Name, GetEntityKeys(Of RndvWsIcAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvPlAu).Name, GetEntityKeys(Of RndvPlAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvPlIcAu).Name, GetEntityKeys(Of RndvPlIcAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvScAu).Name, GetEntityKeys(Of RndvScAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvScPgAu).Name, GetEntityKeys(Of RndvScPgAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvScPaAu).Name, GetEntityKeys(Of RndvScPaAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvScMeAu).Name, GetEntityKeys(Of RndvScMeAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvScIcAu).Name, GetEntityKeys(Of RndvScIcAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvWpAu).Name, GetEntityKeys(Of RndvWpAu)())
                mEntityPrimaryKeys.TryAdd(GetType(RndvPcAu).Name, GetEntityKeys(Of RndvPcAu)())
            End If
            Dim entityType = GetType(T)
            Dim valueType = GetType(Decimal)
            Dim propertyPath As List(Of String) = mEntityPrimaryKeys.Item(entityType.Name)
            Dim parameter = Expression.Parameter(entityType, "x")

            ' The list needs at least two names. Each compared property must have a type that
            ' Expression.Equal accepts against a Decimal constant, or building the tree throws.
            Dim curProperty = Expression.Property(parameter, entityType.GetProperty(propertyPath.ElementAt(1)))
            Dim curConstant = Expression.Constant(aIds(0), valueType)
            Dim logicalExpression = Expression.Equal(curProperty, curConstant)

            ' Name i pairs with aIds(i - 1) because name 0 is skipped and name 1 already used
            ' aIds(0). aIds must therefore hold at least Count - 1 values.
            For i = 2 To propertyPath.Count - 1
                Dim anotherProperty = Expression.Property(parameter, entityType.GetProperty(propertyPath.ElementAt(i)))
                curConstant = Expression.Constant(aIds(i - 1), valueType)
                Dim anotherExpression = Expression.Equal(anotherProperty, curConstant)
                logicalExpression = Expression.AndAlso(logicalExpression, anotherExpression)
            Next

            ' Returns an expression tree rather than a compiled delegate, so a LINQ provider can
            ' translate it.
            Return Expression.Lambda(Of Func(Of T, Boolean))(logicalExpression, New ParameterExpression() {parameter})
        End Function

        ''' <summary>
        ''' A bag does not check for duplicates, so adding the same notification twice keeps both.
        ''' </summary>
        Public Sub AddAfterSaveChangesNotification(aNotification As MessageDispatcher.NotficationMessage)
            AfterSaveChangesNotifications.Add(aNotification)
        End Sub

        ''' <summary>
        ''' Reads the field directly, so a count taken before anything was added returns 0 without
        ''' creating the bag.
        ''' </summary>
        Public Function AfterSaveChangesNotificationCount() As Integer
            If mAfterSaveChangesNotifications Is Nothing Then
                Return 0
            End If
            Return AfterSaveChangesNotifications.Count
        End Function

        ''' <summary>
        ''' The returned list is a new copy, so later adds do not appear in it. A bag has no fixed
        ''' order, so the list may not follow insertion order.
        ''' </summary>
        Public Function GetAfterSaveChangesNotifications() As IReadOnlyCollection(Of MessageDispatcher.NotficationMessage)
            Return AfterSaveChangesNotifications.ToList()
        End Function

        Private ReadOnly Property AfterSaveChangesNotifications() As ConcurrentBag(Of MessageDispatcher.NotficationMessage)
            Get
                If mAfterSaveChangesNotifications Is Nothing Then
                    ' The new bag is stored only if the field is still Nothing. When two threads
                    ' race, one bag wins and the other is dropped, and both threads return the
                    ' winner from the field.
                    Interlocked.CompareExchange(mAfterSaveChangesNotifications, New ConcurrentBag(Of MessageDispatcher.NotficationMessage), Nothing)
                End If
                Return mAfterSaveChangesNotifications
            End Get
        End Property

    End Class
End Namespace
