' Records audit "what" entries for formulation layout detail rows, choosing the event type from
' how a layout column changed and what kind of column it is. SetWhatIfRequired is the entry point:
' it classifies the column by the part of its ColumnType before the first "@", then consults
' NewLayoutDetails to decide between a kind-specific event and the generic layout-detail event.
' SetWhatDescription then gathers display values (looked up through Session where needed) into a
' dictionary and hands them to the entity's audit description extension methods. The layout lists
' and session are fixed at construction and shared by every call.
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.History
Imports RnD.BusinessLayer.EF.Interfaces
Imports KellermanSoftware.CompareNetObjects

Public Class FormulationLayoutWhatHelper

#Region "Global Members"

    Private Session As ISession(Of RnD.Model.EF.RnDConnection)
    Private Property OldLayoutDetails As List(Of FormulationLayoutDetailDTO)
    Private Property NewLayoutDetails As List(Of FormulationLayoutDetailDTO)

    ''' <summary>
    ''' Each of the four lists pairs a value column with its unit-of-measure column. GetObjectType
    ''' and GetColumnTypes match a ColumnType prefix against these lists; a prefix found in none of
    ''' them is treated as a constant column.
    ''' </summary>
    Public Property FormulationParameterColumnTypes As List(Of String) = New List(Of String)({LayoutColumnType.ParameterName.GetDescription, LayoutColumnType.ParameterMu.GetDescription})
    Public Property FormulationAttributeColumnTypes As List(Of String) = New List(Of String)({LayoutColumnType.Attribute.GetDescription, LayoutColumnType.AttributeMu.GetDescription})
    Public Property FormulationPriceColumnTypes As List(Of String) = New List(Of String)({LayoutColumnType.PriceColumn.GetDescription, LayoutColumnType.PriceMu.GetDescription})
    Public Property FormulationCalculatedParameterColumnTypes As List(Of String) = New List(Of String)({LayoutColumnType.CalculatedParameterQuantity.GetDescription, LayoutColumnType.CalculatedParameterMu.GetDescription})

#End Region

    Public Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection), ByVal aOldLayoutDetails As List(Of FormulationLayoutDetailDTO), ByVal aNewLayoutDetails As List(Of FormulationLayoutDetailDTO))
        Session = aSession
        OldLayoutDetails = aOldLayoutDetails
        NewLayoutDetails = aNewLayoutDetails
    End Sub


    ''' <summary>
    ''' The entity is updated in place through its WHAT field and audit description. Copy and Moved
    ''' only set WHAT and return, so they get no description properties. Add and Delete pick the
    ''' kind-specific event or the generic one. Every other operation is treated as an update and
    ''' needs aAdditionalLayoutDetail, because its ColumnType is read below.
    ''' </summary>
    Public Sub SetWhatIfRequired(ByRef aFormulationLayoutDetailFromDb As RnD.Model.EF.RndvFmLyDetails,
                                 ByVal aFormulationLayoutDetailDTO As FormulationLayoutDetailDTO,
                                 ByVal aOperation As WhatOperation,
                                 Optional ByVal aAdditionalLayoutDetail As FormulationLayoutDetailDTO = Nothing)

        If aOperation = WhatOperation.Copy Then
            aFormulationLayoutDetailFromDb.WHAT = What.CopiedFormulationLayoutDetail.GetDescription
            Exit Sub
        End If

        If aOperation = WhatOperation.Moved Then
            aFormulationLayoutDetailFromDb.WHAT = What.MovedFormulationLayoutDetail.GetDescription
            Exit Sub
        End If
        ' The generic events set here remain in use for constant columns, since no Select case
        ' below matches ObjectType.Constant.
        Dim _ObjectType = GetObjectType(aFormulationLayoutDetailDTO)
        Dim _AddWhat As What = What.AddedFormulationLayoutDetail
        Dim _DeleteWhat As What = What.DeletedFormulationLayoutDetail
        Dim _UpdateWhat As What = What.UpdatedFormulationLayoutDetail

        Select Case _ObjectType
            Case ObjectType.Price
                _AddWhat = What.AddedFormulationLayoutDetailPrice
                _DeleteWhat = What.DeletedFormulationLayoutDetailPrice
                _UpdateWhat = What.UpdatedFormulationLayoutDetailPrice
            Case ObjectType.Attribute
                _AddWhat = What.AddedFormulationLayoutDetailAttr
                _DeleteWhat = What.DeletedFormulationLayoutDetailAttr
                _UpdateWhat = What.UpdatedFormulationLayoutDetailAttr
            Case ObjectType.FormulationLayoutDetail
                _AddWhat = What.AddedFormulationLayoutDetailParam
                _DeleteWhat = What.DeletedFormulationLayoutDetailParam
                _UpdateWhat = What.UpdatedFormulationLayoutDetailParam
            Case ObjectType.FormulationCalculatedParameter
                _AddWhat = What.AddedFormulationLayoutDetailCalParam
                _DeleteWhat = What.DeletedFormulationLayoutDetailCalParam
                _UpdateWhat = What.UpdatedFormulationLayoutDetailCalParam
        End Select

        ' The specific event is used only for the first column of a value/unit pair to appear, so
        ' adding a pair records one kind-specific entry instead of two.
        If aOperation = WhatOperation.Add Then
            If NeedsAddWhatForSpecificObject(aFormulationLayoutDetailDTO) Then
                SetWhatDescription(aFormulationLayoutDetailFromDb, aFormulationLayoutDetailDTO, _AddWhat)
            Else
                SetWhatDescription(aFormulationLayoutDetailFromDb, aFormulationLayoutDetailDTO, What.AddedFormulationLayoutDetail)
            End If

        ElseIf aOperation = WhatOperation.Delete Then
            If NeedsDeleteWhatForSpecificObject(aFormulationLayoutDetailDTO) Then
                SetWhatDescription(aFormulationLayoutDetailFromDb, aFormulationLayoutDetailDTO, _DeleteWhat)
            Else
                SetWhatDescription(aFormulationLayoutDetailFromDb, aFormulationLayoutDetailDTO, What.DeletedFormulationLayoutDetail)
            End If

        Else
            ' The update path produces a combined description: the first part describes the
            ' changed detail and the second describes the additional detail as a deleted item.
            Dim _AdditionalObjectType = GetObjectType(aAdditionalLayoutDetail)
            Dim _WhatOperationType As String
            ' A sequence change always uses the parameter sequence event, whatever the object type
            ' of the column.
            If aOperation = WhatOperation.ChangeSequence Then
                _WhatOperationType = What.ModifiedFormulationLayoutDetailParamSequence.GetDescription
            Else
                _WhatOperationType = _UpdateWhat.GetDescription
            End If
            Dim _AdditionalWhatOperationType As String = Nothing

            ' This mirrors the Select above, but for the additional detail and for deletion only.
            ' A constant column always ends up with the generic deleted event, because
            ' GetColumnTypes gives Nothing for it and the Constant branch is taken.
            If NeedsDeleteWhatForSpecificObject(aAdditionalLayoutDetail) Then
                If _AdditionalObjectType = RnD.Common.Enums.ObjectType.Price Then
                    _AdditionalWhatOperationType = RnD.Common.Enums.What.DeletedFormulationLayoutDetailPrice.GetDescription
                ElseIf _AdditionalObjectType = RnD.Common.Enums.ObjectType.Attribute Then
                    _AdditionalWhatOperationType = RnD.Common.Enums.What.DeletedFormulationLayoutDetailAttr.GetDescription
                ElseIf _AdditionalObjectType = RnD.Common.Enums.ObjectType.FormulationLayoutDetail Then
                    _AdditionalWhatOperationType = RnD.Common.Enums.What.DeletedFormulationLayoutDetailParam.GetDescription
                ElseIf _AdditionalObjectType = RnD.Common.Enums.ObjectType.FormulationCalculatedParameter Then
                    _AdditionalWhatOperationType = RnD.Common.Enums.What.DeletedFormulationLayoutDetailCalParam.GetDescription
                ElseIf _AdditionalObjectType = RnD.Common.Enums.ObjectType.Constant Then
                    _AdditionalWhatOperationType = RnD.Common.Enums.What.DeletedFormulationLayoutDetail.GetDescription
                End If
            Else
                _AdditionalWhatOperationType = RnD.Common.Enums.What.DeletedFormulationLayoutDetail.GetDescription
            End If
            SetWhatDescription(aFormulationLayoutDetailFromDb, aFormulationLayoutDetailDTO, _WhatOperationType, aAdditionalLayoutDetail, _AdditionalWhatOperationType)
        End If
    End Sub

    ''' <summary>
    ''' Two details that are both present are compared with the comparer that CompareObjectsUtils
    ''' provides for FormulationLayoutDetailDTO, and any reported difference counts. If either side
    ''' is Nothing the result is False, even when the other side is set.
    ''' </summary>
    Public Function HasDifferences(ByVal aLayout1 As FormulationLayoutDetailDTO,
                                      ByVal aLayout2 As FormulationLayoutDetailDTO) As Boolean
        Dim _HasDifferences As Boolean
        If aLayout1 Is Nothing OrElse aLayout2 Is Nothing Then
            _HasDifferences = False
        Else
            Dim _ComparisionResult = CompareObjectsUtils.GetObjectComparer(GetType(FormulationLayoutDetailDTO)).Compare(aLayout1, aLayout2)
            _HasDifferences = _ComparisionResult.Differences.Any()
        End If

        Return _HasDifferences
    End Function

    ''' <summary>
    ''' The detail must be in NewLayoutDetails with a sequence. Its position is taken from the first
    ''' entry with the same ColumnType, and only entries with a lower sequence are searched. For
    ''' example, with N and M the name and unit descriptions of one pair, adding M@5 yields True
    ''' unless an N@5 column sits at an earlier sequence.
    ''' </summary>
    Private Function NeedsAddWhatForSpecificObject(ByVal aNewLayoutDetail As FormulationLayoutDetailDTO) As Boolean
        Dim _PreviousSequence = NewLayoutDetails.FirstOrDefault(Function(x) x.ColumnType = aNewLayoutDetail.ColumnType)?.Sequence
        Dim _ColumnTypes = GetColumnTypes(aNewLayoutDetail.ColumnType)
        Dim _splittedColumnType = aNewLayoutDetail.ColumnType.Split("@"c)
        Dim _NeedsAddWhat As Boolean

        Dim _PreviousLayoutDetails = NewLayoutDetails.Where(Function(x) x.Sequence.Value < _PreviousSequence.Value).ToList

        If _ColumnTypes IsNot Nothing Then
            ' Removing the detail's own prefix leaves only the partner column type of its pair.
            _ColumnTypes = _ColumnTypes.Where(Function(x) Not x.Equals(aNewLayoutDetail.ColumnType.Split("@"c).First.ToString)).ToList
            ' The partner must share the same identifier after "@". The candidate's last segment
            ' is compared with the second segment of the new detail's ColumnType.
            _NeedsAddWhat = Not _PreviousLayoutDetails.Any(Function(x) _ColumnTypes.Contains(x.ColumnType.Split("@"c).First.ToString) AndAlso x.ColumnType.Split("@"c).Last.ToString.Equals(_splittedColumnType(1)))
        Else
            _NeedsAddWhat = True
        End If

        Return _NeedsAddWhat
    End Function

    ''' <summary>
    ''' Unlike the add check, the whole new layout is searched without any sequence filter. So a
    ''' deleted column gets the specific event only when its partner column with the same identifier
    ''' is also gone. Deleting just the unit column while the value column remains therefore records
    ''' the generic deleted event.
    ''' </summary>
    Private Function NeedsDeleteWhatForSpecificObject(ByVal aNewLayoutDetail As FormulationLayoutDetailDTO) As Boolean
        Dim _ColumnTypes = GetColumnTypes(aNewLayoutDetail.ColumnType)
        Dim _splittedColumnType = aNewLayoutDetail.ColumnType.Split("@"c)
        Dim _NeedsDeleteWhat As Boolean

        Dim _LayoutDetailsToCheck = NewLayoutDetails
        If _ColumnTypes IsNot Nothing Then
            _ColumnTypes = _ColumnTypes.Where(Function(x) Not x.Equals(aNewLayoutDetail.ColumnType.Split("@"c).First.ToString)).ToList
            _NeedsDeleteWhat = Not _LayoutDetailsToCheck.Any(Function(x) _ColumnTypes.Contains(x.ColumnType.Split("@"c).First.ToString) AndAlso x.ColumnType.Split("@"c).Last.ToString.Equals(_splittedColumnType(1)))
        Else
            _NeedsDeleteWhat = True
        End If

        Return _NeedsDeleteWhat
    End Function

    ''' <summary>
    ''' Only the text before the first "@" decides the kind. The lists are checked in parameter,
    ''' price, attribute and calculated-parameter order, and anything unmatched becomes Constant.
    ''' </summary>
    Private Function GetObjectType(ByVal aNewLayoutDetail As FormulationLayoutDetailDTO) As ObjectType
        Dim _ObjectType As ObjectType

        Dim _splittedColumnType As String = aNewLayoutDetail.ColumnType.Split("@"c)(0)
        Select Case True
            Case FormulationParameterColumnTypes.Contains(_splittedColumnType)
                _ObjectType = RnD.Common.Enums.ObjectType.FormulationLayoutDetail
            Case FormulationPriceColumnTypes.Contains(_splittedColumnType)
                _ObjectType = RnD.Common.Enums.ObjectType.Price
            Case FormulationAttributeColumnTypes.Contains(_splittedColumnType)
                _ObjectType = RnD.Common.Enums.ObjectType.Attribute
            Case FormulationCalculatedParameterColumnTypes.Contains(_splittedColumnType)
                _ObjectType = RnD.Common.Enums.ObjectType.FormulationCalculatedParameter
            Case Else
                _ObjectType = RnD.Common.Enums.ObjectType.Constant
        End Select

        Return _ObjectType
    End Function

    ''' <summary>
    ''' Returns a new list holding both column types of the pair the prefix belongs to, or Nothing
    ''' for constant columns. The Needs* methods treat Nothing as always needing the specific event.
    ''' </summary>
    Private Function GetColumnTypes(ByVal aColumnType As String) As List(Of String)
        Dim _ColumnTypes As List(Of String)
        Dim _splittedColumnType As String = aColumnType.Split("@"c)(0)
        Select Case True
            Case FormulationParameterColumnTypes.Contains(_splittedColumnType)
                _ColumnTypes = New List(Of String)({LayoutColumnType.ParameterName.GetDescription, LayoutColumnType.ParameterMu.GetDescription})
            Case FormulationPriceColumnTypes.Contains(_splittedColumnType)
                _ColumnTypes = New List(Of String)({LayoutColumnType.PriceColumn.GetDescription, LayoutColumnType.PriceMu.GetDescription})
            Case FormulationAttributeColumnTypes.Contains(_splittedColumnType)
                _ColumnTypes = New List(Of String)({LayoutColumnType.Attribute.GetDescription, LayoutColumnType.AttributeMu.GetDescription})
            Case FormulationCalculatedParameterColumnTypes.Contains(_splittedColumnType)
                _ColumnTypes = New List(Of String)({LayoutColumnType.CalculatedParameterQuantity.GetDescription, LayoutColumnType.CalculatedParameterMu.GetDescription})
            Case Else
                _ColumnTypes = Nothing
        End Select
        Return _ColumnTypes
    End Function

    ''' <summary>
    ''' Adds display values keyed by a fixed name plus aSuffixForProperties. Dictionary.Add throws
    ''' on a duplicate key, so two calls into the same dictionary must use different suffixes. CDec
    ''' throws when the text taken from the ColumnID or ColumnType is not numeric.
    ''' </summary>
    Private Sub PopulateAdditionalProperties(ByVal aLayoutDetail As FormulationLayoutDetailDTO, aSuffixForProperties As String, ByRef aAdditionalProperties As Dictionary(Of String, Object))
        Dim _ObjectType As ObjectType = GetObjectType(aLayoutDetail)
        Select Case True
            Case _ObjectType = ObjectType.FormulationLayoutDetail
                ' The parameter id is the ColumnID text after its first "@", and the header is the
                ' ColumnType text after its first "___".
                Dim _ParameterId As Decimal = CDec(aLayoutDetail.ColumnID.Substring(aLayoutDetail.ColumnID.IndexOf("@") + 1))
                Dim _ParameterHeader As String = aLayoutDetail.ColumnType.Substring(aLayoutDetail.ColumnType.IndexOf("___") + 3)
                ' If no parameter is found, no parameter keys are added, and only the DISP_TITLE
                ' fallback below applies.
                Dim _ParameterFromDB As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, _ParameterId, 1)
                If _ParameterFromDB IsNot Nothing Then
                    aAdditionalProperties.Add("PARAM_SHORT_DESC" + aSuffixForProperties, _ParameterFromDB.SHORT_DESC)
                    aAdditionalProperties.Add("PARAM_HEADER" + aSuffixForProperties, _ParameterHeader)
                End If
            Case _ObjectType = ObjectType.Attribute
                Dim _AttributeId As Decimal = CDec(aLayoutDetail.ColumnID.Substring(aLayoutDetail.ColumnID.IndexOf("@") + 1))
                Dim _ParameterFromDB As RndvAu = Session.Context.RndvAu.FindFast(Session.Context, _AttributeId, 1)
                If _ParameterFromDB IsNot Nothing Then
                    aAdditionalProperties.Add("ATTR_SHORT_DESC" + aSuffixForProperties, _ParameterFromDB.SHORT_DESC)
                End If
            Case _ObjectType = ObjectType.Price
                ' The ColumnType text after "@" holds the price type and the plant joined by
                ' "___". For example, "…@3___7" gives price type 3 and plant 7.
                Dim _PriceTypePlant As String = aLayoutDetail.ColumnType.Substring(aLayoutDetail.ColumnType.IndexOf("@") + 1)
                Dim _Separator As String = "___"
                Dim _Separators As String() = New String() {_Separator}
                Dim _PriceTypePlantParts As String() = _PriceTypePlant.Split(_Separators, StringSplitOptions.None)
                Dim _PriceType As Decimal = CDec(_PriceTypePlantParts(0))
                Dim _Plant As Decimal = CDec(_PriceTypePlantParts(1))
                Dim _PriceTypeFromDB As RndvPcTypes = Session.Context.RndvPcTypes.FindFast(Session.Context, _PriceType)

                Dim _PlantFromDB As RndvLo = Session.Context.RndvLo.FindFast(Session.Context, _Plant)

                ' Both price keys are written only when the price type exists. A missing plant
                ' shows as "-" rather than dropping the entry.
                If _PriceTypeFromDB IsNot Nothing Then

                    Dim _PriceTypeDescription As String = "-"
                    If _PlantFromDB IsNot Nothing Then
                        _PriceTypeDescription = _PlantFromDB.SHORT_DESC
                    End If

                    aAdditionalProperties.Add("PRICE_TYPE" + aSuffixForProperties, _PriceTypeFromDB.DESCRIPTION)
                    aAdditionalProperties.Add("PRICE_PLANT" + aSuffixForProperties, _PriceTypeDescription)
                End If
            Case _ObjectType = ObjectType.FormulationCalculatedParameter
                aAdditionalProperties.Add("DISP_TITLE" + aSuffixForProperties, aLayoutDetail.DisplayTitle)

            Case _ObjectType = ObjectType.Constant
                ' Constant columns store their title under DISP_TITLE_COL, and the check below
                ' still adds DISP_TITLE for them.
                aAdditionalProperties.Add("DISP_TITLE_COL" + aSuffixForProperties, aLayoutDetail.DisplayTitle)

        End Select
        ' Every kind ends with a DISP_TITLE entry. Calculated parameters have already added it,
        ' and this check keeps Add from throwing on that key.
        If Not aAdditionalProperties.Keys.Any(Function(x) x = "DISP_TITLE" + aSuffixForProperties) Then
            aAdditionalProperties.Add("DISP_TITLE" + aSuffixForProperties, aLayoutDetail.DisplayTitle)
        End If
    End Sub

    ''' <summary>
    ''' WHAT is set first, so the single-object branch reads it back from the entity. The combined
    ''' branch is taken only when both the additional detail and its event are given.
    ''' </summary>
    Private Sub SetWhatDescription(ByRef aFmLayoutDetailFromDb As RndvFmLyDetails, ByVal aFmLayoutDetailDTO As FormulationLayoutDetailDTO, ByVal aWhat As String, Optional ByVal aAdditionalLayoutDetailDTO As FormulationLayoutDetailDTO = Nothing, Optional aAdditionalWhat As String = Nothing)
        Dim _FirstObjectDescriptionSuffix As String = "_1"
        Dim _SecondObjectDescriptionSuffix As String = ""

        Dim _AdditionalProperties = New Dictionary(Of String, Object)
        aFmLayoutDetailFromDb.WHAT = aWhat

        If aAdditionalLayoutDetailDTO IsNot Nothing AndAlso aAdditionalWhat IsNot Nothing Then
            ' The changed detail's keys get the "_1" suffix and the additional detail's keys get
            ' none, which keeps the two sets of keys distinct in one dictionary.
            PopulateAdditionalProperties(aFmLayoutDetailDTO, _FirstObjectDescriptionSuffix, _AdditionalProperties)
            PopulateAdditionalProperties(aAdditionalLayoutDetailDTO, _SecondObjectDescriptionSuffix, _AdditionalProperties)
            aFmLayoutDetailFromDb.SetCombinedAuditWhatDescription(aWhat, aAdditionalWhat, Session, Nothing, Nothing, _AdditionalProperties)
        Else
            PopulateAdditionalProperties(aFmLayoutDetailDTO, "", _AdditionalProperties)
            aFmLayoutDetailFromDb.SetAuditWhatDescription(aFmLayoutDetailFromDb.WHAT, Session, Nothing, _AdditionalProperties)
        End If

    End Sub

    ''' <summary>
    ''' Single-object overload that turns the event into its description text and passes no
    ''' additional detail, so the non-combined branch runs.
    ''' </summary>
    Private Sub SetWhatDescription(ByRef aFmLayoutDetailFromDb As RndvFmLyDetails, ByVal aFmLayoutDetailDTO As FormulationLayoutDetailDTO, ByVal aWhat As What)
        SetWhatDescription(aFmLayoutDetailFromDb, aFmLayoutDetailDTO, aWhat.GetDescription, Nothing, Nothing)
    End Sub


End Class
