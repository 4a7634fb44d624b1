' Validates and registers specification context rows, and builds context DTOs from a list of
' sequenced key values. InitializeContext only fills a new SpecificationContextDTO in memory and
' does not touch the session context. AddContext checks that the specification and material can be
' found, replaces missing keys with empty strings, maps the DTO through the lazily created
' assembler and hands the entity to AddFast on the shared session context. All data access goes
' through the session passed to the constructor and held by BusinessObject.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Belmebex.EF.ModelAssembler
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Exceptions
Imports RnD.Common.Rebex.Logging
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Belmebex.Specification
    Public Class SpecificationContexts
        Inherits BusinessObject
        Implements ISpecificationContexts

        ''' <summary>
        ''' Friend scope means only code in this assembly can create the object; the session is kept
        ''' by the base class for every later lookup.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Operations"

        Public Function GetAll(ByVal aSpecificationId As Decimal, ByVal aContextId As Decimal) As IQueryable(Of SpecificationContextDTO) Implements ISpecificationContexts.GetAll

        End Function
        Public Function AddContext(aSpecificationContext As SpecificationContextDTO) As SpecificationContextDTO Implements ISpecificationContexts.AddContext
            Dim lSpecificationContext = New SpecificationContextDTO
            ' Find takes the specification id and version as key values and checks entities
            ' already tracked before querying the store; when neither finds the row a
            ' BusinessException is thrown with a translated message.
            Dim rndvSp As RndvSp = MyBase.Session.Context.RndvSp.Find(aSpecificationContext.SpecificationId, aSpecificationContext.SpecificationVersion)
            If rndvSp Is Nothing Then
                Throw New BusinessException(GetTranslatedException("SpecificationNotFound"))
            End If
            ' Local only searches entities the context already tracks and runs no query, so the
            ' material must have been loaded earlier in the session. The exception below is thrown
            ' only when both lookups return Nothing.
            Dim material = MyBase.Session.Context.RndvMaterial.Local.FirstOrDefault(
                                                Function(ma)
                                                    Return ma.MA = aSpecificationContext.MaterialId
                                                End Function)
            Dim inventMaterial = MyBase.Session.Context.RndvMaterial.Local.FirstOrDefault(
                                                Function(ma)
                                                    Return ma.MA = aSpecificationContext.MaterialId
                                                End Function)
            If material Is Nothing AndAlso inventMaterial Is Nothing Then
                Throw New BusinessException(GetTranslatedException("MaterialNotFound"))
            End If

            ' This changes the caller's DTO, so the mapped entity and the returned object both
            ' carry empty strings instead of Nothing in the five key fields.
            If aSpecificationContext.SP_Key1 Is Nothing Then aSpecificationContext.SP_Key1 = String.Empty
            If aSpecificationContext.SP_Key2 Is Nothing Then aSpecificationContext.SP_Key2 = String.Empty
            If aSpecificationContext.SP_Key3 Is Nothing Then aSpecificationContext.SP_Key3 = String.Empty
            If aSpecificationContext.SP_Key4 Is Nothing Then aSpecificationContext.SP_Key4 = String.Empty
            If aSpecificationContext.SP_Key5 Is Nothing Then aSpecificationContext.SP_Key5 = String.Empty

            ' Mapping comes after the key normalization so that the entity gets the empty-string
            ' values.
            Dim specificationContextEF = SpecificationContextAssembler.Map(aSpecificationContext)
            lSpecificationContext = aSpecificationContext
            MyBase.Session.Context.RndvSpContext.AddFast(MyBase.Session.Context, specificationContextEF)
            ' The result is the caller's own DTO instance with its keys normalized, not an object
            ' read back from the entity.
            Return lSpecificationContext
        End Function

        Public Function InitializeContext(aSpecificationId As Decimal, aSpecificationVersion As Decimal, aSpecContext As Decimal, aMaterialId As Decimal, aContextWithKeys As List(Of ContextKeyDTO)) As SpecificationContextDTO
            Dim specificationContext As New SpecificationContextDTO
            specificationContext.SpecificationId = aSpecificationId
            specificationContext.SpecificationVersion = aSpecificationVersion
            specificationContext.MaterialId = aMaterialId
            specificationContext.ContextId = aSpecContext
            ' Each key takes the Value of the first entry with the matching Sequence, or "" when
            ' there is none. For example, entries (1,"A") and (3,"C") give "A", "", "C", "", "".
            ' Entries with a sequence outside 1 to 5 are ignored.
            specificationContext.SP_Key1 = If(aContextWithKeys.FirstOrDefault(Function(x) x.Sequence = 1) Is Nothing, "", aContextWithKeys.FirstOrDefault(Function(x) x.Sequence = 1).Value)
            specificationContext.SP_Key2 = If(aContextWithKeys.FirstOrDefault(Function(x) x.Sequence = 2) Is Nothing, "", aContextWithKeys.FirstOrDefault(Function(x) x.Sequence = 2).Value)
            specificationContext.SP_Key3 = If(aContextWithKeys.FirstOrDefault(Function(x) x.Sequence = 3) Is Nothing, "", aContextWithKeys.FirstOrDefault(Function(x) x.Sequence = 3).Value)
            specificationContext.SP_Key4 = If(aContextWithKeys.FirstOrDefault(Function(x) x.Sequence = 4) Is Nothing, "", aContextWithKeys.FirstOrDefault(Function(x) x.Sequence = 4).Value)
            specificationContext.SP_Key5 = If(aContextWithKeys.FirstOrDefault(Function(x) x.Sequence = 5) Is Nothing, "", aContextWithKeys.FirstOrDefault(Function(x) x.Sequence = 5).Value)

            Return specificationContext

        End Function

#End Region

#Region "Properties"

        Private _mSpecificationContextAssembler As SpecificationContextAssembler = Nothing
        ''' <summary>
        ''' The assembler is created on first access and the same instance is reused for the life of
        ''' this object.
        ''' </summary>
        Public ReadOnly Property SpecificationContextAssembler() As SpecificationContextAssembler
            Get
                If (_mSpecificationContextAssembler Is Nothing) Then
                    _mSpecificationContextAssembler = New SpecificationContextAssembler
                End If
                Return _mSpecificationContextAssembler
            End Get
        End Property

#End Region

    End Class
End Namespace
