' Parses a printf-style number format into flags, width and precision. The constructor hands the
' text to DecodeFormat, which fills Flags, Width, Precision and the separator position. The
' read-only properties then resolve conflicts between flags. For example, "+-8.3" gives show-sign
' and left-justify, width 8 and precision 3.
Imports System.Collections.ObjectModel
Imports RnD.Common.Exceptions

Namespace Utilities
Friend Class FormattedNumber

  Private ReadOnly mFormatType As Format
  ''' <summary>
  ''' A value of -1 means the format has no decimal separator. ContainsDecimalSeparator depends on
  ''' this value.
  ''' </summary>
  Private mDotPosition As Integer = -1
  Private Const SPACE_FOR_SIGN As String = " "
  Private Const ZERO_PADDING As String = "0"
  Private Const SHOW_SIGN As String = "+"
  Private Const LEFT_JUSTIFY As String = "-"
  Private Shared ReadOnly sFlagTypes() As String = New String() {SPACE_FOR_SIGN, ZERO_PADDING, SHOW_SIGN, LEFT_JUSTIFY}

  Public Sub New(ByVal aFormatType As Format, ByVal aFormat As String)
    Me.New(aFormatType, aFormat, True)
  End Sub

  ''' <summary>
  ''' When aThrowOnInvalidCast is False, a bad width or precision falls back to 0 instead of raising
  ''' BusinessException.
  ''' </summary>
  Public Sub New(ByVal aFormatType As Format, ByVal aFormat As String, ByVal aThrowOnInvalidCast As Boolean)
    Me.mFormatType = aFormatType
    Me.DecodeFormat(aFormat, aThrowOnInvalidCast)
  End Sub

  Public Property Flags As New Collection(Of String)

  Public Property Precision As Integer? = Nothing

  Public Property Width As Integer = 0

  Public ReadOnly Property FormatType As Format
    Get
      Return Me.mFormatType
    End Get
  End Property

  Public ReadOnly Property PadWithZeros As Boolean
    Get
      ' Zero padding is ignored when left justification is also requested, and for the Integer
      ' format type.
      Return Me.Flags.Contains(ZERO_PADDING) AndAlso Not Me.LeftJustify AndAlso Not Me.FormatType = Format.Integer
    End Get
  End Property

  Public ReadOnly Property LeftJustify As Boolean
    Get
      Return Me.Flags.Contains(LEFT_JUSTIFY)
    End Get
  End Property

  Public ReadOnly Property ShowSign As Boolean
    Get
      Return Me.Flags.Contains(SHOW_SIGN)
    End Get
  End Property

  Public ReadOnly Property SpaceForSign As Boolean
    Get
      ' An explicit plus sign takes precedence over the space reserved for a sign.
      Return Me.Flags.Contains(SPACE_FOR_SIGN) AndAlso Not Me.ShowSign
    End Get
  End Property

  Public ReadOnly Property ContainsDecimalSeparator As Boolean
    Get
      Return Me.mDotPosition >= 0
    End Get
  End Property

  ''' <summary>
  ''' Leading flag characters are read first, then the rest is split at the invariant ".".
  ''' </summary>
  Protected Sub DecodeFormat(ByVal aFormat As String, ByVal aThrowOnInvalidCast As Boolean)
    Dim lString As String = aFormat.Trim()

    'Get Flags
    Do
      If (lString.Length <= 0) Then
        ' If nothing follows the flags, Width stays 0 and Precision stays Nothing.
        Return
      End If
      Dim lChar As String = lString.Substring(0, 1)
      If (FormattedNumber.sFlagTypes.Contains(lChar)) Then
        If (Not Me.Flags.Contains(lChar)) Then
          Me.Flags.Add(lChar)
        Else
          ' A second "0" is taken as the first digit of the width, so "08" and "00" both parse. A
          ' repeated "+", "-" or space throws even when aThrowOnInvalidCast is False.
          If (lChar = ZERO_PADDING) Then
            Exit Do
          Else
            Throw New BusinessException(String.Format(Constants.CustomConstants.Culture, "Invalid flags in format {0}", aFormat), BusinessError.GenericFormattingError)
          End If
        End If
        lString = lString.Substring(1)
      Else
        Exit Do
      End If
    Loop

    'Get Width and Precision
    Dim lParseSucceededWidth As Boolean? = Nothing
    Dim lParseSucceededPrecision As Boolean? = Nothing
    Dim lPrecision As Integer

    ' This uses the invariant separator, so the format is read the same way whatever the current
    ' culture is.
    Me.mDotPosition = lString.IndexOf(System.Globalization.NumberFormatInfo.InvariantInfo.NumberDecimalSeparator, StringComparison.Ordinal)
    If (Me.mDotPosition < 0) Then
      lParseSucceededWidth = Integer.TryParse(lString, Me.Width)
    ElseIf (Me.mDotPosition > 0) Then
      lParseSucceededWidth = Integer.TryParse(lString.Substring(0, mDotPosition), Me.Width)
      lParseSucceededPrecision = Integer.TryParse(lString.Substring(Me.mDotPosition + 1, lString.Length - Me.mDotPosition - 1), lPrecision)
    Else
      ' A format such as ".2" sets only the precision. A bare "." fails to parse its empty
      ' precision.
      lParseSucceededPrecision = Integer.TryParse(lString.Substring(1), lPrecision)
    End If

    If (lParseSucceededWidth.HasValue AndAlso Not lParseSucceededWidth.Value) Then
      If (aThrowOnInvalidCast) Then
        Throw New BusinessException(String.Format(Constants.CustomConstants.Culture, "Invalid width in format {0}", aFormat), BusinessError.GenericFormattingError)
      Else
        Me.Width = 0
      End If
    End If

    If (lParseSucceededPrecision.HasValue) Then
      If (lParseSucceededPrecision.Value) Then
        Me.Precision = lPrecision
      Else
        If (aThrowOnInvalidCast) Then
          Throw New BusinessException(String.Format(Constants.CustomConstants.Culture, "Invalid precision in format {0}", aFormat), BusinessError.GenericFormattingError)
        Else
          Me.Precision = 0
        End If
      End If
    End If

  End Sub

End Class
End Namespace
