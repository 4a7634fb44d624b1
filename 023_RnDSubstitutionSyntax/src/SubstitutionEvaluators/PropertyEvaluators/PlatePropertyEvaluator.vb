' Resolves named properties of a plate record for the substitution syntax. EvaluateObject passes
' the context, property name, template and context factory to the inherited GetPropertyValue,
' along with a map from names to lambdas. PlatePropertyMap builds that map on first access and
' reuses it after that. Each lambda receives the plate, the template and the factory. Most lambdas
' ignore the last two and return one plate field, while the InfoCards, InfoFields and Attributes
' entries use them to evaluate the rest of the expression.
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace SubstitutionEvaluators.PropertyEvaluators

    Public Class PlatePropertyEvaluator : Inherits BasePropertyEvaluator

        ''' <summary>
        ''' Stays Nothing until PlatePropertyMap first reads it, then holds one entry per supported
        ''' property name.
        ''' </summary>
        Private mPlatePropertyMap As Dictionary(Of String, Func(Of PlateFullDTO, String, ISubstitutionContextFactory, Object))

        Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object
            ' The PlateFullDTO type argument matches the first parameter of every lambda in the
            ' map.
            Return GetPropertyValue(Of PlateFullDTO)(aContext, aPropertyName, PlatePropertyMap, aTemplate, aSubsContextFactory)
        End Function

#Region "Init Property Map"
        Private Sub InitializePlatePropertyMap()
            ' Keys use the default case-sensitive string comparer. Some keys differ from the field
            ' they read: "CreatedById" returns CreatedBy and "IsActive" returns Active. The
            ' InfoCards entry passes the template before the plate. The AllowModify entry converts
            ' the plate with CType to HasComputedAllowModify, which throws if the plate cannot be
            ' converted.
            mPlatePropertyMap = New Dictionary(Of String, Func(Of PlateFullDTO, String, ISubstitutionContextFactory, Object)) From {
                {"InfoCards", Function(x, t, p) EvaluateCurrentExpressionAsInfoCards(Of PlateFullDTO)(t, x, p)},
                {"InfoFields", Function(x, t, p) EvaluateCurrentExpressionAsInfoFields(t, GetInfoFields(x.InfoCards), p)},
                {"Attributes", Function(x, t, p) EvaluateCurrentExpressionAsAttribute(t, x, p, ObjectType.Plate)},
                {NameOf(PlateFullDTO.ID), Function(x, t, p) x.ID},
                {NameOf(PlateFullDTO.ShortDescription), Function(x, t, p) x.ShortDescription},
                {"CreatedById", Function(x, t, p) x.CreatedBy},
                {NameOf(PlateFullDTO.CreatedByUsername), Function(x, t, p) x.CreatedByUsername},
                {NameOf(PlateFullDTO.CreationDate), Function(x, t, p) x.CreationDate},
                {NameOf(PlateFullDTO.AllowModify), Function(x, t, p) CType(x, HasComputedAllowModify).AllowModify},
                {"IsActive", Function(x, t, p) x.Active},
                {NameOf(PlateFullDTO.Status), Function(x, t, p) x.Status},
                {NameOf(PlateFullDTO.StatusDescription), Function(x, t, p) x.StatusDescription},
                {NameOf(PlateFullDTO.LifeCycleDescription), Function(x, t, p) x.LifeCycleDescription},
                {NameOf(PlateFullDTO.AccessRight), Function(x, t, p) x.AccessRight},
                {NameOf(PlateFullDTO.Description), Function(x, t, p) x.Description},
                {"LifeCycle", Function(x, t, p) x.LifeCycle},
                {NameOf(PlateFullDTO.LifeCycleVersion), Function(x, t, p) x.LifeCycleVersion},
                {NameOf(PlateFullDTO.ExecutionStartDate), Function(x, t, p) x.ExecutionStartDate},
                {NameOf(PlateFullDTO.ExecutionEndDate), Function(x, t, p) x.ExecutionEndDate},
                {NameOf(PlateFullDTO.Priority), Function(x, t, p) x.Priority},
                {NameOf(PlateFullDTO.Date1), Function(x, t, p) x.Date1},
                {NameOf(PlateFullDTO.Date2), Function(x, t, p) x.Date2},
                {NameOf(PlateFullDTO.Date3), Function(x, t, p) x.Date3},
                {NameOf(PlateFullDTO.Date4), Function(x, t, p) x.Date4},
                {NameOf(PlateFullDTO.Date5), Function(x, t, p) x.Date5},
                {NameOf(PlateFullDTO.ModifyReason), Function(x, t, p) x.ModifyReason}
            }

        End Sub

        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            Throw New NotImplementedException()
        End Function

#End Region

        Private ReadOnly Property PlatePropertyMap As Dictionary(Of String, Func(Of PlateFullDTO, String, ISubstitutionContextFactory, Object))
            Get
                ' Builds the dictionary once, so later reads return the same instance.
                If mPlatePropertyMap Is Nothing Then
                    InitializePlatePropertyMap()
                End If
                Return mPlatePropertyMap
            End Get
        End Property
    End Class
End Namespace
