Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Specification
    ''' <summary>
    ''' The members of Specification that its other parts call: the layout's additional columns
    ''' added to the specification projection (as Material, Workflow and Requests add theirs), the
    ''' translation filter of Copy and the approval configuration of a specification version.
    ''' </summary>
    Partial Public Class Specification

        ''' <summary>
        ''' Returns at once on an empty id collection, so the mapping keeps whatever Attributes the
        ''' base projection sets; a Nothing collection throws on Count. Otherwise each header gets
        ''' only the attribute rows whose AU is in the collection, ordered by VALUE rather than by
        ''' AUSEQ.
        ''' </summary>
        Private Sub MapAttributesFromLayout(aAttributeIds As ICollection(Of Decimal), ByRef aMapping As Expression(Of Func(Of RndvSp, SpecificationFullDTO)))
            If aAttributeIds.Count = 0 Then Return
            ' The id collection is captured inside the expression tree, so the filter becomes part
            ' of the single query that GetHeaders runs through DynamicQueryHelper, not a filter
            ' over loaded rows.
            Dim lMapping As Expression(Of Func(Of RndvSp, SpecificationFullDTO)) =
                Function(aSource) New SpecificationFullDTO With {
                    .Attributes = aSource.RndvSpAu.Where(Function(au) aAttributeIds.Contains(au.AU)).OrderBy(Function(au) au.VALUE).Select(Function(au) New AttributeDTO With {
                        .ParentId = aSource.SP,
                        .ParentVersion = aSource.SP_VERSION,
                        .ID = au.AU,
                        .ObjectVersion = au.AU_VERSION,
                        .Value = au.VALUE,
                        .Sequence = au.AUSEQ,
                        .Description = au.RndvAu.DESCRIPTION,
                        .ShortDescription = au.RndvAu.SHORT_DESC
                    })
                }
            ' Because aMapping is ByRef, the caller's projection is replaced by the combined one,
            ' and the next Map call in GetHeaders builds on this result.
            aMapping = BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(aMapping, lMapping)
        End Sub

        ''' <summary>
        ''' Same pattern as the attribute mapping: no ids leaves the projection untouched. Rows are
        ''' ordered by IIVALUE. GetHeaders later gives each mapped info field a new empty ValueList,
        ''' so no value list is built here.
        ''' </summary>
        Private Sub MapInfoFieldsFromLayout(aInfoFieldIds As ICollection(Of Decimal), ByRef aMapping As Expression(Of Func(Of RndvSp, SpecificationFullDTO)))
            If aInfoFieldIds.Count = 0 Then Return
            Dim lMapping As Expression(Of Func(Of RndvSp, SpecificationFullDTO)) =
                Function(aSource) New SpecificationFullDTO With {
                    .InfoFields = aSource.RndvSpIi.Where(Function(ie) aInfoFieldIds.Contains(ie.II)).OrderBy(Function(ie) ie.IIVALUE).Select(Function(ie) New InfoFieldDTO With {
                        .ParentId = aSource.SP,
                        .ParentVersion = aSource.SP_VERSION,
                        .ID = ie.II,
                        .ObjectVersion = ie.IE_VERSION,
                        .ShortDescription = ie.II_SHORT_DESC,
                        .IsProtected = ie.IS_PROTECTED,
                        .DisplayType = ie.DSP_TP,
                        .InfoFieldValue = ie.IIVALUE,
                        .InfoFieldValueF = ie.IIVALUEF,
                        .Format = ie.RndvIe.FORMAT,
                        .InfoFieldNodeNumber = ie.IINODE,
                        .InfoCardNodeNumber = ie.ICNODE,
                        .InfoCard = ie.IC,
                        .Identifier = ie.IDENTIFIER,
                        .CalculationFormula = ie.CALC_FORMULA
                    })
                }
            ' The combined projection replaces the caller's through the ByRef parameter.
            aMapping = BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(aMapping, lMapping)
        End Sub

        ''' <summary>
        ''' Any material column of the layout brings the specification's material header.
        ''' </summary>
        Private Sub MapMaterialFromLayout(aMaterialProperties As ICollection(Of String), ByRef aMapping As Expression(Of Func(Of RndvSp, SpecificationFullDTO)))
            ' Only the count of requested material properties matters, not which ones: a layout
            ' asking just for the material description still gets all eleven material fields
            ' below.
            If aMaterialProperties.Count = 0 Then Return
            Dim lMapping As Expression(Of Func(Of RndvSp, SpecificationFullDTO)) =
                Function(aSource) New SpecificationFullDTO With {
                    .Material = New MaterialDTO With {
                        .ID = aSource.RndvSpContext.RndvMaterial.MA,
                        .MaterialValue = aSource.RndvSpContext.RndvMaterial.MA_VALUE,
                        .Description = aSource.RndvSpContext.RndvMaterial.DESCRIPTION,
                        .BaseUom = aSource.RndvSpContext.RndvMaterial.BASE_UOM,
                        .MaterialSource = aSource.RndvSpContext.RndvMaterial.MA_SOURCE,
                        .BaseConvFactor = aSource.RndvSpContext.RndvMaterial.BASE_CONV_FACTOR,
                        .BaseToUnit = aSource.RndvSpContext.RndvMaterial.BASE_TO_UNIT,
                        .DateImported = aSource.RndvSpContext.RndvMaterial.DATE_IMPORTED,
                        .IsActive = aSource.RndvSpContext.RndvMaterial.ACTIVE,
                        .LogHistory = aSource.RndvSpContext.RndvMaterial.LOG_HS,
                        .BaseQuantity = aSource.RndvSpContext.RndvMaterial.BASE_QUANTITY
                    }
                }
            ' The combined projection replaces the caller's through the ByRef parameter.
            aMapping = BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(aMapping, lMapping)
        End Sub

        ''' <summary>
        ''' Unlike the specification attributes, ParentId here is the material id (au.MA) and
        ''' ParentVersion is not set, because these rows hang off the material reached through the
        ''' specification's context.
        ''' </summary>
        Private Sub MapMaterialAttributesFromLayout(aAttributeIds As ICollection(Of Decimal), ByRef aMapping As Expression(Of Func(Of RndvSp, SpecificationFullDTO)))
            If aAttributeIds.Count = 0 Then Return
            Dim lMapping As Expression(Of Func(Of RndvSp, SpecificationFullDTO)) =
                Function(aSource) New SpecificationFullDTO With {
                    .MaterialAttributes = aSource.RndvSpContext.RndvMaterial.RndvMaterialAu.Where(Function(au) aAttributeIds.Contains(au.AU)).OrderBy(Function(au) au.VALUE).Select(Function(au) New AttributeDTO With {
                        .ParentId = au.MA,
                        .ID = au.AU,
                        .ObjectVersion = au.AU_VERSION,
                        .Value = au.VALUE,
                        .Sequence = au.AUSEQ,
                        .Description = au.RndvAu.DESCRIPTION,
                        .ShortDescription = au.RndvAu.SHORT_DESC
                    })
                }
            aMapping = BusinessLayer.EF.ExtensionMethods.ExtensionMethods.CombineExpressions(aMapping, lMapping)
        End Sub

        ''' <summary>
        ''' A translation in the session's language.
        ''' </summary>
        Private Function IsCurrentLanguage(aTranslation As RndvSpLang) As Boolean
            ' Compares with the language of the current session, so the same translation can match
            ' in one session and not in another.
            Return aTranslation.LanguageId = Session.LanguageId
        End Function

        ''' <summary>
        ''' The approvers a specification version asks for each status (RndvSpSsApproval): its
        ''' users, and its user profiles with the number of approvals each must give.
        ''' </summary>
        Private Function ExtractApprovalConfiguration(aSpecId As Decimal, aSpecVersion As Decimal) As List(Of ApprovalStatusInfo)
            ' Sorting by SEQ before grouping matters: LINQ to Objects GroupBy keeps the first-seen
            ' order of keys and the order of rows within a group. Rows SEQ 1 status 20, SEQ 2
            ' status 10, SEQ 3 status 20 give status 20 with SEQ 1 and 3, then status 10 with SEQ
            ' 2.
            Dim lRows = Session.Context.RndvSpSsApproval.Where(Function(x) x.SP = aSpecId AndAlso x.SP_VERSION = aSpecVersion).OrderBy(Function(x) x.SEQ).ToList()
            Dim lResult As New List(Of ApprovalStatusInfo)
            For Each lStatus In lRows.GroupBy(Function(x) x.SS)
                Dim lSs = lStatus.Key
                ' The description is read with its own query per status; an unknown status gives a
                ' Nothing description rather than an error.
                Dim lInfo As New ApprovalStatusInfo With {
                    .SS = lSs,
                    .SS_Description = Session.Context.RndvSs.Where(Function(x) x.SS = lSs).Select(Function(x) x.DESCRIPTION).FirstOrDefault(),
                    .Users = New List(Of UserInfo),
                    .UserProfiles = New List(Of UserProfileInfo)}
                For Each lRow In lStatus
                    ' Every user and profile entry carries its row's SEQ, so the order across both
                    ' lists can be rebuilt from the flattened result.
                    Dim lSeq = lRow.SEQ
                    ' A row can name both a user and a profile; both checks run independently, so
                    ' such a row adds one entry to each list.
                    If lRow.APPROVER_US.HasValue Then
                        Dim lUs = lRow.APPROVER_US.Value
                        lInfo.Users.AddRange(Session.Context.RndvUs.Where(Function(x) x.US = lUs).Select(Function(x) New UserInfo With {
                            .SEQ = lSeq, .ID = x.US, .UserName = x.USERNAME, .Title = x.RndvContact.TITLE, .FirstName = x.RndvContact.FIRST_NAME,
                            .MiddleName = x.RndvContact.MIDDLE_NAME, .LastName = x.RndvContact.LAST_NAME, .Email = x.RndvContact.PRIMARY_EMAIL}).ToList())
                    End If
                    If lRow.APPROVER_UP.HasValue Then
                        Dim lUp = lRow.APPROVER_UP.Value, lCount = lRow.COUNT_UP
                        ' Only profiles whose ACTIVE_STR is "1" are added, so a row naming an
                        ' inactive profile adds nothing. Number is the row's COUNT_UP, the
                        ' approvals asked of that profile; MaxNumber counts the RndvUpUs rows for
                        ' the same profile and version, inside the same query.
                        lInfo.UserProfiles.AddRange(Session.Context.RndvUp.Where(Function(x) x.UP = lUp AndAlso x.ACTIVE_STR = "1").Select(Function(x) New UserProfileInfo With {
                            .SEQ = lSeq, .ID = x.UP, .Version = x.VERSION, .Description = x.DESCRIPTION, .Number = lCount,
                            .MaxNumber = Session.Context.RndvUpUs.Count(Function(y) y.UP = x.UP AndAlso y.VERSION = x.VERSION)}).ToList())
                    End If
                Next
                ' A status is added even when none of its users or profiles were found, leaving
                ' both lists empty.
                lResult.Add(lInfo)
            Next
            ' With no approval rows for the specification version the list is empty, never
            ' Nothing.
            Return lResult
        End Function

    End Class
End Namespace
