Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ModelAssemblers
Imports RnD.BusinessLayer.EF.Navigable
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace InfoField

    ''' <summary>
    ''' What the request and the specification parameter spec sets share: the parameters an info
    ''' field's grid offers (its definition's parameter group, or the rows its info card links to
    ''' the field), read for an info field of type TIi (RndvRqIi, RndvSpIi).
    ''' </summary>
    Public MustInherit Class InfoFieldParameterSpecSetBase(Of TIi As {Class, IInfoFieldEntity})
        Inherits BusinessObject

        Private mSpecSetAssembler As ParameterSpecSetAssembler = Nothing
        Private mSpecSetAttributes As InfoFieldParameterSpecSetAttributes = Nothing

        Public Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Members of the info field type"

        ''' <summary>
        ''' The info field of the entity (request, specification) at the given nodes; Nothing when
        ''' there is none.
        ''' </summary>
        Protected MustOverride Function GetInfoField(aIcNode As Decimal, aIiNode As Decimal, aEntityId As Decimal, Optional aEntityVersion As Decimal? = Nothing) As TIi

        ''' <summary>
        ''' The version of the info card (info profile) the entity's info card was made from.
        ''' </summary>
        Protected MustOverride Function GetInfoProfileVersion(aInfoField As TIi) As Decimal

        ''' <summary>
        ''' The attributes the entity's grid at the given nodes holds for its rows.
        ''' </summary>
        Protected MustOverride Function GetSpecSetParameterAttributes(aIcNode As Decimal, aIiNode As Decimal, aEntityId As Decimal, Optional aEntityVersion As Decimal? = Nothing) As List(Of AttributeDTO)

#End Region

#Region "Properties"

        Private ReadOnly Property SpecSetAssembler As ParameterSpecSetAssembler
            Get
                If mSpecSetAssembler Is Nothing Then
                    mSpecSetAssembler = New ParameterSpecSetAssembler()
                End If
                Return mSpecSetAssembler
            End Get
        End Property

        Private ReadOnly Property SpecSetAttributes As InfoFieldParameterSpecSetAttributes
            Get
                If mSpecSetAttributes Is Nothing Then
                    mSpecSetAttributes = New InfoFieldParameterSpecSetAttributes(Session)
                End If
                Return mSpecSetAttributes
            End Get
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' The version of a definition row to read: the active version, preferring aPreferredVersion.
        ''' </summary>
        Protected Function GetCorrectVersion(Of TEntity As {Class, IConfigurationalEntityWithVersioning})(aId As Decimal, aPreferredVersion As Decimal) As Decimal
            Return VersionValidator.GetActiveVersion(Of TEntity)(aId, aPreferredVersion)
        End Function

        ''' <summary>
        ''' The parameters the grid of an entity's info field offers. When the entity's info card
        ''' version holds this info field with the same IDENTIFIER, they are the rows that info card
        ''' links to the field; otherwise the parameters of the field definition's parameter group.
        ''' </summary>
        Public Overridable Function GetParametersForSpecsGridOpSide(aInfoCardId As Decimal, aIcNode As Decimal, aInfoFieldId As Decimal, aIiNode As Decimal, aEntityId As Decimal, Optional aEntityVersion As Decimal? = Nothing) As IQueryable(Of ParameterPPSGFullDTO)
            Dim lInfoField = GetInfoField(aIcNode, aIiNode, aEntityId, aEntityVersion)
            Dim lIePp = Session.Context.RndvIePp.FirstOrDefault(Function(x) x.IE = lInfoField.II AndAlso x.IE_VERSION = lInfoField.IE_VERSION.Value)
            Dim lInfoProfileVersion = GetInfoProfileVersion(lInfoField)
            ' IDENTIFIER is a column of every info field entity (RndvRqIi, RndvSpIi...) that
            ' IInfoFieldEntity does not declare: it is read late-bound.
            Dim lIdentifier As String = CObj(lInfoField).IDENTIFIER
            Dim lIes = (From x In Session.Context.RndvIpIe
                        Where x.IP = aInfoCardId AndAlso
                              x.VERSION = lInfoProfileVersion AndAlso
                              x.IE = aInfoFieldId AndAlso
                              x.IDENTIFIER.Equals(lIdentifier)).ToList
            If lIes.Any Then
                Return GetInfoCardParameters(lIes, aInfoCardId, aInfoFieldId, lIePp)
            Else
                Return GetParametersForParameterProfile(lIePp)
            End If
        End Function

        ''' <summary>
        ''' The spec set the grid of an entity's info field offers for parameter aParamId, with the
        ''' attributes of that grid. Throws InvalidOperationException when the grid offers no such
        ''' parameter.
        ''' </summary>
        Protected Function GetSpecSetForParameter(aParamId As Decimal, aParamVersion As Decimal, aIcNode As Decimal, aIiNode As Decimal, aEntityId As Decimal, Optional aEntityVersion As Decimal? = Nothing) As ParameterPPSGFullDTO
            Dim lInfoField = GetInfoField(aIcNode, aIiNode, aEntityId, aEntityVersion)
            ' The grid offers one row per parameter, so the parameter is found by its id;
            ' aParamVersion is not compared (no rule for it can be read from the callers).
            Dim lSpecSet = GetParametersForSpecsGridOpSide(lInfoField.IC, aIcNode, lInfoField.II, aIiNode, aEntityId, aEntityVersion).
                    First(Function(x) x.ParameterDefinition.Value = aParamId)
            lSpecSet.Attributes = GetSpecSetParameterAttributes(aIcNode, aIiNode, aEntityId, aEntityVersion)
            Return lSpecSet
        End Function

        ''' <summary>
        ''' The rows the given info card fields link to their field, in ORDER_NUMBER order, each with
        ''' its attributes.
        ''' </summary>
        Protected Function GetInfoCardParameters(aInfoProfileInfoFields As List(Of RndvIpIe), aInfoCardId As Decimal, aInfoFieldId As Decimal, aIePp As RndvIePp) As IQueryable(Of ParameterPPSGFullDTO)
            Dim lPpPrs = GetPpPrsOfParameterGroup(aIePp)
            Dim lResult As New List(Of ParameterPPSGFullDTO)
            For Each lIpIe In aInfoProfileInfoFields
                Dim lIpIeCopy = lIpIe
                Dim lRows = Session.Context.RndvIpIePs.Where(Function(x) x.IP = lIpIeCopy.IP AndAlso x.VERSION = lIpIeCopy.VERSION AndAlso x.IE = lIpIeCopy.IE AndAlso x.IE_SEQ = lIpIeCopy.SEQ).OrderBy(Function(x) x.ORDER_NUMBER).ToList
                For Each lRow In lRows
                    Dim lRowCopy = lRow
                    Dim lPr = New NavigableRndvIpIePs(Session, lRow, True).RndvPr
                    Dim lSpecSet = SpecSetAssembler.Map(lRow, lPr, lPpPrs.FirstOrDefault(Function(x) x.PR = lRowCopy.PR))
                    lSpecSet.Attributes = SpecSetAttributes.GetFull(lRow.IP, lRow.VERSION, lRow.IE, lRow.IE_SEQ, lRow.PR_SEQ)
                    lResult.Add(lSpecSet)
                Next
            Next
            Return lResult.AsQueryable
        End Function

        ''' <summary>
        ''' The parameters of the parameter group (parameter profile) of an info field definition,
        ''' in SEQ order, with the limits of their A spec set.
        ''' </summary>
        Protected Function GetParametersForParameterProfile(aIePp As RndvIePp) As IQueryable(Of ParameterPPSGFullDTO)
            Dim lResult As New List(Of ParameterPPSGFullDTO)
            For Each lPpPr In GetPpPrsOfParameterGroup(aIePp).OrderBy(Function(x) x.SEQ)
                Dim lPpPrCopy = lPpPr
                Dim lPr = Session.Context.RndvPr.FindFast(Session.Context, lPpPr.PR, GetCorrectVersion(Of RndvPr)(lPpPr.PR, lPpPr.PR_VERSION.GetValueOrDefault(-1)))
                Dim lPpSpa = Session.Context.RndvPpSpa.FirstOrDefault(Function(x) x.PP = lPpPrCopy.PP AndAlso x.VERSION = lPpPrCopy.VERSION AndAlso x.PR = lPpPrCopy.PR AndAlso x.SEQ = lPpPrCopy.SEQ)
                Dim lSpecSet = SpecSetAssembler.Map(lPr, lPpPr, lPpSpa)
                lSpecSet.Sequence = lPpPr.SEQ
                lSpecSet.FrequencyType = lPpPr.FREQ_TP
                lSpecSet.OrderNumber = lPpPr.POSITION
                lResult.Add(lSpecSet)
            Next
            Return lResult.AsQueryable
        End Function

        ''' <summary>
        ''' The parameters of the parameter group an info field definition's grid links to, in the
        ''' active version of that group; an empty list without a grid.
        ''' </summary>
        Friend Function GetPpPrsOfParameterGroup(aIePp As RndvIePp) As List(Of RndvPpPr)
            If aIePp Is Nothing Then
                Return New List(Of RndvPpPr)
            End If
            Dim lPpVersion = GetCorrectVersion(Of RndvPp)(aIePp.PP, aIePp.PP_VERSION)
            Return Session.Context.RndvPpPr.Where(Function(x) x.PP = aIePp.PP AndAlso x.VERSION = lPpVersion).ToList
        End Function

        ''' <summary>
        ''' The grid of an info field definition with the spec sets that can be assigned from it:
        ''' those an info profile links to the field (aInfoProfileId given), else those of the
        ''' definition's parameter group. 0 stands for an omitted info profile (see the interface).
        ''' </summary>
        Public Function GetAssignableSpecsGrid(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, Optional aInfoProfileId As Decimal = Nothing, Optional aInfoProfileVersion As Decimal = Nothing, Optional aInfoFieldSequence As Decimal = Nothing) As PPSGGridFullDTO
            Dim lIeVersion = GetCorrectVersion(Of RndvIe)(aInfoFieldId, aInfoFieldVersion)
            Dim lIePp = Session.Context.RndvIePp.FirstOrDefault(Function(x) x.IE = aInfoFieldId AndAlso x.IE_VERSION = lIeVersion)
            Dim lGrid As New PPSGGridFullDTO With {
                .InfoField = aInfoFieldId,
                .InfoFieldVersion = lIeVersion
            }
            If lIePp IsNot Nothing Then
                lGrid.ParameterProfile = lIePp.PP
                lGrid.ParameterProfileVersion = lIePp.PP_VERSION
                lGrid.Layout = lIePp.LY.GetValueOrDefault()
                lGrid.LayoutVersion = lIePp.LY_VERSION.GetValueOrDefault()
            End If

            If aInfoProfileId <> 0 Then
                Dim lIpIes = Session.Context.RndvIpIe.Where(Function(x) x.IP = aInfoProfileId AndAlso x.VERSION = aInfoProfileVersion AndAlso x.IE = aInfoFieldId AndAlso x.SEQ = aInfoFieldSequence).ToList
                lGrid.SpecSet = GetInfoCardParameters(lIpIes, aInfoProfileId, aInfoFieldId, lIePp).ToList
            Else
                lGrid.SpecSet = GetParametersForParameterProfile(lIePp).ToList
            End If
            Return lGrid
        End Function

        ''' <summary>
        ''' The units parameter aParameter has in the grid of an info field definition: the unit its
        ''' parameter group gives it, else the parameter's own unit.
        ''' </summary>
        Public Function GetSpecificationParameterUnits(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, aParameter As Decimal) As IQueryable(Of String)
            Dim lIeVersion = GetCorrectVersion(Of RndvIe)(aInfoFieldId, aInfoFieldVersion)
            Dim lIePp = Session.Context.RndvIePp.FirstOrDefault(Function(x) x.IE = aInfoFieldId AndAlso x.IE_VERSION = lIeVersion)
            Dim lUnits As New List(Of String)
            For Each lPpPr In GetPpPrsOfParameterGroup(lIePp).Where(Function(x) x.PR = aParameter)
                If Not String.IsNullOrEmpty(lPpPr.UNIT) Then
                    lUnits.Add(lPpPr.UNIT)
                Else
                    Dim lPr = Session.Context.RndvPr.FindFast(Session.Context, lPpPr.PR, GetCorrectVersion(Of RndvPr)(lPpPr.PR, lPpPr.PR_VERSION.GetValueOrDefault(-1)))
                    If lPr IsNot Nothing AndAlso Not String.IsNullOrEmpty(lPr.UNIT) Then
                        lUnits.Add(lPr.UNIT)
                    End If
                End If
            Next
            Return lUnits.Distinct.AsQueryable
        End Function

#End Region

    End Class

End Namespace
