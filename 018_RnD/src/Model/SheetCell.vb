Imports System
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods

Namespace Model
    ''' <summary>
    ''' Wrapper over one cell's keys, content and formatting. Every member is writable, but setters
    ''' only touch the DTO and raise no property change notification.
    ''' </summary>
    Public Class SheetCell
        Inherits BaseCustomisationObject(Of SheetCellDTO)
        Implements ISheetCell

        ''' <summary>
        ''' Both arguments pass directly to the base constructor. The cell keeps no state of its own
        ''' beyond what the base holds.
        ''' </summary>
        Public Sub New(aSheetCell As SheetCellDTO, aApi As API.IAPI)
            MyBase.New(aSheetCell, aApi)
        End Sub


        ''' <summary>
        ''' The body is empty, so committing this wrapper writes nothing by itself. Every edit made
        ''' through the setters below stays only in the DTO.
        ''' </summary>
        Friend Overrides Sub CommitChanges()

        End Sub


#Region " SpreadSheetID"

        ''' <summary>
        ''' This is one of four identifying keys: SpreadSheetID, WorkSheetID, SheetRowID and ID. All
        ''' four are writable, and no setter checks them against one another.
        ''' </summary>
        Public Property SpreadSheetID As Decimal Implements ISheetCell.SpreadSheetID
            Get
                Return InternalDTO.SpreadSheetID
            End Get
            Set(value As Decimal)
                ' Decimal.CompareTo returns 0 for numerically equal values, so 1.0 and 1.00 count
                ' as the same key and nothing is written.
                If value.CompareTo(SpreadSheetID) <> 0 Then
                    InternalDTO.SpreadSheetID = value
                End If
            End Set
        End Property
#End Region


        ''' <summary>
        ''' The rule is the same as for SpreadSheetID: CompareTo decides, and an equal number leaves
        ''' the DTO alone.
        ''' </summary>
        Public Property WorkSheetID As Decimal Implements ISheetCell.WorkSheetID
            Get
                Return InternalDTO.WorkSheetID
            End Get
            Set(value As Decimal)
                ' The comparison reads through the WorkSheetID getter, which returns the DTO
                ' value, so the check is always against the stored number.
                If value.CompareTo(WorkSheetID) <> 0 Then
                    InternalDTO.WorkSheetID = value
                End If
            End Set
        End Property

#Region "Sheet"
        ''' <summary>
        ''' The row key can be changed freely. Moving a cell to another row here changes only this
        ''' DTO field and nothing in any row collection.
        ''' </summary>
        Public Property SheetRowID As Decimal Implements ISheetCell.SheetRowID
            Get
                Return InternalDTO.SheetRowID
            End Get
            Set(value As Decimal)
                If value.CompareTo(SheetRowID) <> 0 Then
                    InternalDTO.SheetRowID = value
                End If
            End Set
        End Property
#End Region

#Region " ID"

        ''' <summary>
        ''' ID is writable on a cell but read-only on SpreadWorkSheet, so a cell's own key can be
        ''' reassigned through this wrapper.
        ''' </summary>
        Public Property ID As Decimal Implements ISheetCell.ID
            Get
                Return InternalDTO.ID
            End Get
            Set(value As Decimal)
                ' This rewrites only the cell's own key in the DTO. SheetRowID, WorkSheetID and
                ' SpreadSheetID keep their values.
                If value.CompareTo(ID) <> 0 Then
                    InternalDTO.ID = value
                End If
            End Set
        End Property
#End Region


#Region " Background"
        ''' <summary>
        ''' Colour text is stored as given. Nothing here validates its form.
        ''' </summary>
        Public Property Background As String Implements ISheetCell.Background
            Get
                Return InternalDTO.Background
            End Get
            Set(value As String)
                ' Text setters compare with String.Compare, so Nothing can be assigned. Nothing
                ' compares as different from any text and is replaced. The comparison is
                ' culture-sensitive and case-sensitive, so changing "Red" to "red" is still
                ' written.
                If String.Compare(value, Background) <> 0 Then
                    InternalDTO.Background = value
                End If
            End Set
        End Property

#End Region
#Region "Bold"

        ''' <summary>
        ''' Bold is Boolean?, so it can be cleared to Nothing as well as set to True or False.
        ''' Whether clearing counts as a change depends on IsEqualTo.
        ''' </summary>
        Public Property Bold As Boolean? Implements ISheetCell.Bold
            Get
                Return InternalDTO.Bold
            End Get
            Set(value As Boolean?)
                ' Nullable flags go through IsEqualTo. The DTO is written only when it reports a
                ' difference.
                If Not value.IsEqualTo(Bold) Then
                    InternalDTO.Bold = value
                End If
            End Set
        End Property
#End Region

#Region "Color"
        ''' <summary>
        ''' Color follows the same String.Compare rule as Background: case and Nothing both count as
        ''' differences.
        ''' </summary>
        Public Property Color As String Implements ISheetCell.Color
            Get
                Return InternalDTO.Color
            End Get
            Set(value As String)
                If String.Compare(value, Color) <> 0 Then
                    InternalDTO.Color = value
                End If
            End Set
        End Property

#End Region

#Region "Editor"
        ''' <summary>
        ''' Editor is held as free text and passed through unchanged.
        ''' </summary>
        Public Property Editor As String Implements ISheetCell.Editor
            Get
                Return InternalDTO.Editor
            End Get
            Set(value As String)
                If String.Compare(value, Editor) <> 0 Then
                    InternalDTO.Editor = value
                End If
            End Set
        End Property

#End Region

#Region " Enable"

        ''' <summary>
        ''' Enable is a nullable flag like Bold and uses the same IsEqualTo gate.
        ''' </summary>
        Public Property Enable As Boolean? Implements ISheetCell.Enable
            Get
                Return InternalDTO.Enable
            End Get
            Set(value As Boolean?)
                If Not value.IsEqualTo(Enable) Then
                    InternalDTO.Enable = value
                End If
            End Set
        End Property
#End Region


#Region " FontFamily"
        ''' <summary>
        ''' A font name that differs only in letter case from the stored one is still treated as new
        ''' and written.
        ''' </summary>
        Public Property FontFamily As String Implements ISheetCell.FontFamily
            Get
                Return InternalDTO.FontFamily
            End Get
            Set(value As String)
                If String.Compare(value, FontFamily) <> 0 Then
                    InternalDTO.FontFamily = value
                End If
            End Set
        End Property

#End Region

#Region " FontSize"
        ''' <summary>
        ''' FontSize is Decimal?, not Decimal, so it goes through IsEqualTo rather than the
        ''' CompareTo check used by the key setters.
        ''' </summary>
        Public Property FontSize As Decimal? Implements ISheetCell.FontSize
            Get
                Return InternalDTO.FontSize
            End Get
            Set(value As Decimal?)
                If Not value.IsEqualTo(FontSize) Then
                    InternalDTO.FontSize = value
                End If
            End Set
        End Property
#End Region

#Region "Format"
        Public Property Format As String Implements ISheetCell.Format
            Get
                Return InternalDTO.Format
            End Get
            Set(value As String)
                ' The format is stored as given, and Value is not reformatted here.
                If String.Compare(value, Format) <> 0 Then
                    InternalDTO.Format = value
                End If
            End Set
        End Property

#End Region


#Region "Formula"
        ''' <summary>
        ''' Formula and Value are independent fields. Setting one leaves the other exactly as it
        ''' was.
        ''' </summary>
        Public Property Formula As String Implements ISheetCell.Formula
            Get
                Return InternalDTO.Formula
            End Get
            Set(value As String)
                ' The formula text is stored as given, and Value is not recalculated here.
                If String.Compare(value, Formula) <> 0 Then
                    InternalDTO.Formula = value
                End If
            End Set
        End Property

#End Region
#Region " Italic"

        ''' <summary>
        ''' Italic is a nullable flag handled the same way as Bold and Underline.
        ''' </summary>
        Public Property Italic As Boolean? Implements ISheetCell.Italic
            Get
                Return InternalDTO.Italic
            End Get
            Set(value As Boolean?)
                If Not value.IsEqualTo(Italic) Then
                    InternalDTO.Italic = value
                End If
            End Set
        End Property

#End Region

#Region " Link"

        ''' <summary>
        ''' The link text is stored without checks, and Nothing is accepted like in every other text
        ''' setter.
        ''' </summary>
        Public Property Link As String Implements ISheetCell.Link
            Get
                Return InternalDTO.Link
            End Get
            Set(value As String)
                If String.Compare(value, Link) <> 0 Then
                    InternalDTO.Link = value
                End If
            End Set
        End Property

#End Region

#Region " TextAlign"
        ''' <summary>
        ''' TextAlign and VerticalAlign are plain strings, not enums, so any text is accepted and
        ''' stored.
        ''' </summary>
        Public Property TextAlign As String Implements ISheetCell.TextAlign
            Get
                Return InternalDTO.TextAlign
            End Get
            Set(value As String)
                If String.Compare(value, TextAlign) <> 0 Then
                    InternalDTO.TextAlign = value
                End If
            End Set
        End Property

#End Region

#Region "Underline"
        ''' <summary>
        ''' Underline follows the same IsEqualTo rule as the other Boolean? members.
        ''' </summary>
        Public Property Underline As Boolean? Implements ISheetCell.Underline
            Get
                Return InternalDTO.Underline
            End Get
            Set(value As Boolean?)
                If Not value.IsEqualTo(Underline) Then
                    InternalDTO.Underline = value
                End If
            End Set
        End Property

#End Region

#Region " Value"
        ''' <summary>
        ''' Visual Basic names are case-insensitive, so inside this setter the name Value means the
        ''' parameter. That is why the setter reads InternalDTO.Value rather than the property.
        ''' </summary>
        Public Property Value As String Implements ISheetCell.Value
            Get
                Return InternalDTO.Value
            End Get
            Set(value As String)
                ' Compared against InternalDTO.Value directly. The same Nothing rule as the other
                ' text setters applies.
                If String.Compare(value, InternalDTO.Value) <> 0 Then
                    InternalDTO.Value = value
                End If
            End Set
        End Property

#End Region

#Region "VerticalAlign"

        ''' <summary>
        ''' This is stored verbatim. A value such as "Top" and one such as "top" differ under
        ''' String.Compare, so switching between them is written.
        ''' </summary>
        Public Property VerticalAlign As String Implements ISheetCell.VerticalAlign
            Get
                Return InternalDTO.VerticalAlign
            End Get
            Set(value As String)
                If String.Compare(value, VerticalAlign) <> 0 Then
                    InternalDTO.VerticalAlign = value
                End If
            End Set
        End Property

#End Region

#Region " Wrap"
        ''' <summary>
        ''' Wrap is the last formatting flag and follows the same IsEqualTo gate as the other
        ''' Boolean? members.
        ''' </summary>
        Public Property Wrap As Boolean? Implements ISheetCell.Wrap
            Get
                Return InternalDTO.Wrap
            End Get
            Set(value As Boolean?)
                If Not value.IsEqualTo(Wrap) Then
                    InternalDTO.Wrap = value
                End If
            End Set
        End Property

#End Region


    End Class
End Namespace
