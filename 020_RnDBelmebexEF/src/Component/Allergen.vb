' Allergen records are read, filtered, created and saved through the session's entity context, and
' CustomMapper maps them to and from AllergenDTO. Saves go through the public UpdateAllergen,
' which compares the new DTO with the old one. From there it either assigns a sequence ID and
' inserts, copies only the changed fields onto the stored row, or lets only translations change
' when the row does not allow modification. CreateAllergen returns an unsaved DTO with AL 0,
' filled from the allergen object definition, its default status and its active lifecycle. Writes
' stamp TRANSFERRED and a UTC LAST_MODIFIED.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Belmebex.Component
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Component
''' <summary>
''' Every query and write goes through the Session handed to the constructor.
''' </summary>
Public Class Allergen
  Inherits BusinessObject

  Implements IAllergen

  Public Sub New(ByVal aSession As ISession(Of RnDConnection))
    MyBase.New(aSession)
  End Sub

  Public Function GetHeaders() As IQueryable(Of AllergenDTO) Implements IAllergen.GetHeaders

    ' Inactive allergens are included here, unlike in GetFilteredHeaders.
    Return (From lAl In Session.Context.RndvAl
            Order By lAl.DESCRIPTION).Select(CustomMapper.RndvAl_Dto).AsQueryable()

  End Function

  Public Function GetFilteredHeaders(aFilter As String, aSkip As Integer, aTake As Integer) As IQueryable(Of AllergenDTO) Implements IAllergen.GetFilteredHeaders

    ' A null or empty filter becomes "", which every string contains, so all active allergens
    ' match. Both sides are lowercased so the match ignores case.
    Dim boundFilter As String = If(String.IsNullOrEmpty(aFilter), "", aFilter).ToLower()

    ' Sorting comes before Skip and Take, so pages follow description order. For example, aSkip 20
    ' and aTake 10 return the 21st to 30th matching active allergens.
    Dim retval = (From lAl In Session.Context.RndvAl
                  Where lAl.ACTIVE = NullableBool.True
                  Order By lAl.DESCRIPTION
                  Select lAl).Select(CustomMapper.RndvAl_Dto).Where(Function(x) x.ShortDescription.ToLower().Contains(boundFilter) OrElse x.Description.ToLower().Contains(boundFilter)).Skip(aSkip).Take(aTake)
    Return retval

  End Function


  Public Sub UpdateAllergen(aNewAllergen As AllergenDTO, aOldAllergen As AllergenDTO) Implements IAllergen.UpdateAllergen

    ' One comparer serves both the whole-DTO comparison and the Translations-only comparisons.
    Dim lComparisonConfig As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(AllergenDTO))
    Dim lShouldInsert As Boolean = False

    ' An ID of 0 marks a new allergen. It takes the next RndvAl sequence value, so every later
    ' step works with the real key.
    If aNewAllergen.ID.Value = 0 Then

      aNewAllergen.ID = Me.SequenceGenerator.GetSequence(Of RndvAl)()
      lShouldInsert = True

    End If

    If Not lShouldInsert Then

      ' The stored row is found by the old DTO's ID, not the new one.
      Dim lAl As RndvAl = (From lAl2 In Session.Context.RndvAl Where lAl2.AL = aOldAllergen.ID).SingleOrDefault

      If lAl IsNot Nothing Then

        ' A row that does not allow modification accepts only translation changes. If translations
        ' differ, they are written. If not, ReadOnlyItem is thrown. Either way, the field
        ' comparison below is never reached.
        If lAl.ALLOW_MODIFY <> AllowModify.Yes Then

          Dim lTranslationResult As ComparisonResult = lComparisonConfig.Compare(aNewAllergen.Translations, aOldAllergen.Translations)

          If lTranslationResult.Differences.Any Then

            MultiLanguage.UpdateTranslations(aNewAllergen)

            lAl.TRANSFERRED = NullableBool.True
            lAl.LAST_MODIFIED = DateTime.UtcNow

          Else

            Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))

          End If

          '-- first only translations can be updated
          Exit Sub

        End If

      End If

    End If


    ' For a new allergen, the freshly assigned ID differs from the old ID of 0. So differences
    ' always exist, and UpdateAllergenRecord finds no row and inserts.
    Dim lResult As ComparisonResult = lComparisonConfig.Compare(aNewAllergen, aOldAllergen)

    If lResult.Differences.Any Then

      UpdateAllergenRecord(aNewAllergen, lResult, aOldAllergen)

    End If

    Dim lTranslationRes As ComparisonResult = lComparisonConfig.Compare(aNewAllergen.Translations, aOldAllergen.Translations)

    ' A new allergen always has its translations written, even if none changed.
    If lTranslationRes.Differences.Any OrElse lShouldInsert Then

      ' The row is loaded again by the new ID so it can be stamped after the translations are
      ' written.
      Dim lAllergenDB = Session.Context.RndvAl.FindFast(Session.Context, aNewAllergen.ID)

      MultiLanguage.UpdateTranslations(aNewAllergen)

      lAllergenDB.TRANSFERRED = NullableBool.True
      lAllergenDB.LAST_MODIFIED = DateTime.UtcNow

    End If


  End Sub

  Public Function CreateAllergen() As AllergenDTO Implements IAllergen.CreateAllergen

    Dim lDef As RndvObjects
    Dim lSs As RndvLcTr
    Dim lFlags As RndvSs
    Dim lLifeCycle As RndvLc
    Dim lRetval As New AllergenDTO
    Dim lToBeInserted As New RndvAl

    ' These lookups take the default lifecycle of the allergen definition, its transition from the
    ' fixed source status, that status's flags and the active lifecycle version. InsertAllergen
    ' repeats the first three.
    lDef = (From lDef2 In Session.Context.RndvObjects Where lDef2.OBJECT = ObjectType.Allergen Select lDef2).FirstOrDefault()
    lSs = (From lSs2 In Session.Context.RndvLcTr Where lSs2.LC = lDef.DEF_LC AndAlso lSs2.SS_FROM = 1000006 Select lSs2).FirstOrDefault()
    lFlags = (From lFlags2 In Session.Context.RndvSs Where lFlags2.SS = lSs.SS_FROM Select lFlags2).FirstOrDefault()
    lLifeCycle = (From lLifeCycle2 In Session.Context.RndvLc Where lLifeCycle2.LC = lDef.DEF_LC And lLifeCycle2.ACTIVE = NullableBool.True Select lLifeCycle2).FirstOrDefault()


    ' AL stays 0, so the returned DTO is not an existing record.
    lToBeInserted.AL = 0
    lToBeInserted.ACTIVE = lFlags.ACTIVE
    lToBeInserted.ALLOW_MODIFY = lFlags.ALLOW_MODIFY
    lToBeInserted.SS = lFlags.SS
    lToBeInserted.LC = lDef.DEF_LC
    lToBeInserted.LC_VERSION = lLifeCycle.VERSION
    lToBeInserted.LOG_HS = lDef.LOG_HS
    CustomMapper.Map(lToBeInserted, lRetval)
    lRetval.LifeCycleDescription = lLifeCycle.DESCRIPTION

    Return lRetval

  End Function

  Public Overloads Function GetFull(id As Decimal) As AllergenDTO Implements IAllergen.GetFull

    ' Returns Nothing when no row has this ID.
    Return GetAllergen(Session.Context.RndvAl.FindFast(Session.Context, id))

  End Function

  Public Overloads Function GetFull(shortDescription As String) As AllergenDTO Implements IAllergen.GetFull

    Dim lDataToFind As RndvAl

    ' The match is exact and case-sensitive; if several rows match, the first is taken.
    lDataToFind = Session.Context.RndvAl.FirstOrDefault(Function(x) x.SHORT_DESC = shortDescription)

    Return GetAllergen(lDataToFind)

  End Function

  Private Function GetAllergen(aAllergen As RndvAl) As AllergenDTO

    If aAllergen Is Nothing Then

      Return Nothing

    Else

      Dim lRet As New AllergenDTO()

      CustomMapper.Map(aAllergen, lRet)

      ' Translations and localizable properties are fetched after mapping, because both are looked
      ' up from the mapped DTO.
      lRet.Translations = MultiLanguage.GetTranslations(lRet)
      lRet.LocalizableProperties = MultiLanguage.GetProperties(lRet)

      Return lRet

    End If

  End Function

  Private Sub UpdateAllergenRecord(aNewAllergen As AllergenDTO, aComparisonResult As ComparisonResult, aOldAllergen As AllergenDTO)

    Dim lAllergen As RndvAl

    ' No row under the new ID means an insert. An old ID of 0 means a plain insert, and any other
    ' old ID means a copy of the old allergen.
    lAllergen = Session.Context.RndvAl.FindFast(Session.Context, aNewAllergen.ID)

    If lAllergen Is Nothing Then

      If aOldAllergen.ID = 0 Then

        '--- insert allergen
        InsertAllergen(aNewAllergen)

      Else

        '--- copy allergen
        InsertAllergen(aNewAllergen, aOldAllergen)

      End If

    Else

      UpdateAllergen(lAllergen, aComparisonResult)

    End If


  End Sub

  ''' <summary>
  ''' A DTO mapped from the stored row receives only the fields named in the comparison result and
  ''' is then mapped back. Fields without differences keep their database values.
  ''' </summary>
  Private Sub UpdateAllergen(aAllergen As RndvAl, aComparisonResult As ComparisonResult)

    Dim lAllergen1 = New AllergenDTO()

    '--- For comparison / history purposes
    CustomMapper.Map(aAllergen, lAllergen1)

    '--- transfer difference only
    SetObjectDifferenceOnly(aComparisonResult, lAllergen1)

    CustomMapper.Map(lAllergen1, aAllergen)

    aAllergen.TRANSFERRED = NullableBool.True
    aAllergen.LAST_MODIFIED = DateTime.UtcNow
    aAllergen.WHAT = What.Update.ToString()

    Session.Context.Entry(aAllergen).CurrentValues.SetValues(aAllergen)

  End Sub

  ''' <param name="aNewAllergen">Allergen to add</param>
  ''' <param name="aOldAllergen">null if inserting</param>
  Private Sub InsertAllergen(aNewAllergen As AllergenDTO, Optional aOldAllergen As AllergenDTO = Nothing)

    Dim lToBeInserted As New RndvAl
    Dim lDef As RndvObjects
    Dim lSs As RndvLcTr
    Dim lFlags As RndvSs
    Dim lNewVersion As Decimal
    Dim lAlreadyPresent As IQueryable(Of RndvAl)

    ' The DTO is mapped first, so the status flags set next overwrite whatever ACTIVE,
    ' ALLOW_MODIFY and SS it carried.
    CustomMapper.Map(aNewAllergen, lToBeInserted)

    lDef = (From lDef2 In Session.Context.RndvObjects Where lDef2.OBJECT = ObjectType.Allergen Select lDef2).FirstOrDefault()
    lSs = (From lSs2 In Session.Context.RndvLcTr Where lSs2.LC = lDef.DEF_LC AndAlso lSs2.SS_FROM = 1000006 Select lSs2).FirstOrDefault()
    lFlags = (From lFlags2 In Session.Context.RndvSs Where lFlags2.SS = lSs.SS_FROM Select lFlags2).FirstOrDefault()


    lToBeInserted.ALLOW_MODIFY = lFlags.ALLOW_MODIFY
    lToBeInserted.ACTIVE = lFlags.ACTIVE
    lToBeInserted.SS = lFlags.SS

    '--- Only one version of the allergen is active
    lNewVersion = VersionValidator.GetActiveVersion(Of RndvLc)(lToBeInserted.LC, Decimal.MinusOne)

    lToBeInserted.LC_VERSION = lNewVersion

    If aOldAllergen Is Nothing Then
      '---insert: always set to WHAT = 38 
      lToBeInserted.WHAT = What.Insert.ToString()

    Else
      '--copy paste insert
      Dim lOldAllergen As New RndvAl()
      CustomMapper.Map(aOldAllergen, lOldAllergen)
      lToBeInserted.WHAT = What.Copy.ToString()
      ' A copy records an audit description that refers to the source allergen, mapped into an
      ' entity for this call.
      SetAuditWhatDescription(lToBeInserted, lToBeInserted.WHAT, Session, lOldAllergen)

    End If

    ' Short descriptions must be unique regardless of case, ignoring the row with the same AL. For
    ' example, inserting "Milk" when "MILK" exists throws SameObjectShortDesc.
    lAlreadyPresent = From lAl In Session.Context.RndvAl Where lAl.SHORT_DESC.ToLower() = lToBeInserted.SHORT_DESC.ToLower() AndAlso lAl.AL <> lToBeInserted.AL Select lAl

    If lAlreadyPresent.Any Then
      Throw New BusinessException(GetTranslatedException("SameObjectShortDesc"))
    End If


    lToBeInserted.LAST_MODIFIED = DateTime.UtcNow
    ' Inserts always get LOG_HS False, whereas CreateAllergen takes LOG_HS from the object
    ' definition.
    lToBeInserted.LOG_HS = NullableBool.False

    ' The row is only added to the context; nothing in this class saves the context.
    Session.Context.RndvAl.AddFast(Session.Context, lToBeInserted)

  End Sub


End Class

End Namespace
