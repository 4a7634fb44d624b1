' Builds a new study as a StudyFullDTO with default values: ID one, write access, modification
' allowed, and empty attribute, info card and info field lists. Callers get an object ready to
' edit without any database work.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Study
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Study

Public Class Study
    Inherits Base.BusinessObject
    Implements IStudy

    Friend Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    Friend Function Create(aProtocolId As Decimal?, aProtocolVersion As Decimal?, taskType As String, task As String, taskFilterDtos As List(Of TaskFilterDTO)) As StudyFullDTO Implements IStudy.Create
        Dim pStudyFull As New StudyFullDTO

        pStudyFull.ID = System.Decimal.One
        ' The casts reach the access and modify flags through the HasComputedAllowModify type.
        CType(pStudyFull, HasComputedAllowModify).AccessRight = Global.RnD.Common.Enums.AccessRight.Write
        pStudyFull.Attributes = New List(Of AttributeDTO)
        pStudyFull.InfoCards = New List(Of StudyInfoCardDTO)
        pStudyFull.InfoFields = New List(Of StudyInfoFieldDTO)
        CType(pStudyFull, HasComputedAllowModify).StatusAllowModify = AllowModify.Yes

        Return pStudyFull
    End Function

End Class
End Namespace
