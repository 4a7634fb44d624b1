' Represents one component line of a formulation that belongs to a parent material and recomputes
' the rolled-up component list whenever its quantity changes. The quantity calculator comes from
' the pointer kept by the base class or, if that pointer is empty, from the parent material. For
' copying, ClearDataBeforeCopy detaches the parent material and hands it back keyed by property
' name, and RestoreDataAfterCopy reattaches it. These two must be called in that order around the
' copy.
Imports Newtonsoft.Json
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Namespace FWB.Model

    Public Class FormulationComponentDTO
        Inherits FormulationComponentHeaderDTO
        Implements IHasSpecialCopy
        ''' <summary>
        ''' Backing field for Quantity, so the setter can store the value before it starts a
        ''' recalculation.
        ''' </summary>
        Private mQuantity As Double?

        <JsonConstructor>
        Public Sub New()

            AllowModify = AllowModify.ReadOnly

        End Sub

        ''' <summary>
        ''' Wires the line to its parent material and calculator at once, so the first Quantity
        ''' assignment can rebuild the parent's rolled-up list.
        ''' </summary>
        Public Sub New(aParentMat As FormulationMaterialDTO, aQtyCalculator As IFormulationQuantityCalculations)

            AllowModify = AllowModify.ReadOnly

            MaterialObject = aParentMat

            SetQuantityCalculator(aQtyCalculator)

        End Sub
        <JsonIgnore>
        Public Property MaterialObject As FormulationMaterialDTO

        ''' <summary>
        ''' With a zero pointer the parent material's calculator is used instead. With no parent
        ''' either, Nothing is returned and the Quantity setter skips recalculation.
        ''' </summary>
        Public Overrides Function GetQuantityCalculator() As IFormulationQuantityCalculations
            If QuantityCalculatorPtr = IntPtr.Zero Then
                If MaterialObject IsNot Nothing Then
                    Return MaterialObject.GetQuantityCalculator
                End If
                Return Nothing
            End If
            Return MyBase.GetQuantityCalculator
        End Function

        Public Property Quantity As Double?
            Get
                Return mQuantity
            End Get
            Set(value As Double?)
                ' The value is stored first, so the rebuild below already sees the new quantity.
                mQuantity = value

                Dim qtyCalculator = Me.GetQuantityCalculator

                ' When a calculation is already running, no new rebuild starts, so assignments
                ' made during one do not trigger another.
                If qtyCalculator IsNot Nothing AndAlso qtyCalculator.CalculationInProcess = False Then

                    qtyCalculator.BuildRolledupFormulationComponentList(MaterialObject)

                End If
            End Set
        End Property

        Public Property StringQuantity As String
        Public Property AllowModify As AllowModify

        Public Overrides ReadOnly Property ObjectType As Enums.ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.FormulationBuilderComponentLine
            End Get
        End Property

        Public Function ClearDataBeforeCopy() As Dictionary(Of String, Object) Implements IHasSpecialCopy.ClearDataBeforeCopy
            Dim data As New Dictionary(Of String, Object)
            ' The key is the property name taken from the lambda, which is the same text matched
            ' by the Case in RestoreDataAfterCopy.
            data.Add(Utils.GetPropertyName(Of FormulationMaterialDTO)(Function() Me.MaterialObject), Me.MaterialObject)
            ' Clearing the reference keeps the parent material out of the copied object.
            Me.MaterialObject = Nothing
            Return data
        End Function

        Public Sub RestoreDataAfterCopy(aData As Dictionary(Of String, Object)) Implements IHasSpecialCopy.RestoreDataAfterCopy
            ' A Nothing or empty dictionary leaves MaterialObject as it is, and keys other than
            ' the MaterialObject name are ignored.
            If aData IsNot Nothing AndAlso aData.Any Then
                For Each key In aData.Keys
                    Select Case key
                        Case Utils.GetPropertyName(Of FormulationMaterialDTO)(Function() Me.MaterialObject)
                            Me.MaterialObject = CType(aData(key), FormulationMaterialDTO)
                    End Select
                Next
            End If
        End Sub
    End Class
End Namespace
