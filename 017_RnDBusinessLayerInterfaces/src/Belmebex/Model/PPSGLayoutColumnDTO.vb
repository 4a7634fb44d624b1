' Interprets one layout column's COL_TP code: substring tests classify the column, and the text
' after the last '@' yields either a field name or a number.
Namespace Belmebex.Model
Public Class PPSGLayoutColumnDTO

    Public Property DISPLAY_TITLE As String
    Public Property COL_TP As String
    Public Property SEQ As Decimal
    Public Property LY As Decimal
    Public Property LY_VERSION As Decimal

    Public Function IsAttributeField() As Boolean
        Return COL_TP.Contains("AU_VTP")
    End Function
    Public Function IsDynamicAttributeField() As Boolean
        Return COL_TP.Contains("DA_VTP")
    End Function

    ''' <summary>
    ''' Returns -1 for non-dynamic columns; with COL_TP "DA_VTP@3" the tail "3" parses to 3.
    ''' </summary>
    Public Function GetDynamicAttributeOrderNumber() As Decimal
        If Not IsDynamicAttributeField() Then
            Return -1
        End If

        Return Decimal.Parse(COL_TP.Split("@"c).Last())
    End Function

    Public Function GetFieldNameFromLayout() As String
        Return COL_TP.Split("@"c).Last()
    End Function

    ''' <summary>
    ''' Unlike the dynamic variant, this parses without any type check, so a non-numeric tail throws
    ''' FormatException.
    ''' </summary>
    Public Function GetAttributeIdFromLayout() As Decimal
        Return Decimal.Parse(COL_TP.Split("@"c).Last())
    End Function

    Public Function IsValueField() As Boolean
        Return COL_TP.Contains("STDPROP_VTP")
    End Function

End Class
End Namespace
