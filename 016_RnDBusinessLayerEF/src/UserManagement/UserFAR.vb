' Answers functional access right queries from the RndvMyFaList rows in the session context, where
' each row pairs application, feature and topic strings with an FA flag. GetFAR maps topics to
' flags for one application and feature, GetAllFars turns every row into typed enum values, and
' UserHasFar checks one combination. A right counts as granted only when FA equals
' NullableBool.True.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports RnD.Common.Enums.FunctionalAccessRights

Namespace UserManagement

    Public Class UserFAR
        Inherits Base.SessionObject
        Implements IUserFAR

        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(UserFAR))

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Rebuilt on each call, so a topic can be added only once per call; Dictionary.Add throws
        ''' on a repeated key.
        ''' </summary>
        Private mFAR As New Dictionary(Of String, Boolean)

        Public Function GetFAR(ByVal application As String, ByVal feature As String) As Dictionary(Of String, Boolean) Implements IUserFAR.GetFAR
            ' The field is replaced, not cleared, so a dictionary returned by an earlier call is
            ' not changed by this one.
            mFAR = New Dictionary(Of String, Boolean)
            For Each userFARItem In (From t In Session.Context.RndvMyFaList Where t.APPLIC = application AndAlso
                                         t.FEATURE = feature)
                ' Any FA value other than NullableBool.True maps to False.
                If (userFARItem.FA = NullableBool.True) Then
                    mFAR.Add(userFARItem.TOPIC, True)
                Else
                    mFAR.Add(userFARItem.TOPIC, False)
                End If
            Next
            Return mFAR
        End Function

        Public Function GetAllFars() As List(Of UserFarDTO) Implements IUserFAR.GetAllFars
            Dim lUserFarList = Session.Context.RndvMyFaList.ToList()
            Dim lResult = New List(Of UserFarDTO)
            For Each lUserFar In lUserFarList
                Try
                    ' Enum.Parse matches the stored strings against enum member names. A row whose
                    ' application, feature or topic does not match throws here, and that row is
                    ' left out of the result.
                    lResult.Add(
                        New UserFarDTO With
                        {
                            .Application = CType([Enum].Parse(GetType(FunctionalAccessRights.APPLIC),
                                                              lUserFar.APPLIC), FunctionalAccessRights.APPLIC),
                            .Feature = CType([Enum].Parse(GetType(FunctionalAccessRights.FEATURE),
                                                          lUserFar.FEATURE), FunctionalAccessRights.FEATURE),
                            .Topic = CType([Enum].Parse(GetType(FunctionalAccessRights.TOPIC),
                                                        lUserFar.TOPIC), FunctionalAccessRights.TOPIC),
                            .IsEnabled = lUserFar.FA = NullableBool.True
                        }
                    )
                Catch ex As Exception
                    ' The translated text serves as a format string for the three raw values, so
                    ' the failing row is logged and the loop goes on with the remaining rows.
                    Log.Error(String.Format(GetTranslatedException("FARInconsistency"), lUserFar.APPLIC,
                                            lUserFar.FEATURE, lUserFar.TOPIC))
                End Try
            Next
            Return lResult
        End Function

        Public Function UserHasFar(ByVal aApplication As APPLIC, ByVal aFeature As FEATURE, ByVal aTopic As TOPIC) _
            As Boolean Implements IUserFAR.UserHasFar
            Dim lApplication As String = aApplication.ToString()
            Dim lFeature As String = aFeature.ToString()
            Dim lTopic As String = aTopic.ToString()
            ' The enum names are compared with the stored strings, and if several rows match, only
            ' the first one returned decides.
            Dim lUserFarremp As RndvMyFaList = (From t In Session.Context.RndvMyFaList Where t.APPLIC = lApplication AndAlso
                                        t.FEATURE = lFeature AndAlso
                                        t.TOPIC = lTopic).FirstOrDefault()
            ' A missing row gives False, the same result as a row whose flag is not True.
            Return lUserFarremp IsNot Nothing AndAlso lUserFarremp.FA = NullableBool.True
        End Function
    End Class

End Namespace
