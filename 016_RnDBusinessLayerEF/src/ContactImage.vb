' Creates, reads and saves contact image records. CreateNewContactImage builds an unsaved DTO
' stamped with the client-time-zone clock and the session user. GetImageFull projects one
' RndvContactDc row into the same DTO shape. SubmitContactImage receives a DTO pair, looks up the
' stored row by the new DTO's ID, and either adds a new row or copies the DTO onto the existing
' row, all through Session.Context.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Timezone.TimeZone
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.UserManagement
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Public Class ContactImage : Inherits Base.BusinessObject : Implements IContactImage
    Friend Sub New(aSession As Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary>
    ''' Created on first use and then reused, so every CreateNewContactImage call on this instance
    ''' shares one TimeZone bound to the same Session.
    ''' </summary>
    Private ReadOnly Property TimeZone As EF.Timezone.TimeZone
        Get
            If mTimeZone Is Nothing Then
                mTimeZone = New EF.Timezone.TimeZone(Session)
            End If
            Return mTimeZone
        End Get
    End Property
    Private mTimeZone As EF.Timezone.TimeZone


    ''' <summary>
    ''' The file name becomes Description and the type becomes ToolTip. The DTO is only built here;
    ''' nothing reaches the context until it is passed to SubmitContactImage.
    ''' </summary>
    Public Function CreateNewContactImage(aFileName As String, aData As Byte(), aType As String) As ContactImageDTO Implements IContactImage.CreateNewContactImage

        Dim newImage As New ContactImageDTO With {
                .Description = aFileName,
                .Data = aData,
                .ToolTip = aType,
                .CreationDate = TimeZone.ClientTimeZoneNow,
                .CreatedBy = Session.User.UserId
            }
        Return newImage
    End Function


    Friend Function GetImageFull(aContactId As Decimal) As ContactImageDTO Implements Global.RnD.BusinessLayer.Interfaces.UserManagement.IContactImage.GetImageFull

        ' SingleOrDefault returns Nothing when no row has this id, and throws if more than one
        ' does. A null CREATED_BY is reported as 0.
        Return (From DC In Session.Context.RndvContactDc
                Where DC.DC = aContactId
                Select New ContactImageDTO With {.ID = DC.DC, .Description = DC.DESCRIPTION,
                                                 .CreationDate = DC.CREATION_DATE, .CreatedBy = If(DC.CREATED_BY.HasValue, DC.CREATED_BY.Value, 0),
                                                 .ToolTip = DC.TOOLTIP,
                                                 .Data = DC.DATA
                                            }).SingleOrDefault

    End Function

#Region " Save "

    Friend Function SubmitContactImage(aNewContactImage As ContactImageDTO, aOldContactImage As ContactImageDTO) As ContactImageDTO

        Dim comparer As KellermanSoftware.CompareNetObjects.ComparisonResult

        ' Runs before the lookup, but the result is used only when a stored row already exists.
        comparer = Utilities.CompareObjectsUtils.GetObjectComparer(GetType(ContactImageDTO)).Compare(aNewContactImage, aOldContactImage)

        Dim contImage As RndvContactDc = Session.Context.RndvContactDc.FindFast(Session.Context, aNewContactImage.ID)

        ' A missing row is inserted whatever the comparison found. An existing row with no
        ' differences is left untouched, so resubmitting an unchanged image does nothing.
        If contImage Is Nothing Then
            InsertContactImage(aNewContactImage)
        ElseIf comparer.Differences.Any Then
            UpdateContactImage(aNewContactImage, contImage)
        End If

        ' The caller gets back the same instance it passed in, not a reloaded entity.
        Return aNewContactImage

    End Function

    Private Sub InsertContactImage(aNewImage As ContactImageDTO)
        Dim rndvContact As New RndvContactDc
        Common.CustomMapper.Map(aNewImage, rndvContact)
        Session.Context.RndvContactDc.AddFast(Session.Context, rndvContact)
    End Sub
    Private Sub UpdateContactImage(aNewImage As ContactImageDTO, ByRef aRndvContactDc As RndvContactDc)
        Common.CustomMapper.Map(aNewImage, aRndvContactDc)
    End Sub

#End Region

End Class
