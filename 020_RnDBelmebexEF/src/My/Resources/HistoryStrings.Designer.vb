Namespace My.Resources

    '''<summary>
    '''  The texts of the specifications' own history rows (the SaveChanges comment), keyed by the What
    '''  code they describe.
    '''</summary>
    Friend Class HistoryStrings

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("RnD.Belmebex.EF.HistoryStrings", GetType(HistoryStrings).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

    End Class

End Namespace
