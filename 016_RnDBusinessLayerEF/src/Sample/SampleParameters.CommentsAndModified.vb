' Prepares the comment-required checks for a sample's parameters, rebuilds a parameter header from
' stored data, and writes a history entry when a specification set is initialized. The check
' flattens parameter attributes and method attributes into AttributeHelper records whose PathIds
' place each attribute within the group, parameter and method hierarchy. It then passes those
' records, with the parent id, to Attributes, and passes the methods to Methods. The other two
' members read Session.Context for lookups, and the history member writes through HistoryObject
' and HistoryManagerObject.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports KellermanSoftware.CompareNetObjects

Namespace Sample
    Partial Public Class SampleParameters
        Inherits SavableBusinessObject(Of Stubs.ParameterStubBase, Stubs.ParameterStub, ParameterFullDTO)
        Implements ISampleParameters

        ''' <summary>
        ''' Parameters whose Attributes is Nothing are skipped, so an empty or attribute-free list
        ''' gives an empty helper list. Each parameter attribute gets a seven-item path: group,
        ''' group node, parameter, parameter node, attribute ID, sequence and object version. A
        ''' missing sequence becomes 0.
        ''' </summary>
        Friend Sub CheckCommentRequired(aParameters As List(Of ParameterFullDTO), aParentId As Decimal?)
            ' Parameter attributes
            Dim lAttributes = (From lPa In aParameters
                               Where lPa.Attributes IsNot Nothing
                               From lPaAu In lPa.Attributes
                               Select New AttributeHelper With
                                {.AttributeId = lPaAu.ID,
                                 .Comment = lPaAu.Comment,
                                 .Value = lPaAu.Value,
                                 .AttributeVersion = lPaAu.ObjectVersion,
                                 .PathIds = {lPa.ParameterGroup, lPa.ParameterGroupNode, lPa.Parameter, lPa.ParameterNode, lPaAu.ID, If(lPaAu.Sequence.HasValue, lPaAu.Sequence, 0), lPaAu.ObjectVersion}}) _
                              .ToList

            ' The entity type argument RndvScPaAu selects the parameter attribute kind. The method
            ' attribute call below uses RndvScMeAu instead.
            Attributes.CheckCommentRequired(Of RndvScPaAu)(lAttributes, aParentId)

            ' Method attributes
            Dim lMethods = (From x In aParameters
                            Where x.Methods IsNot Nothing
                            From lPaMe In x.Methods
                            Select lPaMe).ToList

            ' Method attribute paths have nine items instead of seven. The method ID and method
            ' node come between the parameter node and the attribute ID, so the same attribute ID
            ' under two methods still gets distinct paths.
            Dim lMeAttributes = (From lPaMe In lMethods
                                 Where lPaMe.Attributes IsNot Nothing
                                 From lMeAu In lPaMe.Attributes
                                 Select New AttributeHelper With
                                        {.AttributeId = lMeAu.ID,
                                         .Comment = lMeAu.Comment,
                                         .Value = lMeAu.Value,
                                         .AttributeVersion = lMeAu.ObjectVersion,
                                         .PathIds = {lPaMe.ParameterGroup, lPaMe.ParameterGroupNode, lPaMe.Parameter, lPaMe.ParameterNode, lPaMe.ID, lPaMe.MethodNode, lMeAu.ID, If(lMeAu.Sequence.HasValue, lMeAu.Sequence, 0), lMeAu.ObjectVersion}}) _
                                 .ToList

            Attributes.CheckCommentRequired(Of RndvScMeAu)(lMeAttributes, aParentId)

            ' The checks run in a fixed order: parameter attributes first, then method attributes,
            ' then the methods themselves, all with the same parent id.
            Methods.CheckCommentRequired(lMethods, aParentId)
        End Sub

#Region " GetModifiedParameter "
        ''' <summary>
        ''' Looks up the stored parameter row using the sample ID and the four path keys from the
        ''' incoming header. It maps that row into a new DTO, so the incoming DTO's own field values
        ''' are not copied into the result.
        ''' </summary>
        Private Function GetModifiedParameter(aParameterHeaderDTO As ParameterHeaderDTO, aHeaderComparisonResult As ComparisonResult) As ParameterHeaderDTO
            Dim lParameter = Session.Context.RndvScPa.FindFast(Session.Context,
                                                               aParameterHeaderDTO.SampleId,
                                                               aParameterHeaderDTO.ParameterGroup,
                                                               aParameterHeaderDTO.ParameterGroupNode,
                                                               aParameterHeaderDTO.Parameter,
                                                               aParameterHeaderDTO.ParameterNode)

            ' A missing row is reported as a BusinessException. The translated "NoParameterFound"
            ' text is formatted with the header's short description.
            If lParameter Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoParameterFound"),
                                                          aParameterHeaderDTO.ShortDescription))
            End If

            Dim lParameterDTO As New ParameterHeaderDTO

            CustomMapper.Map(lParameter, lParameterDTO)

            ' The header comparison result is applied to the freshly mapped DTO through
            ' SetObjectDifferenceOnly before the DTO is returned.
            aHeaderComparisonResult.SetObjectDifferenceOnly(lParameterDTO)

            Return lParameterDTO
        End Function
#End Region

        ''' <summary>
        ''' The specification is found by its ID and version. The info card, info field and
        ''' specification set rows are then found through that specification's SP and SP_VERSION and
        ''' its SS value.
        ''' </summary>
        Private Sub SetSpecSetInitializedWhatString(aSpecSet As RndvScPaSpa, aSpecsFromSpecification As ISpecValues)
            Dim lSpecificationDTO = Session.Context.RndvSp.FirstOrDefault(Function(x) x.SP = aSpecsFromSpecification.SpecificationId AndAlso
                                                                                      x.SP_VERSION = aSpecsFromSpecification.SpecificationVersion)

            Dim lSpecificationICDTO = Session.Context.RndvSpIc.FirstOrDefault(Function(x) x.SP = lSpecificationDTO.SP AndAlso
                                                                                          x.SP_VERSION = lSpecificationDTO.SP_VERSION AndAlso
                                                                                          x.IC = aSpecsFromSpecification.InfoCard)

            Dim lSpecificationIIDTO = Session.Context.RndvSpIi.FirstOrDefault(Function(x) x.SP = lSpecificationDTO.SP AndAlso x.SP_VERSION = lSpecificationDTO.SP_VERSION AndAlso
                                                                                          x.II = aSpecsFromSpecification.InfoField)

            Dim lSpecificationSS = Session.Context.RndvSs.FirstOrDefault(Function(x) x.SS = lSpecificationDTO.SS.Value)

            ' A missing info card or info field row does not stop the entry. Its short description
            ' becomes an empty string in the message.
            Dim lIC_SHORT_DESC As String = If(lSpecificationICDTO IsNot Nothing, lSpecificationICDTO.IC_SHORT_DESC, String.Empty)
            Dim lII_SHORT_DESC As String = If(lSpecificationIIDTO IsNot Nothing, lSpecificationIIDTO.II_SHORT_DESC, String.Empty)

            Dim lWhatString As String
            Dim lWhat As What

            ' CONTEXT decides which template is used. When it is 0, the plain template gets five
            ' arguments: value, version, set name, info card and info field. Any other value
            ' selects the complex-set template.
            If lSpecificationDTO.CONTEXT = 0 Then
                lWhat = What.SpecificationSetInitialized
                lWhatString = String.Format(HistoryManagerObject.GetWhatDescription(aSpecSet, lWhat.ToString, Nothing, Nothing),
                                            lSpecificationDTO.SP_VALUE,
                                            lSpecificationDTO.SP_VERSION,
                                            lSpecificationSS.NAME,
                                            lIC_SHORT_DESC,
                                            lII_SHORT_DESC)
            Else
                ' The complex template gets eleven arguments: value, version, set name, context
                ' description, the five SP_KEY values, then the info card and info field
                ' descriptions.
                lWhat = What.SpecificationInComplexSpecificationSetInitialized
                lWhatString = String.Format(HistoryManagerObject.GetWhatDescription(aSpecSet, lWhat.ToString(), Nothing, Nothing),
                                            lSpecificationDTO.SP_VALUE,
                                            lSpecificationDTO.SP_VERSION,
                                            lSpecificationSS.NAME,
                                            lSpecificationDTO.RndvContext.DESCRIPTION,
                                            lSpecificationDTO.RndvSpContext.SP_KEY1,
                                            lSpecificationDTO.RndvSpContext.SP_KEY2,
                                            lSpecificationDTO.RndvSpContext.SP_KEY3,
                                            lSpecificationDTO.RndvSpContext.SP_KEY4,
                                            lSpecificationDTO.RndvSpContext.SP_KEY5,
                                            lIC_SHORT_DESC,
                                            lII_SHORT_DESC)
            End If

            ' The history entry records the chosen What's description, the formatted text, and the
            ' What's name.
            HistoryObject.AddHistoryToEntity(aSpecSet,
                                             lWhat.GetDescription,
                                             lWhatString,
                                             lWhat.ToString)
        End Sub

    End Class
End Namespace
