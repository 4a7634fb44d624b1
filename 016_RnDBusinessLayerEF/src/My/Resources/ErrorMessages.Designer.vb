'''<summary>
'''  The keys of the business error messages (GetTranslatedException takes a key and looks it up in the
'''  translated BusinessExceptions resources); the values are their English texts. Strongly typed like
'''  My.Resources.HistoryStrings, in the project's root namespace where its callers name it.
'''</summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
Friend Class ErrorMessages

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                resourceMan = New Global.System.Resources.ResourceManager("RnD.BusinessLayer.EF.ErrorMessages", GetType(ErrorMessages).Assembly)
            End If
            Return resourceMan
        End Get
    End Property

    Friend Shared ReadOnly Property NoActiveTask() As String
        Get
            Return ResourceManager.GetString("NoActiveTask", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ObjectCanNotBeAssignedToIteself() As String
        Get
            Return ResourceManager.GetString("ObjectCanNotBeAssignedToIteself", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ObjectCanNotBeAssignedTwice() As String
        Get
            Return ResourceManager.GetString("ObjectCanNotBeAssignedTwice", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SampleNotYetAssignedToSample() As String
        Get
            Return ResourceManager.GetString("SampleNotYetAssignedToSample", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SampleWithIdNotFound() As String
        Get
            Return ResourceManager.GetString("SampleWithIdNotFound", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property CustomFunctionFailed() As String
        Get
            Return ResourceManager.GetString("CustomFunctionFailed", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property InvalidUserProfileID() As String
        Get
            Return ResourceManager.GetString("InvalidUserProfileID", resourceCulture)
        End Get
    End Property
End Class
