' Maps a layout type to the layout configuration object that serves it, handing the caller's data
' session to the chosen configuration. GetConfiguration is the single entry point: the caller
' supplies an ISession over RnDConnection plus a LayoutType value, and a Select Case on that value
' picks one concrete configuration class per layout and constructs it with the session. Nothing is
' cached or shared between calls, so each call yields a fresh configuration bound to the session
' it was given. A layout type with no case here ends in a BusinessException rather than a null
' result.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Layout
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF

Namespace Layout

    ''' <summary>
    ''' Stateless factory exposing only a shared method, so there is no instance state to set up
    ''' before calling it.
    ''' </summary>
    Public Class LayoutConfigurationFactory
        ''' <summary>
        ''' Returns the result as ILayoutConfiguration so callers need not know the concrete class;
        ''' the session is passed unchanged to the constructor of whichever class is chosen.
        ''' </summary>
        Public Shared Function GetConfiguration(aSession As ISession(Of RnDConnection), aLayoutType As LayoutType) As ILayoutConfiguration
            ' Each case maps one enum member to one class; a new LayoutType member needs its own
            ' case here, or requests for it fall through to the exception at the end.
            Select Case aLayoutType
                Case LayoutType.BomItemList
                    Return New BomItemListLayoutConfiguration(aSession)

                Case LayoutType.BomHeader
                    Return New BomHeaderLayoutConfiguration(aSession)

                Case LayoutType.DocumentList
                    Return New DocumentListLayoutConfiguration(aSession)

                Case LayoutType.DocumentListView
                    Return New DocumentListViewLayoutConfiguration(aSession)

                Case LayoutType.FrameList
                    Return New FrameListLayoutConfiguration(aSession)

                Case LayoutType.SpecificationList
                    Return New SpecificationListLayoutConfiguration(aSession)

                Case LayoutType.EnquiryList
                    Return New EnquiryListLayoutConfiguration(aSession)

                Case LayoutType.FormulationList
                    Return New FormulationListLayoutConfiguration(aSession)

                Case LayoutType.FormulationNode
                    Return New FormulationNodeLayoutConfiguration(aSession)

                Case LayoutType.MaterialList
                    Return New MaterialListLayoutConfiguration(aSession)

                Case LayoutType.SpecificationParameterList
                    Return New SpecificationParameterListLayoutConfiguration(aSession)

                Case LayoutType.ChartList
                    Return New ChartListLayoutConfiguration(aSession)

                Case LayoutType.EquipmentInterventionList
                    Return New EquipmentInterventionListLayoutConfiguration(aSession)

                Case LayoutType.EquipmentList
                    Return New EquipmentListLayoutConfiguration(aSession)

                Case LayoutType.MethodList
                    Return New MethodListLayoutConfiguration(aSession)

                Case LayoutType.MethodReanalysis
                    Return New MethodReanalysisLayoutConfiguration(aSession)

                Case LayoutType.SampleList
                    Return New SampleListLayoutConfiguration(aSession)

                Case LayoutType.SampleCreation
                    Return New SampleCreationLayoutConfiguration(aSession)

                Case LayoutType.RequestList
                    Return New RequestListLayoutConfiguration(aSession)

                Case LayoutType.RequestCreation
                    Return New RequestCreationLayoutConfiguration(aSession)

                Case LayoutType.PivotTableRQHeader
                    Return New PivotTableRQHeaderLayoutConfiguration(aSession)

                Case LayoutType.PivotTableSCHeader
                    Return New PivotTableSCHeaderLayoutConfiguration(aSession)

                Case LayoutType.ParameterList
                    Return New ParameterListLayoutConfiguration(aSession)

                Case LayoutType.ParameterReanalysis
                    Return New ParameterReanalysisLayoutConfiguration(aSession)

                Case LayoutType.ParameterGroupList
                    Return New ParameterGroupListLayoutConfiguration(aSession)

                Case LayoutType.ParameterMethodList
                    Return New ParameterMethodListLayoutConfiguration(aSession)

                Case LayoutType.SampleParameterSpecifications
                    Return New SampleParameterSpecificationsLayoutConfiguration(aSession)

                Case LayoutType.StudyCreation
                    Return New StudyCreationLayoutConfiguration(aSession)

                Case LayoutType.InfoProfileList
                    Return New InfoProfileListLayoutConfiguration(aSession)

                Case LayoutType.WorkSheetCreation
                    Return New WorkSheetCreationLayoutConfiguration(aSession)

                Case LayoutType.WorkSheetList
                    Return New WorkSheetListLayoutConfiguration(aSession)

                Case LayoutType.WorkSheetDetails
                    Return New WorkSheetDetailsLayoutConfiguration(aSession)

                Case LayoutType.PivotTableParameterAttributes
                    Return New PivotTableParameterAttributesLayoutConfiguration(aSession)

                Case LayoutType.SpecificationComponentList
                    Return New SpecificationComponentListLayoutConfiguration(aSession)

                Case LayoutType.ComponentListComponents
                    Return New ComponentListComponentsLayoutConfiguration(aSession)

                Case LayoutType.ChartStatistics
                    Return New ChartStatisticsLayoutConfiguration(aSession)

                Case LayoutType.AttributeList
                    Return New AttributeListLayoutConfiguration(aSession)

                Case LayoutType.Pricebook
                    Return New PricebookLayoutConfiguration(aSession)

                Case LayoutType.AssignTestPlan
                    Return New AssignTestPlanLayoutConfiguration(aSession)

                Case LayoutType.WorkflowList
                    Return New WorkflowListLayoutConfiguration(aSession)

                Case LayoutType.SchedulerList
                    Return New SchedulerListLayoutConfiguration(aSession)

                Case LayoutType.SchedulerTemplateList
                    Return New SchedulerTemplateListLayoutConfiguration(aSession)

                ' PlateWell is the only member whose class name does not repeat the member name:
                ' it builds WellLayoutConfiguration.
                Case LayoutType.PlateWell
                    Return New WellLayoutConfiguration(aSession)

                Case LayoutType.PlateList
                    Return New PlateListLayoutConfiguration(aSession)

                Case LayoutType.PlateCreation
                    Return New PlateCreationLayoutConfiguration(aSession)

                ' Reached for any member without a case, and for any integer cast to LayoutType
                ' that is not a defined member; the message includes the type's description so the
                ' unsupported layout can be identified.
                Case Else
                    Throw New BusinessException($"No Layout Configuration has been defined for Layout Type '{aLayoutType.GetDescription}'")

            End Select
        End Function
    End Class
End Namespace
