' Presents one workspace content DTO as a read-only IWorkspaceObject, and each property passes a
' single DTO field straight through. Two properties read fields with other names: ObjectType reads
' EntityObjectType and UniqueId reads UNIQUE_ID.
Imports RnD.API
Imports RnD.Common.Enums
Imports RnD.Customizations.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF

Namespace Model


    Public Class WorkspaceObject
        Inherits CustomizationObject(Of WorkspaceObjectDTO, EF.RndvWpContent)
        Implements IWorkspaceObject


#Region "Constructor Interaction with Business Layer DTO"

        ''' <summary>
        ''' Friend, so only code in this assembly can create an instance without a DTO.
        ''' </summary>
        Friend Sub New()
            MyBase.New()
        End Sub


        Public Sub New(ByVal aWorskpaceObject As WorkspaceObjectDTO, ByVal aApi As IAPI)
            MyBase.New(aWorskpaceObject, aApi)
        End Sub

#End Region

#Region "IWorkspaceObject interface"

        Public ReadOnly Property Workspace As Decimal? Implements IWorkspaceObject.Workspace
            Get
                Return InternalDTO.Workspace
            End Get
        End Property

        Public ReadOnly Property ShortDescription As String Implements IWorkspaceObject.ShortDescription
            Get
                Return Me.InternalDTO.ShortDescription
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IWorkspaceObject.Description
            Get
                Return Me.InternalDTO.Description
            End Get
        End Property

        ''' <summary>
        ''' Returned as the String from EntityObjectType, unlike the ObjectType enum on the
        ''' worksheet type wrapper.
        ''' </summary>
        Public ReadOnly Property ObjectType As String Implements IWorkspaceObject.ObjectType
            Get
                Return Me.InternalDTO.EntityObjectType
            End Get
        End Property

        Public ReadOnly Property Sequence As Decimal? Implements IWorkspaceObject.Sequence
            Get
                Return Me.InternalDTO.Sequence
            End Get
        End Property

        ''' <summary>
        ''' Non-nullable, unlike Workspace and Sequence, so callers always get a Decimal.
        ''' </summary>
        Public ReadOnly Property UniqueId As Decimal Implements IWorkspaceObject.UniqueId
            Get
                Return Me.InternalDTO.UNIQUE_ID
            End Get
        End Property

#End Region


        Friend Overrides Sub CommitChanges()
            Throw New NotImplementedException()
        End Sub
    End Class
End Namespace
