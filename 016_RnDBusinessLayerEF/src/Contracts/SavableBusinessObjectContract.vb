' Provides a base for savable business objects in which most overrides of SavableBusinessObject
' have no real implementation. AddEntity, UpdateEntity, GetAuthorization and GetEventDetails throw
' NotSupportedException, with a translated message looked up by the key "MethodCalledExplicitly".
' CheckVersion, InitAndSaveAttributes and ValidateValues do nothing. Through the generic
' parameters, the initializer, stub and result types pass unchanged to the base class.
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Base

Namespace Contracts

    Friend MustInherit Class SavableBusinessObjectContract(Of TInitializer As IInitializer, TStub As ISavableStub, TResult)
        Inherits SavableBusinessObject(Of TInitializer, TStub, TResult)

#Region "Constructors"

        ''' <summary>
        ''' The constructor only passes the session to the base constructor. Because it is Private,
        ''' a class outside this type cannot chain to it.
        ''' </summary>
        Private Sub New(ByVal aSession As ISession(Of RnDConnection))

            MyBase.New(aSession)
        End Sub
#End Region

#Region "Protected Functions"

        ''' <summary>
        ''' Any caller that reaches this override gets NotSupportedException, not a result, so the
        ''' save path cannot add an entity through this base.
        ''' </summary>
        Protected Overrides Function AddEntity(ByVal aStubToAdd As TStub) As TResult
            ' This function should be implemented in the class.
            Throw New NotSupportedException(GetTranslatedException("MethodCalledExplicitly"))
        End Function

        Protected Overrides Sub CheckVersion(ByVal aStubToCheck As TStub)
            ' This function should be implemented in the class.
        End Sub

        Protected Overrides Function GetAuthorization(ByVal aStubToAuthorize As TStub,  _
                                                      Optional ByVal aGetFromParent As Boolean = False) As _
            ObjectAuthorization
            ' This function should be implemented in the class.
            Throw New NotSupportedException(GetTranslatedException("MethodCalledExplicitly"))
        End Function

        Protected Overrides Function GetEventDetails(ByVal aStub As TStub) As String
            ' This function should be implemented in the class.
            Throw New NotSupportedException(GetTranslatedException("MethodCalledExplicitly"))
        End Function

        ''' <summary>
        ''' This override is empty, so no attributes are initialized or saved after an add or update
        ''' unless a derived class overrides it.
        ''' </summary>
        Protected Overrides Sub InitAndSaveAttributes(ByVal aStubToSave As TStub, ByVal aResult As TResult)
        End Sub

        Protected Overrides Function UpdateEntity(ByVal aStubToUpdate As TStub) As TResult
            ' This function should be implemented in the class.
            Throw New NotSupportedException(GetTranslatedException("MethodCalledExplicitly"))
        End Function

        ''' <summary>
        ''' This override is empty, so every stub passes validation at this level.
        ''' </summary>
        Protected Overrides Sub ValidateValues(ByVal aStubToValidate As TStub)
        End Sub

#End Region

    End Class

End Namespace
