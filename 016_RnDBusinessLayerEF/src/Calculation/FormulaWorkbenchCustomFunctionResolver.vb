' Runs named Formula Workbench custom calculations for a calculated parameter cell.
' EvaluateCustomFunction finds the cell's material and parameter, then passes them to the custom
' function with the arguments and a request. The request is built lazily from the DTO given at
' construction, and the material lookup is built lazily from that request. Saving is turned off
' while the custom code runs, and the earlier setting is put back afterwards. Failures come out as
' translated BusinessExceptions.
Imports System.Transactions
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Customizations.Interfaces.v830
Imports RnD.Customizations.Interfaces.v830.FWB
Imports RnD.Customizations.Interfaces.v830.Model
Imports RnD.CustomFunctionTypes
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.FWB
Imports RnD.Model.BaseTypes

Namespace Calculation
Public Class FormulaWorkbenchCustomFunctionResolver
    Inherits BusinessObject
    Implements IFormulaWorkbenchCustomFunctionResolver

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(FormulaWorkbenchCustomFunctionResolver))

    ''' <summary>
    ''' Cached customization view of mRequestDTO, created on first read of Request.
    ''' </summary>
    Private mRequest As RnD.Model.IRequest = Nothing

    Private ReadOnly Property Request As RnD.Model.IRequest
        Get
            If Me.mRequest Is Nothing Then
                ' Turns the DTO into a customization object, then switches off data-layer
                ' synchronization on the request, each of its info cards and each card's info
                ' fields.
                mRequest = CType(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(mRequestDTO), RnD.Model.IRequest)
                CType(mRequest, RnD.Model.BaseTypes.ISynchronizable).DataLayerSyncronizationEnabled = False

                If mRequestDTO.InfoCards IsNot Nothing AndAlso mRequestDTO.InfoCards.Any() Then
                    For Each Card As RnD.Model.IInfoCard In mRequest.InfoCards
                        CType(Card, RnD.Model.BaseTypes.ISynchronizable).DataLayerSyncronizationEnabled = False
                        ' Single throws unless exactly one card matches both ID and NodeNumber.
                        Dim infoCard = mRequest.InfoCards.Single(Function(aCard) aCard.ID.Value = Card.ID.Value AndAlso aCard.NodeNumber.Value = Card.NodeNumber.Value)
                        If infoCard.InfoFields IsNot Nothing AndAlso infoCard.InfoFields.Any() Then
                            For Each ifc In Card.InfoFields
                                CType(ifc, RnD.Model.BaseTypes.ISynchronizable).DataLayerSyncronizationEnabled = False
                            Next
                        End If
                    Next
                End If
            End If
            Return mRequest
        End Get
    End Property


    Private mMaterials As Dictionary(Of Decimal, RnD.Model.FWB.IFormulationMaterial)

    Private ReadOnly Property Materials As Dictionary(Of Decimal, RnD.Model.FWB.IFormulationMaterial)
        Get
            ' Built only once: later reads return the same dictionary, even if the request's
            ' material tree changes.
            If mMaterials Is Nothing Then
                mMaterials = New Dictionary(Of Decimal, RnD.Model.FWB.IFormulationMaterial)()
                BuildMaterialDictionary(Me.Request.FormulationMaterial)
            End If
            Return mMaterials
        End Get
    End Property

    Private ReadOnly mRequestDTO As RequestFullDTO

    Friend Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection), ByVal aRequest As RequestFullDTO)
        MyBase.New(aSession)
        mRequestDTO = aRequest
    End Sub

    Friend Function EvaluateCustomFunction(ByVal aFunctionName As String, ByVal aArguments As List(Of Object), ByVal aCalculatedCellDTO As BaseDTO) As IValueType Implements IFormulaWorkbenchCustomFunctionResolver.EvaluateCustomFunction
        Dim returnValue As IValueType = EmptyValue.Instance
        ' MaterialUniqueID and ParameterID on this cell pick the material and parameter passed to
        ' the custom code.
        Dim paramHeaderDTO = TryCast(aCalculatedCellDTO, FormulationCalculatedParameterDTO)
        ' An unknown material ID gives Nothing here, and GetCalcParam then also returns Nothing;
        ' both reach Execute as they are.
        Dim material = GetMaterial(paramHeaderDTO.MaterialUniqueID)
        Dim param = GetCalcParam(material, paramHeaderDTO.ParameterID)
        Dim function_ = Session.CustomFunctionResolver.GetCustomFunction(Of IFormulaWorkbenchCustomCalculation)(aFunctionName)

        If function_ Is Nothing Then
            ' The translated message is formatted with the function name as its first placeholder.
            Throw New BusinessException(String.Format(GetTranslatedException(NameOf(CustomExceptionTranslationKey.NoCustomFunction)), aFunctionName))
        End If
        ' The earlier flag is kept so that Finally restores it rather than forcing False, which
        ' keeps an outer caller's setting intact.
        Dim prevSaveChangesDisabled = Session.SaveChangesDisabled
        Try
            Session.SaveChangesDisabled = True
            ' The scope wraps only the Execute call, so the lookup and setup above it fall outside
            ' it.
            Using New Utilities.CustomCodeStopwatchScope(Session, function_)
                returnValue = function_.Execute(aArguments, Me.Request, material, param)
            End Using
        Catch ex As Exception
            Dim message As String = $"Custom function invocation '{aFunctionName}' of type '{GetType(IFormulaWorkbenchCustomCalculation).Name}' failed!"
            Log.Error(message, ex)
            Throw New BusinessException(String.Format(GetTranslatedException(NameOf(CustomExceptionTranslationKey.CustomFunctionInvocationFailed)), aFunctionName, GetType(IFormulaWorkbenchCustomCalculation).Name))
        Finally
            Session.SaveChangesDisabled = prevSaveChangesDisabled
        End Try


        ' A Nothing result from custom code becomes EmptyValue.Instance, so callers never receive
        ' Nothing.
        If returnValue Is Nothing Then
            Return EmptyValue.Instance
        Else
            Return returnValue
        End If
    End Function


    ''' <summary>
    ''' Walks the material tree depth-first, keyed by ID; the first node seen with an ID wins.
    ''' Example: root 1 with children 2 and 3, where 3 also contains an ID 2, gives keys {1, 2, 3},
    ''' and key 2 keeps the direct child.
    ''' </summary>
    Private Sub BuildMaterialDictionary(ByVal aRootMat As RnD.Model.FWB.IFormulationMaterial)
        If aRootMat IsNot Nothing Then
            If Not Me.mMaterials.ContainsKey(aRootMat.ID.Value) Then
                Me.mMaterials.Add(aRootMat.ID.Value, aRootMat)
            End If

            If aRootMat.Materials IsNot Nothing Then
                For Each childMaterial In aRootMat.Materials
                    BuildMaterialDictionary(childMaterial)
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns Nothing instead of throwing when the ID is not in the tree.
    ''' </summary>
    Private Function GetMaterial(ByVal aUniqueId As Decimal) As RnD.Model.FWB.IFormulationMaterial
        Dim resMat As RnD.Model.FWB.IFormulationMaterial = Nothing
        If Me.Materials.ContainsKey(aUniqueId) Then
            resMat = Me.Materials(aUniqueId)
        End If
        Return resMat
    End Function

    Private Shared Function GetCalcParam(ByVal aMaterial As RnD.Model.FWB.IFormulationMaterial, ByVal aCalcParamId As Decimal) As RnD.Model.FWB.IFormulationCalculatedParameter
        ' Takes the first parameter whose ID matches, and gives Nothing when the material or its
        ' parameter list is missing.
        Return If(aMaterial IsNot Nothing AndAlso aMaterial.CalculatedParameters IsNot Nothing, aMaterial.CalculatedParameters.FirstOrDefault(Function(x) x.ID.Value = aCalcParamId), Nothing)
    End Function

End Class
End Namespace
