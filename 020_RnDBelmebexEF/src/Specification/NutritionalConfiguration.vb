' Finds the parameter-profile grid info field that holds nutritional data for a specification
' version, and which column of it carries the values. The constructor can look up a custom
' function by name from the session, and whether it found one decides the path
' GetNutritionalParameterProfileGrid takes. Without it, the grids are scanned for attribute
' markers. With it, the specification header and grids are wrapped as customization objects and
' passed to the custom function, and its answer is matched back to one of the loaded grids.
' PPSGLevel and Specification are set only through the three-argument constructor.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.Extensions
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.BillOfMaterial
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model
Imports RnD.Model.Belmebex

Namespace Specification
    Public Class NutritionalConfiguration : Inherits RegulatoryExplosionConfigurationBase : Implements INutritionalConfiguration
        Const CUSTOM_FUNCTION_NAME As String = "NutritionalConfiguration"
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(NutritionalConfiguration))

        Private mCustomNutritionalConfiguration As CustomFunctionTypes.INutritionalConfiguration

        ''' <summary>
        ''' Chains to the other constructor with its default of True, so the custom-function lookup
        ''' always runs in this overload.
        ''' </summary>
        Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), aPPSGLevel As PPSGLevel, aSpecification As Decimal)
            Me.New(aSession)
            Me.mPPSGLevel = aPPSGLevel
            Me.mSpecification = aSpecification
        End Sub

        Sub New(aSession As BusinessLayer.EF.Interfaces.ISession(Of Model.EF.RnDConnection), Optional aCheckForCustomConfiguration As Boolean = True)
            MyBase.New(aSession)

            ' Passing False skips the lookup, which leaves mCustomNutritionalConfiguration as
            ' Nothing, so the attribute-based scan is always used.
            If aCheckForCustomConfiguration Then
                'LoadCustom COnfiguration
                Try
                    ' A failed resolution is logged at info level and swallowed, so construction
                    ' still succeeds and the object falls back to the attribute-based path.
                    mCustomNutritionalConfiguration = Session.CustomFunctionResolver.GetCustomFunction(Of CustomFunctionTypes.INutritionalConfiguration)(CUSTOM_FUNCTION_NAME)
                Catch ex As Exception
                    Log.Info($"Error while loading custom Nutritional Configuration '{CUSTOM_FUNCTION_NAME}' [{ex.ToString}])")
                End Try
                ' This is also reached after an exception, so both an unregistered function and
                ' one that failed to load produce this message.
                If mCustomNutritionalConfiguration Is Nothing Then
                    Log.Info($"No custom configuration found for Nutritional Calculation (Missing custom function: '{CUSTOM_FUNCTION_NAME}')")
                End If
            End If
        End Sub

        Public Function GetNutritionalParameterProfileGrid(aSP As Decimal, aVersion As Decimal) As NutritionalGridConfigurationDTO Implements INutritionalConfiguration.GetNutritionalParameterProfileGrid
            'Check all INFOFIELD Grids for the Spec. which has a Nutritional column identified by "Role"=="Nutritional"
            Dim specSetGridIis = GetInfoFieldsWithAttributes(aSP, aVersion, DisplayType.ParameterProfileGrid)

            ' Both branches start from the same list of parameter-profile grids, so the custom
            ' function can only pick among grids the specification actually has.
            If Not Me.CustomConfigurationAvailable Then
                Return IdentifyNutritionalPPGrid(specSetGridIis)
            Else
                'UseCustom ConfigurationS
                Dim cSpecification = New Specification(Me.Session)
                Dim lHeader = cSpecification.GetHeader(aSP, aVersion)
                Dim lSpec = CType(Me.Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lHeader), ISpecification)
                ' Each grid DTO is converted into an IInfoFieldDefinition for the customization
                ' API, keeping the order of specSetGridIis.
                Dim lInfoGridIi = (From sg In specSetGridIis Select Me.Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of IInfoFieldDefinition)(sg)).ToList
                Dim lCustomNutritionalGrid = mCustomNutritionalConfiguration.GetNutritionalParameterProfileGrid(lSpec, lInfoGridIi)
                Return IdentifyNutritionalPPGrid(specSetGridIis, lCustomNutritionalGrid)
            End If
        End Function

        ''' <summary>
        ''' Uses Shadows rather than Overrides and only forwards to the base implementation, so that
        ''' it satisfies the interface member.
        ''' </summary>
        Public Shadows Function IsRelevantToRegulatoryRollUp(aSP As Decimal, aVersion As Decimal) As Boolean Implements INutritionalConfiguration.IsRelevantToRegulatoryRollUp
            Return MyBase.IsRelevantToRegulatoryRollUp(aSP, aVersion)
        End Function

        Private Function IdentifyNutritionalPPGrid(aPPGrids As List(Of InfoFieldFullDTO)) As NutritionalGridConfigurationDTO
            ' The first match wins. A grid qualifies only if it has a Configuration attribute
            ' whose value equals the NutritionalData role description, and a non-empty
            ' NutritionalValue attribute that parses as a NutritionalDataValueColumn. A grid with
            ' the role but an unparseable value is skipped and the search goes on. An empty list,
            ' or one with no qualifying grid, gives Nothing.
            For Each lPPGridII In aPPGrids
                'Attribute 0 IS THE INDICATOR the GRID is relevant
                If lPPGridII.Attributes IsNot Nothing Then
                    Dim lRoleCalculation = lPPGridII.Attributes.Where(Function(x) x.ShortDescription = NutritionalCalculationAttribute.Configuration.GetDescription AndAlso
                                                                                  Not String.IsNullOrEmpty(x.Value) AndAlso x.Value = NutritionalCalculationRole.NutritionalData.GetDescription).FirstOrDefault
                    If lRoleCalculation IsNot Nothing Then
                        'Check if Grid has also a Nutritional Column (Attribute1)
                        Dim lValueTarget = lPPGridII.Attributes.Where(Function(x) x.ShortDescription = NutritionalCalculationAttribute.NutritionalValue.GetDescription AndAlso
                                                                                 Not String.IsNullOrEmpty(x.Value)).FirstOrDefault
                        Dim lValueColumn As NutritionalDataValueColumn
                        If lValueTarget IsNot Nothing AndAlso Not String.IsNullOrEmpty(lValueTarget.Value) _
                            AndAlso System.Enum.TryParse(lValueTarget.Value, lValueColumn) = True Then
                            'Correct PP Found
                            Return New NutritionalGridConfigurationDTO With {.ParameterProfileGridInfoField = lPPGridII,
                                                                             .ValueColumn = lValueColumn}
                        End If
                    End If
                End If
            Next

            Return Nothing
        End Function


        ''' <summary>
        ''' A Nothing custom result gives Nothing, as if no grid were found. Otherwise the grid is
        ''' matched on equal ID, object version and node number. If none matches, a DTO is still
        ''' returned, with a Nothing grid and the custom ValueColumn.
        ''' </summary>
        Private Function IdentifyNutritionalPPGrid(aPPGrids As List(Of InfoFieldFullDTO), aCustomConfiguration As NutritionalGridConfiguration) As NutritionalGridConfigurationDTO
            If aCustomConfiguration IsNot Nothing Then
                Return New NutritionalGridConfigurationDTO With {.ParameterProfileGridInfoField = aPPGrids.FirstOrDefault(Function(x) x.ID.Value = aCustomConfiguration.NutritionalGrid.ID.Value AndAlso x.ObjectVersion.Value = aCustomConfiguration.NutritionalGrid.InfoFieldVersion.Value AndAlso x.InfoFieldNodeNumber.Value = aCustomConfiguration.NutritionalGrid.InfoFieldNodeNumber.Value),
                                                                 .ValueColumn = aCustomConfiguration.ValueColumn}
            End If
            Return Nothing
        End Function

        Private ReadOnly Property CustomConfigurationAvailable As Boolean
            Get
                Return Me.mCustomNutritionalConfiguration IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' These keep their default values (the enum's zero value and 0) unless the three-argument
        ''' constructor is used.
        ''' </summary>
        Private mPPSGLevel As PPSGLevel
        Private mSpecification As Decimal

        ReadOnly Property PPSGLevel As PPSGLevel Implements INutritionalConfiguration.PPSGLevel
            Get
                Return Me.mPPSGLevel
            End Get
        End Property

        ''' <summary>
        ''' It is Private yet implements the interface member, so callers can reach it only through
        ''' an INutritionalConfiguration reference.
        ''' </summary>
        Private ReadOnly Property Specification As Decimal Implements INutritionalConfiguration.Specification
            Get
                Return mSpecification
            End Get
        End Property
    End Class
End Namespace
