Option Explicit On
Option Strict On

Namespace Constants
''' <summary>
''' Contains entity key definitions and their string representations.
''' </summary>
    <CodeDom.Compiler.GeneratedCode("DbAPI", "v1.0")> NotInheritable Public Class CodeMaskElement
        ' Y: The last digit of the year. 
        ' YY: The last two digits of the year. 
        ' YYYY: The four-digit year. 
        ' MM: The month number. 
        ' MMM:The month name. 
        ' DDD: The day of the year. 
        ' DD: The day of the month. 
        ' D: The day of the week. 
        ' hh - hour
        ' mm - minute
        ' ss - second
        ' WW: The week of the year. 
        ' IY: The last digit of the year of the SDG. 
        ' IYY: The last two digits of the year of the SDG. 
        ' IYYYY: The four-digit year of the SDG. 
        Public Const LAST_DIGIT_OF_YEAR As String = "Y"
        ''' <summary>
        ''' Shorter tokens are prefixes of longer ones ("Y" of "YY" and "YYYY", "MM" of "MMM", "D"
        ''' of "DD" and "DDD"). A mask scanner must try the longest token first, or "YYYY" would be
        ''' read as four "Y" tokens.
        ''' </summary>
        Public Const LAST_TWO_DIGITS_OF_YEAR As String = "YY"
        Public Const FOUR_DIGIT_YEAR As String = "YYYY"
        Public Const MONTH As String = "MM"
        Public Const MONTH_NAME As String = "MMM"
        Public Const DAY_OF_YEAR As String = "DDD"
        Public Const DAY_OF_MONTH As String = "DD"
        Public Const DAY_OF_WEEK As String = "D"
        ''' <summary>
        ''' "hh", "mm" and "ss" are lower case, and "mm" differs from MONTH only by case. Mask
        ''' matching must stay case-sensitive, as COMPARISON_TYPE is.
        ''' </summary>
        Public Const HOUR As String = "hh"
        Public Const MINUTE As String = "mm"
        Public Const SECOND As String = "ss"
        Public Const WEEK_OF_THE_YEAR As String = "WW"

        ''' <summary>
        ''' Each of these contains the plain year token after the "I" ("IYYYY" holds "YYYY"). Match
        ''' them before the plain year tokens.
        ''' </summary>
        Public Const LAST_DIGIT_OF_UNILAB_YEAR As String = "IY"
        Public Const LAST_TWO_DIGITS_OF_UNILAB_YEAR As String = "IYY"
        Public Const UNILAB_YEAR As String = "IYYYY"

        ' Secondary Keys 
        Public Const USER_ID As String = "userid"
        Public Const ST As String = "st"
        Public Const WT As String = "wt"
        Public Const AU As String = "au->"
        Public Const UPAU As String = "upau->"
        Public Const USAU As String = "usau->"
        Public Const ADAU As String = "udau->"
        Public Const RT As String = "rt"
        Public Const RTAU As String = "rtau->"
        Public Const RQ As String = "rq"
        Public Const RQ_SEQ0 As String = "[Rq]Seq0"
        Public Const RQ_SEQ1 As String = "[Rq]Seq1"
        Public Const PT As String = "pt"
        Public Const PTAU As String = "ptau->"
        Public Const SD As String = "sd"
        ''' <summary>
        ''' SD &amp; SEQ0 gives "sd seq0", the same as SD_SEQ0, because SEQ0 and SEQ1 start with a
        ''' space. RQ_SEQ0 cannot be built that way: RQ &amp; SEQ0 gives "rq seq0", not "[Rq]Seq0".
        ''' </summary>
        Public Const SD_SEQ0 As String = "sd seq0"
        Public Const SD_SEQ1 As String = "sd seq1"
        Public Const SEQ0 As String = " seq0"
        Public Const SEQ1 As String = " seq1"

        Public Const DAY_COUNTER As String = "DayCounter"
        Public Const WEEK_COUNTER As String = "WeekCounter"
        Public Const MONTH_COUNTER As String = "MonthCounter"
        Public Const YEAR_COUNTER As String = "YearCounter"
        Public Const DOC_COUNTER As String = "DocCounter"

        Private Sub New()
            'empty constructor to avoid instantiation
        End Sub
    End Class

    ''' <summary>
    ''' Contains constants for frequency units
    ''' they must match frequency unit column in fr table.
    ''' </summary>
    <CodeDom.Compiler.GeneratedCode("DbAPI", "v1.0")> NotInheritable Public Class FrequencyUnitConstants
        Public Const SAMPLE As String = "sc"
        ''' <summary>
        ''' REQUEST and STUDY hold the same text as CodeMaskElement.RQ and SD. Changing one set does
        ''' not change the other.
        ''' </summary>
        Public Const REQUEST As String = "rq"
        Public Const STUDY As String = "sd"

        Private Sub New()
            'empty constructor to avoid instantiation
        End Sub
    End Class

    <CodeDom.Compiler.GeneratedCode("DbAPI", "v1.0")> Public NotInheritable Class CustomConstants
        ' Do not change! UserSpecifier and UserProfileSpecifier are used to
        ' indicate the current record is for a user or user profile.
        Public Const UserSpecifier As Decimal = 1
        Public Const UserProfileSpecifier As Decimal = 2

        Public Const P_NO_VERSION As String = "0"
        Public Const VALUE_NOT_SET As String = "Value not set."

        ''' <summary>
        ''' The negative sentinels from -1 to -7 in this class are all different. A new sentinel
        ''' must take an unused negative value, or it will be taken for an existing one.
        ''' </summary>
        Public Const CURRENT_VERSION As Integer = -1
        Public Const CURRENT_DESCRIPTION As String = "Current"

        Public Const ANY As Integer = -2
        Public Const DYNAMIC As Integer = -3
        Public Const ANY_DESCRIPTION As String = "Any"

        Public Const ANY_COL_ID As String = "~ANY~"
        Public Const ME_COL_ID As String = "ME_TP"
        Public Const MECELL_COL_ID As String = "CELL_TP"

        Public Const SlashItem As Integer = -6

        Public Const AccessRight_ViewUserProfileId As Integer = -4
        Public Const AccessRight_EventManagerViewUserProfileId As Integer = -5

        ''' <summary>
        ''' Both "unspecified" ids are 0. Zero alone cannot tell a user from a profile;
        ''' UserSpecifier and UserProfileSpecifier do that.
        ''' </summary>
        Public Const AccessRight_UserId_Unspecified As Integer = 0
        Public Const AccessRight_UserProfile_Unspecified As Integer = 0

        Public Const HIGHEST As Integer = -7

        Public Const PpPrCustomFunctionType As String = "RndvPpPrAssign"
        Public Const StPpCustomFunctionType As String = "RndvStPpAssign"
        Public Const RtRtCustomFunctionType As String = "RndvRtRtAssign"
        Public Const PrMtCustomFunctionType As String = "RndvPrMtAssign"

        Public Const LimsAdministratorUserName As String = "LimsAdministrator"
        Public Const RnDAdminUserName As String = "RnDAdmin"
        Public Const EventManagerUserName As String = "EventManager"

        ''' <summary>
        ''' This is a property because a CultureInfo cannot be a Const. It always returns the
        ''' invariant culture.
        ''' </summary>
        Public Shared ReadOnly Property Culture As Globalization.CultureInfo
            Get
                Return Globalization.CultureInfo.InvariantCulture
            End Get
        End Property
        ''' <summary>
        ''' An ordinal comparison is case-sensitive and ignores culture.
        ''' </summary>
        Public Const COMPARISON_TYPE As StringComparison = StringComparison.Ordinal

        Public Const ServerNameInReportDataSource As String = "p_ServerName"
        Public Const DatabaseNameInReportDataSource As String = "p_CatalogName"
        Public Const WindowsTimeZoneId As String = "p_TimeZoneId"

        Private Sub New()
            'empty constructor to avoid instantiation
        End Sub
    End Class

End Namespace
