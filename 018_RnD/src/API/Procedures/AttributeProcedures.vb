' Unwraps model attributes into their entity-framework rows and hands the work to the business
' layer. ChangeStatus casts the incoming attribute to its EF-backed model and passes the status
' and the wrapped row to the shared status modifier. GetValueList uses the generic owner type to
' pick which parent-attribute link table in the session context to search. It takes the attribute
' row from the link it finds and builds a value list from that row's list type and format. Both
' methods work through the factory session held by the Procedure base class.
Imports RnD.BusinessLayer.EF.Factory

Namespace API.Procedures

    ''' <summary>
    ''' Declared Friend, so only code in the same assembly can use it; all data access goes through
    ''' the BusinessObjectFactory stored by the base class.
    ''' </summary>
    Friend Class AttributeProcedures
        Inherits Procedure
        Implements IAttributeProcedures


        ''' <summary>
        ''' The factory supplies both the session context searched in GetValueList and the API
        ''' objects the base constructor reads from it.
        ''' </summary>
        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub


        ''' <summary>
        ''' Accepts only attributes that are RnD.Model.Attribute(Of Model.EF.RndvAu); any other
        ''' IAttribute implementation makes CType throw InvalidCastException. aStatusId may be
        ''' Nothing and is passed on unchanged with the underlying RndvAu row, so the status change
        ''' acts on the row the model wraps.
        ''' </summary>
        Public Sub ChangeStatus(aAttribute As Model.IAttribute, aStatusId As Decimal?) Implements IAttributeProcedures.ChangeStatus
            Dim lAttribute = CType(aAttribute, RnD.Model.Attribute(Of Model.EF.RndvAu))

            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lAttribute.InternalDTO)

        End Sub

        ''' <summary>
        ''' Implemented as a private member, so it can only be called through IAttributeProcedures.
        ''' T names the kind of object that owns the attribute. The method returns Nothing, not an
        ''' empty list, when no row matches, so callers must test for it.
        ''' </summary>
        Private Function IAttributeProcedures_GetValueList(Of T As Model.BaseTypes.IHasAttributes)(aAttribute As Model.IAttribute) As List(Of Common.Model.IValueListItem) Implements IAttributeProcedures.GetValueList
            ' Built on the same factory session whose context is searched below, so the lookup and
            ' the value list share one context.
            Dim lAttributeValueList As New BusinessLayer.EF.Attribute.AttributeValueList(BusinessObjectFactory.GenericFactorySession)
            Dim lAttribute As Model.EF.RndvAu = Nothing
            ' GetType(T) must exactly equal one of these interface types; a concrete class or an
            ' unlisted interface falls through to Case Else. For example, GetValueList(Of
            ' Model.ISample) searches RndvScAu by parent, attribute ID and sequence, while
            ' GetValueList(Of Model.IUser) searches RndvUsAu.
            Select Case GetType(T)
                Case GetType(Model.ISample)
                    ' Each branch follows the same pattern: find the parent-attribute link by
                    ' ParentId, ID and Sequence, then take its RndvAu navigation; a missing link
                    ' leaves lAttribute as Nothing.
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvScAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.ISampleType)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvStAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IRequest)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvRqAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IRequestType)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvRtAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.ISpecification)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvSpAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IMaterial)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvMaterialAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IWorksheet)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvWsAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IWorksheetType)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvWtAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IPlate)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvPlAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IChart)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvChAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IChartType)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvCyAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IContact)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvContactAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IUser)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvUsAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IDocument)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvDcAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IEquipment)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvEqAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                Case GetType(Model.IWorkspace)
                    Dim lScAu = BusinessObjectFactory.GenericFactorySession.Context.RndvWpAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ParentId, aAttribute.ID.Value, aAttribute.Sequence)
                    If Not lScAu Is Nothing Then
                        lAttribute = lScAu.RndvAu
                    End If

                ' With no parent table, the attribute row is fetched directly by ID and
                ' AttributeVersion, so ParentId and Sequence are ignored here and AttributeVersion
                ' must hold a value.
                Case Else
                    lAttribute = BusinessObjectFactory.GenericFactorySession.Context.RndvAu.FindFast(BusinessObjectFactory.GenericFactorySession.Context, aAttribute.ID.Value, aAttribute.AttributeVersion.Value)
            End Select

            ' The list type and format come from the found row itself. Cast(Of IValueListItem)
            ' throws InvalidCastException if any returned item does not implement that interface.
            If Not lAttribute Is Nothing Then
                Return lAttributeValueList.FillValueList(lAttribute, lAttribute.VALUE_LIST_TP, Nothing, lAttribute.FORMAT).Cast(Of Common.Model.IValueListItem).ToList
            Else
                Return Nothing
            End If

        End Function

    End Class


End Namespace
