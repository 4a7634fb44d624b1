' Answers competence questions for a method ID and version by querying the method-competence view
' (RndvMtCm), the user-competence view (RndvUsCm) and training requests through the shared Session
' context. CheckCertification is the main decision: it filters a user's competences down to those
' the method requires, then asks UserCompetences whether any of them is certified. UserCompetences
' is created lazily and shares this object's Session, so every query here runs against the same
' context and user.
Imports Microsoft.VisualBasic
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.UserManagement
Imports RnD.Common.Enums
Imports PostSharp.Patterns.Diagnostics

Namespace Sample

    Partial Public Class SampleMethodCompetences
        Inherits BusinessObject
        Implements BusinessLayer.Interfaces.Sample.ISampleMethodCompetences

        Friend Sub New(aSession As EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection))

            MyBase.New(aSession)

        End Sub

#Region "Get Method"

        ''' <summary>
        ''' Get list of competences.
        ''' </summary>
        ''' <returns>List of Competence Header objects</returns>
        <Aspects.WriteLog> _
        Friend Function GetAll(aMethodId As Decimal?, aMethodVersion As Decimal?) As IEnumerable(Of BusinessLayer.Interfaces.Model.CompetenceHeaderDTO) Implements BusinessLayer.Interfaces.Sample.ISampleMethodCompetences.GetAll

            ' The compiled mapper projects each link row to a CompetenceHeaderDTO, and ToList runs
            ' the query at once instead of returning a deferred sequence.
            Return Session.Context.RndvMtCm.Where(Function(x) x.MT = aMethodId AndAlso x.VERSION = aMethodVersion).Select(CustomMapper.RndvMtCm_DtoCompiled).ToList

        End Function

        ''' <summary>
        ''' Check if, for the Method ID and version, there is at least one UserCompetence associated with a relavant competence code
        ''' </summary>
        <Aspects.WriteLog> _
        Friend Function CheckCertification(aMethodId As Decimal?, aMethodVersion As Decimal?, aUserId As Decimal) As Boolean

            ' These two database users skip every competence check and are always treated as
            ' certified.
            If (Session.User.DatabaseUser = "EventManager" OrElse Session.User.DatabaseUser = "RnDAdmin") Then

                Return True

            Else

                Dim lListMethodCompetencies = Session.Context.RndvMtCm.Where(Function(x) x.MT = aMethodId AndAlso x.VERSION = aMethodVersion).Select(CustomMapper.RndvMtCm_DtoCompiled).ToList
                ' A method version with no linked competences demands nothing, so any user passes.
                If lListMethodCompetencies.Count = 0 Then

                    Return True

                Else

                    ' All of the user's competence rows are loaded once and then matched in memory
                    ' for each method competence.
                    Dim lListUserCompetencies = Session.Context.RndvUsCm.Where(Function(x) x.US = aUserId).ToList

                    If lListUserCompetencies.Count = 0 Then

                        Return False

                    Else

                        Dim lListCompetencies As New List(Of Global.RnD.Model.EF.RndvUsCm)
                        For Each lCm As BusinessLayer.Interfaces.Model.CompetenceHeaderDTO In lListMethodCompetencies

                            ' Each method competence contributes at most one user row. Example: if
                            ' the method needs competences 5 and 7 and the user holds 7 and 9,
                            ' only the row for 7 is kept.
                            Dim lSingleCoUs = (From lUsComp In lListUserCompetencies Where lCm.ID = lUsComp.CM).FirstOrDefault

                            If lSingleCoUs IsNot Nothing Then lListCompetencies.Add(lSingleCoUs)

                        Next

                        If lListCompetencies.Count = 0 Then

                            Return False

                        Else

                            For Each lUsCm In lListCompetencies

                                ' Returns on the first certified match. Any other NullableBool
                                ' result counts as not certified.
                                If UserCompetences.GetCompetenceCertification(lUsCm.US, lUsCm.CM) = NullableBool.True Then Return True

                            Next

                            Return False

                        End If

                    End If

                End If

            End If

        End Function

        ''' <summary>
        ''' Checks if the sample has training requests.
        '''</summary>
        <Aspects.WriteLog> _
        Friend Function IsTrainingRequest(aSampleId As Decimal?) As Boolean

            ' Every "TR" request is loaded with its sample links, and the sample match is done in
            ' memory. aSampleId.Value requires a non-null ID as soon as any link is tested.
            Dim lListTrainingRequests As List(Of RequestRecord) = (From lRq In Session.Context.RndvRq.Include("RndvRqSc") Where lRq.RT_CL = "TR").ToList

            If lListTrainingRequests IsNot Nothing Then

                For Each lTR In lListTrainingRequests
                    If lTR.RndvRqSc.FirstOrDefault(Function(x) x.SC = aSampleId.Value) IsNot Nothing Then
                        Return True
                    End If
                Next

            End If

            Return False

        End Function

        ''' <summary>
        ''' Check that the Method version has competences associated to it, 
        ''' otherwise the method cannot be assigned to the Sample
        ''' </summary>
        <Aspects.WriteLog> _
        Friend Function MethodHasCompetences(aMethodId As Decimal?, aMethodVersion As Decimal?) As Boolean

            ' Only a count runs against the database, so no rows are materialised.
            Return (From lCm In Session.Context.RndvMtCm Where lCm.MT = aMethodId AndAlso lCm.VERSION = aMethodVersion).Count > 0

        End Function

#End Region

        ''' <summary>
        ''' Stays Nothing until the property below first needs it.
        ''' </summary>
        Private mUserCompetences As UserManagement.UserCompetences

        ''' <summary>
        ''' Built on first access with this object's Session, then reused for later certification
        ''' checks.
        ''' </summary>
        Private ReadOnly Property UserCompetences As UserManagement.UserCompetences
            Get
                If mUserCompetences Is Nothing Then
                    mUserCompetences = New UserManagement.UserCompetences(Session)
                End If
                Return mUserCompetences
            End Get
        End Property

    End Class

End Namespace
