' Builds the solver folder path from the dynamic-library system setting in the session's context,
' expanding environment variables and appending the solver folder name, or throws a translated
' business exception when the setting is missing.
Imports RnD.Model.EF
Imports PostSharp.Patterns.Diagnostics
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Common.Utilities

Namespace SolverService
    Friend Class AssemblyManager
        Inherits Base.SessionObject
        ' the customer library folder's setting, and the solver's folder under it
        Private Const mDatabaseDynamicLibrarySettingName As String = CustomFunctions.AssemblyManager.mDatabaseDynamicLibrarySettingName
        Private Const mSolverFolderPath As String = "Solver"
        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        <Log>
        Public Function GetPath() As String
            Dim path As RndvSystem = Session.Context.RndvSystem.FindFast(Session.Context, mDatabaseDynamicLibrarySettingName)
            Dim solverPath As String
            If path IsNot Nothing Then
                solverPath = path.SETTING_VALUE
            Else
                ' The message's placeholder is filled with the setting entity's type name.
                Throw New BusinessException(String.Format(GetTranslatedException("NoDynamicLibraries"), GetType(RndvSystem).Name))
            End If
            ' The folder name is appended with no separator, so the setting value must end with
            ' one: "...\Libs\" gives "...\Libs\Solver".
            Return PathResolver.ResolveEnvironmentVariables(solverPath) & mSolverFolderPath
        End Function

    End Class

End Namespace
