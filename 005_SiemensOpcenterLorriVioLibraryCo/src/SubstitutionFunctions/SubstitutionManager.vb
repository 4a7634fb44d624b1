' Supplies the fixed set of substitution function objects and registers them on a substitution
' context.
Imports RnD.API
Imports RnD.Common.SubstitutionSyntax
Imports RnD.Model.EF
Imports RnD.Model.SubstitutionSyntax

Namespace SubstitutionFunctions
    Public Class SubstitutionManager
        ''' <summary>
        ''' Each call builds new instances, so every context gets its own objects, with the same
        ''' connection and API passed to those that take them.
        ''' </summary>
        Public Shared Function GetSubstitutionFunctions(aContext As RnDConnection, aApi As IAPI) As ISubstitutable()
            Return New ISubstitutable() {
                New Utilities(),
                New InfoFieldHelper(aContext, aApi),
                New UtilitiesWithDbAccess(aContext),
                New Html() With {.DatabaseContext = aContext, .Api = aApi}
            }
        End Function

        Public Shared Sub LoadSubstitutionFunctions(aSubstitutionEvaluationContext As SubstitutionContext, aApi As IAPI, aDbContext As RnDConnection)

            ' A null context is ignored rather than raising an error. Html.TableOfObject calls
            ' this for every table it builds, so each build registers a fresh set, including a new
            ' Html.
            If aSubstitutionEvaluationContext IsNot Nothing Then

                Dim substitutionFunctions = SubstitutionManager.GetSubstitutionFunctions(aDbContext, aApi)

                For Each o In substitutionFunctions
                    aSubstitutionEvaluationContext.Functions.Add(o)
                Next
            End If
        End Sub

    End Class

End Namespace
