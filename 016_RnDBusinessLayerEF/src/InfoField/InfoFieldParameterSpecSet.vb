Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace InfoField

    ''' <summary>
    ''' Request-side parameter spec set, and the grid of an info field definition: the factory hands
    ''' out this one class for IRequestInfoFieldParameterSpecSet and IInfoFieldParameterSpecSet.
    ''' A request's info fields (RndvRqIi) are found by request, info card node and info field node;
    ''' requests have no version.
    ''' </summary>
    Public Class InfoFieldParameterSpecSet
        Inherits InfoFieldParameterSpecSetBase(Of RndvRqIi)
        Implements IRequestInfoFieldParameterSpecSet, IInfoFieldParameterSpecSet

        Private mAttributes As InfoFieldParameterSpecSetAttributes = Nothing

        Public Sub New(ByVal aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Private ReadOnly Property Attributes As InfoFieldParameterSpecSetAttributes
            Get
                If mAttributes Is Nothing Then
                    mAttributes = New InfoFieldParameterSpecSetAttributes(Session)
                End If
                Return mAttributes
            End Get
        End Property

#Region "IRequestInfoFieldParameterSpecSet"

        Private Function GetRequestParametersForSpecsGridOpSide(aInfoCardId As Decimal, aIcNode As Decimal, aInfoFieldId As Decimal, aIiNode As Decimal, aEntityId As Decimal, Optional aEntityVersion As Decimal? = Nothing) As IQueryable(Of ParameterPPSGFullDTO) Implements IRequestInfoFieldParameterSpecSet.GetParametersForSpecsGridOpSide
            Return GetParametersForSpecsGridOpSide(aInfoCardId, aIcNode, aInfoFieldId, aIiNode, aEntityId, aEntityVersion)
        End Function

        Public Function GetSpecSetFromParameter(aRq As Decimal, aIcNode As Decimal, aIiNode As Decimal, aParamId As Decimal, aParamVersion As Decimal) As ParameterPPSGFullDTO Implements IRequestInfoFieldParameterSpecSet.GetSpecSetFromParameter
            Return GetSpecSetForParameter(aParamId, aParamVersion, aIcNode, aIiNode, aRq)
        End Function

#End Region

#Region "IInfoFieldParameterSpecSet"

        Private Function GetAssignableSpecsGridOfInfoField(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, Optional aInfoProfileId As Decimal = Nothing, Optional aInfoProfileVersion As Decimal = Nothing, Optional aInfoFieldSequence As Decimal = Nothing) As PPSGGridFullDTO Implements IInfoFieldParameterSpecSet.GetAssignableSpecsGrid
            Return GetAssignableSpecsGrid(aInfoFieldId, aInfoFieldVersion, aInfoProfileId, aInfoProfileVersion, aInfoFieldSequence)
        End Function

#End Region

#Region "Base overrides"

        Protected Overrides Function GetInfoField(aIcNode As Decimal, aIiNode As Decimal, aEntityId As Decimal, Optional aEntityVersion As Decimal? = Nothing) As RndvRqIi
            ' Tracked entities first, so info fields added in this session but not saved yet are
            ' found; aEntityVersion is not used (requests have no version).
            Dim lEntity = Session.Context.RndvRqIi.Local.FirstOrDefault(Function(x) x.RQ = aEntityId AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode)
            If lEntity Is Nothing Then
                lEntity = Session.Context.RndvRqIi.FirstOrDefault(Function(x) x.RQ = aEntityId AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode)
            End If
            Return lEntity
        End Function

        Protected Overrides Function GetInfoProfileVersion(aRndvRqIi As RndvRqIi) As Decimal
            Return aRndvRqIi.RndvRqIc.IP_VERSION.Value
        End Function

        Protected Overrides Function GetSpecSetParameterAttributes(aIcNode As Decimal, aIiNode As Decimal, aEntityId As Decimal, Optional aEntityVersion As Decimal? = Nothing) As List(Of AttributeDTO)
            ' Tracked rows first; the database is read only when none is tracked.
            Dim lAttributes = Session.Context.RndvRqIiPpsgAu.Local.Where(Function(x) x.RQ = aEntityId AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode).ToList
            If Not lAttributes.Any Then
                lAttributes = Session.Context.RndvRqIiPpsgAu.Where(Function(x) x.RQ = aEntityId AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode).ToList
            End If
            Return lAttributes.Select(Function(x) Attributes.GetAttribute(x.AU, x.AU_VERSION)).ToList
        End Function

#End Region

    End Class

End Namespace
