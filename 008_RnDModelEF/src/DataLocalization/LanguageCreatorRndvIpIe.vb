' Looks up a translated value for an info-element property and writes it onto a language entity.
' OverridePropertyValue resolves the referenced RndvIe definition. For list-type lookups it then
' finds the matching RndvIeList row and that row's RndvIeListLang text for the requested language.
' Each lookup tries the context's Local tracked entities before going to the database. The
' database query for list rows uses one expression tree, built on first use, whose operands read
' fields of a shared ExpressionHelper, so SetupExpression, the query and ClearExpression must run
' in that order on each call.
Imports System.Reflection
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.Common.Interfaces
Imports LorriVio.Logger
Imports RnD.Common.ExtensionMethods
Imports System.Data.Entity.Validation
Imports RnD.Common.Enums

Namespace DataLocalization
    Friend Class LanguageCreatorRndvIpIe

        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(LanguageCreatorRndvIpIe))

        Private Property RnDConnection As RnDConnection

        Private NotInheritable Class ExpressionHelper
            Public RndvIeListIEVersion As RndvIeList
            Public RndvIe As RndvIe
            Public RndvIpIe As RndvIpIe
        End Class

        ''' <summary>
        ''' Cached once for the type and bound with non-public flags, so VALUE_MAIN can be read from
        ''' tracked entities even if it is not public; the expression tree binds the same property
        ''' the same way.
        ''' </summary>
        Private Shared ReadOnly lRndvIeListValueMainProp As PropertyInfo = GetType(RndvIeList).[GetProperty]("VALUE_MAIN", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)

        Public Sub New(ByVal aRnDConnection As RnDConnection)
            Me.RnDConnection = aRnDConnection
        End Sub

        ''' <summary>
        ''' Returns True only when a translation was found and written into the property named by
        ''' keyValuePair.Key; the pair's Value is not used here. A missing definition, list row or
        ''' language row, or a lookup type other than List, yields False.
        ''' </summary>
        Public Function OverridePropertyValue(ByVal aLanguageId As Decimal, ByVal keyValuePair As KeyValuePair(Of PropertyInfo, PropertyInfo), ByVal aRndvIpIe As RndvIpIe, ByVal aDestination As ILanguageEntity) As Boolean
            Dim lRndvIe As RndvIe = Nothing
            ' IE_VERSION -1 selects the active definition, and a positive value selects that exact
            ' version, e.g. 3 matches VERSION = 3. Nothing, 0 or another negative leaves lRndvIe
            ' Nothing, which falls through to the error log. AsEnumerable brings rows into memory
            ' and filters them there.
            If aRndvIpIe.IE_VERSION = -1 Then
                lRndvIe = Me.RnDConnection.RndvIe.Local.SingleOrDefault(Function(x) x.ID = aRndvIpIe.IE AndAlso x.ACTIVE = NullableBool.TRUE)
                If lRndvIe Is Nothing Then
                    lRndvIe = Me.RnDConnection.RndvIe.AsEnumerable().SingleOrDefault(Function(x) x.ID = aRndvIpIe.IE AndAlso x.ACTIVE = NullableBool.TRUE)
                End If
            ElseIf aRndvIpIe.IE_VERSION.HasValue Then
                If aRndvIpIe.IE_VERSION > 0 Then
                    lRndvIe = Me.RnDConnection.RndvIe.Local.SingleOrDefault(Function(x) x.ID = aRndvIpIe.IE AndAlso x.VERSION = aRndvIpIe.IE_VERSION.Value)
                    If lRndvIe Is Nothing Then
                        lRndvIe = Me.RnDConnection.RndvIe.AsEnumerable().SingleOrDefault(Function(x) x.ID = aRndvIpIe.IE AndAlso x.VERSION = aRndvIpIe.IE_VERSION.Value)
                    End If
                End If
            End If
            If lRndvIe Is Nothing Then
                Log.[Error](String.Format("The InFoFieldDefinition with ID: {0} and Version: {1} was not found!", aRndvIpIe.IE, aRndvIpIe.IE_VERSION))
                Return False
            End If

            Select Case lRndvIe.LOOK_UP_PTR_IE
                Case LookUpPtrIE.List
                    Dim lRndvIeList As RndvIeList
                    ' Tracked entries are checked first, with VALUE_MAIN read through the cached
                    ' PropertyInfo.
                    lRndvIeList = Me.RnDConnection.RndvIeList.Local.FirstOrDefault(Function(x) x.IE = lRndvIe.ID AndAlso x.VERSION = lRndvIe.VERSION AndAlso CStr(lRndvIeListValueMainProp.GetValue(x)) = aRndvIpIe.IEVALUE)
                    If lRndvIeList Is Nothing Then
                        ' Writes the current definition and item into the helper that the
                        ' expression reads, so the same tree is reused across calls with fresh
                        ' values.
                        SetupExpression(lRndvIe, aRndvIpIe)
                        lRndvIeList = Me.RnDConnection.RndvIeList.FirstOrDefault(lExpression)
                        ' Releases the entity references the helper held for this query.
                        ClearExpression()
                    End If
                    If lRndvIeList Is Nothing Then
                        Return False
                    End If
                    ' SingleOrDefault throws if more than one translation exists for the language.
                    Dim lRndvIeListLang = lRndvIeList.RndvIeListLang.SingleOrDefault(Function(x) x.LANG_ID = aLanguageId)
                    If lRndvIeListLang Is Nothing Then
                        Return False
                    End If

                    keyValuePair.Key.SetValue(aDestination, lRndvIeListLang.VALUE)
                    Return True
            End Select
            Return False
        End Function

        Private Sub ClearExpression()
            lExprParams.RndvIe = Nothing
            lExprParams.RndvIpIe = Nothing
        End Sub

        ''' <summary>
        ''' Built lazily by SetupExpression and kept for the lifetime of the instance.
        ''' </summary>
        Private lExpression As Expression(Of Func(Of RndvIeList, Boolean))

        Private Sub SetupExpression(ByVal aRndvIe As RndvIe, ByVal aRndvIpIe As RndvIpIe)
            If (lExpression Is Nothing) Then lExpression = InitSearchExpr()
            lExprParams.RndvIe = aRndvIe
            lExprParams.RndvIpIe = aRndvIpIe
        End Sub

        ''' <summary>
        ''' Builds x =&gt; x.IE = helper.RndvIe.IE AndAlso x.VERSION = helper.RndvIe.VERSION AndAlso
        ''' x.VALUE_MAIN = helper.RndvIpIe.IEVALUE. The helper is embedded as a constant and its
        ''' fields are accessed as members, so each evaluation reads whatever the fields hold at
        ''' query time.
        ''' </summary>
        Private Function InitSearchExpr() As Expression(Of Func(Of RndvIeList, Boolean))
            Dim xParam = Expression.Parameter(GetType(RndvIeList), "x")
            Dim lRndvIeListType = GetType(RndvIeList)
            Dim lRndvIeType = GetType(RndvIe)

            Dim lExprParamsType = GetType(ExpressionHelper)
            Dim lRndvIePtr As MemberExpression = Expression.Field(Expression.Constant(lExprParams, lExprParamsType), lExprParamsType.GetField("RndvIe"))
            Dim lRndvIpIePtr As MemberExpression = Expression.Field(Expression.Constant(lExprParams, lExprParamsType), lExprParamsType.GetField("RndvIpIe"))

            Dim lBinEpr_IDx = Expression.Equal(Expression.[Property](xParam, lRndvIeListType.[GetProperty]("IE").GetGetMethod()), Expression.[Property](lRndvIePtr, lRndvIeType.[GetProperty]("IE").GetGetMethod()))
            Dim lBinEpr_VERSION = Expression.Equal(Expression.[Property](xParam, lRndvIeListType.[GetProperty]("VERSION").GetGetMethod()), Expression.[Property](lRndvIePtr, lRndvIeType.[GetProperty]("VERSION").GetGetMethod()))
            Dim lBinEpr_IEVALUE = Expression.Equal(Expression.[Property](xParam, lRndvIeListType.[GetProperty]("VALUE_MAIN", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetMethod), Expression.[Property](lRndvIpIePtr, GetType(RndvIpIe).[GetProperty]("IEVALUE").GetGetMethod()))
            Dim lExpr As Expression(Of Func(Of RndvIeList, Boolean)) = Expression.Lambda(Of Func(Of RndvIeList, Boolean))(Expression.AndAlso(Expression.AndAlso(lBinEpr_IDx, lBinEpr_VERSION), lBinEpr_IEVALUE), xParam)
            Return lExpr
        End Function

        ''' <summary>
        ''' ReadOnly keeps this the same object the expression tree captured. Replacing it would
        ''' leave the expression reading the old instance.
        ''' </summary>
        Private ReadOnly lExprParams As ExpressionHelper = New ExpressionHelper()
    End Class

End Namespace
