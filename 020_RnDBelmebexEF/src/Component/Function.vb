' Reads, creates and saves component function records through the session's context, exchanging
' them with callers as ComponentFunctionDTO objects. GetHeaders lists the records sorted by
' description, CreateFunction builds an unsaved DTO from the configured default lifecycle, and
' GetFull loads one record together with its translations. UpdateFunction compares the new DTO
' against the old one and either inserts or updates the record through the private helpers, then
' writes any translation changes. No SaveChanges call appears in these methods, so they only alter
' entities the context tracks.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex.Component
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects

Namespace Component
Public Class [Function]
    Inherits BusinessObject
    Implements IFunction
    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Public Function GetHeaders() As System.Linq.IQueryable(Of ComponentFunctionDTO) Implements IFunction.GetHeaders
        Return Session.Context.RndvFn.OrderBy(Function(x) x.DESCRIPTION).Select(CustomMapper.RndvFn_Dto).AsQueryable
    End Function

    Public Sub UpdateFunction(ByVal aNewFunction As ComponentFunctionDTO,
                              ByVal aOldFunction As ComponentFunctionDTO) Implements IFunction.UpdateFunction

        Dim lComparer = CompareObjectsUtils.GetObjectComparer(GetType(ComponentFunctionDTO))

        Dim lInsert As Boolean = False
        ' An ID of zero marks a function that has not been stored yet. It gets a new number from
        ' the RndvFn sequence and counts as an insert, so the read-only check below is skipped.
        If aNewFunction.ID.Value = 0 Then
            aNewFunction.ID = SequenceGenerator.GetSequence(Of RndvFn)()

            lInsert = True
        End If

        If Not lInsert Then
            ' If no record matches the old ID, control falls through to the general update path.
            Dim lExistingFn = Session.Context.RndvFn.Where(Function(lFn) lFn.FN = aOldFunction.ID).SingleOrDefault
            If lExistingFn IsNot Nothing Then
                ' A record whose ALLOW_MODIFY is not YES accepts only translation changes. A
                ' translation difference is saved and the record is marked untransferred, while no
                ' difference raises ReadOnlyItem. Either way the method returns here, so any field
                ' changes in the DTO are dropped.
                If Not lExistingFn.ALLOW_MODIFY = AllowModify.YES Then
                    Dim lTranslations As ComparisonResult = lComparer.Compare(aNewFunction.Translations, aOldFunction.Translations)
                    'only translations could be updated
                    If lTranslations.Differences.Any Then
                        MultiLanguage.UpdateTranslations(aNewFunction)

                        lExistingFn.TRANSFERRED = NullableBool.False
                        lExistingFn.LAST_MODIFIED = DateTimeOffset.UtcNow
                    Else
                        Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
                    End If
                    Exit Sub
                End If
            End If
        End If


        ' Any difference between the two DTOs goes to UpdateFunctionRecord, which decides between
        ' insert and update by whether the new ID is already stored.
        Dim lObjectData As ComparisonResult = lComparer.Compare(aNewFunction, aOldFunction)

        If lObjectData.Differences.Any Then
            UpdateFunctionRecord(aNewFunction, lObjectData, aOldFunction)
        End If

        Dim lTranslations2 As ComparisonResult = lComparer.Compare(aNewFunction.Translations, aOldFunction.Translations)
        ' On insert, translations are written even when unchanged. FindFast is expected to return
        ' the record here, including one added earlier in this call.
        If lTranslations2.Differences.Any OrElse lInsert Then
            Dim lFunction = Session.Context.RndvFn.FindFast(Session.Context, aNewFunction.ID)
            'insert straight
            MultiLanguage.UpdateTranslations(aNewFunction)

            lFunction.TRANSFERRED = NullableBool.False
            lFunction.LAST_MODIFIED = DateTimeOffset.UtcNow
        End If

    End Sub

    Public Function CreateFunction() As ComponentFunctionDTO Implements IFunction.CreateFunction
        ' Lookup chain: the ComponentFunction default row gives DEF_LC and LOG_HS. The lifecycle's
        ' transition out of DocumentPrepare gives the starting status, whose row supplies ACTIVE
        ' and ALLOW_MODIFY. The active lifecycle row gives VERSION and DESCRIPTION. Each lookup
        ' must find a row, because every result is dereferenced without a check.
        Dim DefaultObjects = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = ObjectType.ComponentFunction).Select(Function(lDef) lDef).FirstOrDefault
        Dim InitialTransition = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = DefaultObjects.DEF_LC AndAlso lSs.SS_FROM = CmpStatus.DocumentPrepare).Select(Function(lSs) lSs).FirstOrDefault
        Dim lSt = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = InitialTransition.SS_FROM).Select(Function(lFlags) lFlags).FirstOrDefault
        Dim lLifeCycleItem = Session.Context.RndvLc.Where(Function(lLifeCycle) lLifeCycle.LC = DefaultObjects.DEF_LC And lLifeCycle.ACTIVE = NullableBool.True).Select(Function(lLifeCycle) lLifeCycle).FirstOrDefault

        CreateFunction = New ComponentFunctionDTO
        Dim lFunction As New RndvFn
        ' FN 0 makes UpdateFunction treat this DTO as new and assign a sequence ID when it is
        ' saved.
        lFunction.FN = 0
        lFunction.ACTIVE = lSt.ACTIVE
        lFunction.ALLOW_MODIFY = lSt.ALLOW_MODIFY
        lFunction.SS = lSt.SS
        lFunction.LC = DefaultObjects.DEF_LC
        lFunction.LC_VERSION = lLifeCycleItem.VERSION
        lFunction.LOG_HS = DefaultObjects.LOG_HS

        CustomMapper.Map(lFunction, CreateFunction)

        CreateFunction.LifeCycleDescription = lLifeCycleItem.DESCRIPTION

    End Function

    Public Function GetFull(ByVal id As Decimal) As ComponentFunctionDTO _
        Implements IFunction.GetFull

        ' An unknown id returns Nothing. Translations and localizable properties are read from the
        ' already mapped DTO, so the mapping has to happen first.
        Dim lFunction = Session.Context.RndvFn.FindFast(Session.Context, id)

        If lFunction IsNot Nothing Then
            GetFull = New ComponentFunctionDTO
            CustomMapper.Map(lFunction, GetFull)

            GetFull.Translations =
                MultiLanguage.GetTranslations(GetFull)

            GetFull.LocalizableProperties =
                MultiLanguage.GetProperties(GetFull)
        Else
            GetFull = Nothing
        End If

    End Function

#Region "Private methods"

    ''' <summary>
    ''' When the new ID is not stored, an old ID of zero gives a plain FUNCTION_I insert. Any other
    ''' old ID is passed on, so the insert is audited with FUNCTION_C and a description built from
    ''' the old record.
    ''' </summary>
    Private Sub UpdateFunctionRecord(ByVal aNewFunction As ComponentFunctionDTO,
                                  ByVal aComparisonResult As ComparisonResult,
                                  ByVal aOldFunction As ComponentFunctionDTO)

        Dim lExistingFunction = Session.Context.RndvFn.FindFast(Session.Context, aNewFunction.ID)
        If lExistingFunction Is Nothing Then
            If aOldFunction.ID = Decimal.Zero Then
                InsertFunction(aNewFunction)
            Else
                InsertFunction(aNewFunction, aOldFunction)
            End If
        Else
            UpdateFunction(lExistingFunction, aComparisonResult)
        End If

    End Sub

    ''' <summary>
    ''' The tracked entity is mapped to a DTO, only the compared differences are applied to it, and
    ''' the result is mapped back. Fields the caller did not change therefore keep the stored values
    ''' rather than the old DTO's values.
    ''' </summary>
    Private Sub UpdateFunction(ByVal aFunction As RndvFn, ByVal aComparisonResult As ComparisonResult)
        Dim lFunction = New ComponentFunctionDTO
        CustomMapper.Map(aFunction, lFunction)
        aComparisonResult.SetObjectDifferenceOnly(lFunction)
        CustomMapper.Map(lFunction, aFunction)
        aFunction.TRANSFERRED = NullableBool.False
        aFunction.LAST_MODIFIED = DateTimeOffset.UtcNow
        aFunction.WHAT = What.FUNCTION_U.ToString()
        Session.Context.Entry(aFunction).CurrentValues.SetValues(aFunction)
    End Sub

    Private Sub InsertFunction(ByVal aNewFunction As ComponentFunctionDTO,
                               Optional ByVal aOldFunction As ComponentFunctionDTO = Nothing)

        Dim FunctionRecord As New RndvFn
        CustomMapper.Map(aNewFunction, FunctionRecord)

        Dim DefaultObjects = Session.Context.RndvObjects.Where(Function(lDef) lDef.OBJECT = ObjectType.ComponentFunction).Select(Function(lDef) lDef).FirstOrDefault
        Dim InitialTransition = Session.Context.RndvLcTr.Where(Function(lSs) lSs.LC = DefaultObjects.DEF_LC AndAlso lSs.SS_FROM = CmpStatus.DocumentPrepare).Select(Function(lSs) lSs).FirstOrDefault
        Dim lSt = Session.Context.RndvSs.Where(Function(lFlags) lFlags.SS = InitialTransition.SS_FROM).Select(Function(lFlags) lFlags).FirstOrDefault
        ' A new record takes its status flags from the lifecycle's starting status, which
        ' overrides whatever the incoming DTO carried.
        FunctionRecord.ALLOW_MODIFY = lSt.ALLOW_MODIFY
        FunctionRecord.ACTIVE = lSt.ACTIVE
        FunctionRecord.SS = lSt.SS
        If aOldFunction Is Nothing Then
            FunctionRecord.WHAT = What.FUNCTION_I.ToString()
        Else
            Dim lOldFunction As New RndvFn
            CustomMapper.Map(aOldFunction, lOldFunction)
            FunctionRecord.WHAT = What.FUNCTION_C.ToString()
            FunctionRecord.SetAuditWhatDescription(FunctionRecord.WHAT, Session, lOldFunction, Nothing)
        End If

        'check for unique short description
        If Session.Context.RndvFn.Where(Function(lFn) lFn.SHORT_DESC.ToLower = FunctionRecord.SHORT_DESC.ToLower AndAlso lFn.FN <> FunctionRecord.FN).Select(Function(lFn) lFn).Any Then
            ' The check ignores case, so "Pump" clashes with a stored "PUMP", and it skips rows
            ' with the record's own FN.
            Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
        End If

        FunctionRecord.LAST_MODIFIED = DateTimeOffset.UtcNow
        ' LOG_HS is forced to True on insert, whereas CreateFunction takes it from the default
        ' object row.
        FunctionRecord.LOG_HS = NullableBool.True
        Session.Context.RndvFn.AddFast(Session.Context, FunctionRecord)
    End Sub

#End Region

End Class
End Namespace
