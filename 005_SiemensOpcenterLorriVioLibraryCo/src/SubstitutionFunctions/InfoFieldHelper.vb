' Gathers the values of one named info field from a request and from its parent request into a
' single semicolon-separated string for use from substitution syntax. The request's own info cards
' are scanned first. The parent is then found through GetParentRequestId and loaded through the
' API, so the request's values come before the parent's. A debug log entry records the result
' after each stage.
Imports RnD.Common.SubstitutionSyntax
Imports RnD.API
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF
Imports Siemens.OpcenterLorriVioLibrary.Common.Extensions

Namespace SubstitutionFunctions
    Public Class InfoFieldHelper
        Implements ISubstitutable

        ReadOnly mDatabaseContext As RnDConnection
        ReadOnly mApi As IAPI
        ReadOnly mLogger As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(InfoFieldHelper))

        ''' <summary>
        ''' The database context is used only to look up the parent request id, and the API is used
        ''' to load that parent.
        ''' </summary>
        Public Sub New(aDatabaseContext As RnDConnection, aApi As IAPI)
            mDatabaseContext = aDatabaseContext
            mApi = aApi
        End Sub

        Protected ReadOnly Property Log As LorriVio.Logger.ILog
            Get
                Return mLogger
            End Get
        End Property

        Protected ReadOnly Property Api As IAPI
            Get
                Return mApi
            End Get
        End Property

        ''' <summary>
        ''' This function collects all infocard infofield stuff from a request and its parent request and returns a string containing all values.
        ''' </summary>
        Public Function GetRqFieldValues(aField As String, aRequest As IRequest) As String
            ' Stays empty when nothing matches, so a missing field or a null request returns an
            ' empty string rather than Nothing.
            Dim result = String.Empty

            If aRequest IsNot Nothing AndAlso aRequest.InfoCards IsNot Nothing Then
                For Each infoCard As IInfoCard In aRequest.InfoCards
                    If infoCard.InfoFields IsNot Nothing Then
                        For Each infoField As IInfoField In infoCard.InfoFields
                            If infoField.ShortDescription = aField AndAlso Not String.IsNullOrWhiteSpace(infoField.InfoFieldValue) Then
                                ' Matching is by exact ShortDescription, and blank or
                                ' whitespace-only values are skipped. A value is appended only if
                                ' the result does not already contain it as a substring, so values
                                ' "AB", "A", "C" give "AB;C", because "A" is found inside "AB".
                                If String.IsNullOrEmpty(result) Then
                                    result = infoField.InfoFieldValue
                                ElseIf Not result.Contains(infoField.InfoFieldValue) Then
                                    result = $"{result};{infoField.InfoFieldValue}"
                                End If
                            End If
                        Next
                    End If
                Next
            End If

            Log.DebugFormat("After child rq : {0} evaluation, contains : {1}", aRequest?.ShortDescription, result)


            ' Without a request there is no parent lookup. If there is no parent id, or the API
            ' returns Nothing for it, the result from the request alone is kept.
            If aRequest IsNot Nothing Then
                Dim parentId = aRequest.GetParentRequestId(mDatabaseContext)

                If parentId.HasValue Then
                    Dim parentRq = Api.Request.GetRequest(parentId)

                    If parentRq IsNot Nothing AndAlso parentRq.InfoCards IsNot Nothing Then
                        For Each infoCard As IInfoCard In parentRq.InfoCards
                            If infoCard.InfoFields IsNot Nothing Then
                                For Each infoField As IInfoField In infoCard.InfoFields
                                    ' The same substring check runs against the combined result,
                                    ' so a value present on both the request and its parent
                                    ' appears only once.
                                    If infoField.ShortDescription = aField AndAlso Not String.IsNullOrWhiteSpace(infoField.InfoFieldValue) Then
                                        If String.IsNullOrEmpty(result) Then
                                            result = infoField.InfoFieldValue
                                        ElseIf Not result.Contains(infoField.InfoFieldValue) Then
                                            result = $"{result};{infoField.InfoFieldValue}"
                                        End If
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            End If

            Log.DebugFormat("After parent rq : {0} evaluation, contains : {1}", aRequest?.ShortDescription, result)

            Return result
        End Function
    End Class
End Namespace
