Option Explicit On
Imports System.Text
Imports System.Text.RegularExpressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.TinySmallObjects
Imports RnD.Common.Extensions
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Common

    Public Class UniqueCodeGenerator
        Inherits BusinessObject
        Implements RnD.BusinessLayer.Interfaces.Common.IUniqueCodeGenerator

        ''' <summary>
        ''' Matches only the innermost bracket pair with no nested brackets. Group 1 is the token
        ''' text without the brackets.
        ''' </summary>
        Protected Const PATTERN As String = "\[([^][]*)\]"
        ''' <summary>
        ''' Also used to pad the week number to two digits.
        ''' </summary>
        Protected Const SUBSAMPLE_PATTERN As String = "00"
        Private Shared ReadOnly Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(UniqueCodeGenerator))

        Friend Sub New(ByVal aSession As ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        Protected mPatternForCodeMask As String = "000"
        Private mUnilabCalendar As UnilabCalendar = Nothing

        Private mDefaultCodeMask As String = Nothing

        ''' <summary>
        ''' The object type whose default unique code mask UNIQUE_CODE_MASK reads; a generator of another
        ''' object type names its own. The base generator's codes are request codes ("rq", as in Generate).
        ''' </summary>
        Protected Overridable ReadOnly Property DefaultMaskFor As RnD.Common.Enums.ObjectType
            Get
                Return RnD.Common.Enums.ObjectType.Request
            End Get
        End Property

        ''' <summary>
        ''' The structure (UC_STRUCTURE) of the unique code mask configured as the default mask for
        ''' DefaultMaskFor: the active RndvUc whose DEF_MASK_FOR is that object type's code. Read once per
        ''' generator.
        ''' </summary>
        Protected ReadOnly Property UNIQUE_CODE_MASK_STRUCTURE As String
            Get
                If mDefaultCodeMask Is Nothing Then
                    mDefaultCodeMask = GetDefaultCodeMask(RnD.Common.Enums.EnumExtensions.GetDescription(DefaultMaskFor))
                End If
                Return mDefaultCodeMask
            End Get
        End Property

        ''' <summary>
        ''' The default code mask of this generator's object type (the same mask as
        ''' UNIQUE_CODE_MASK_STRUCTURE).
        ''' </summary>
        Protected ReadOnly Property UNIQUE_CODE_MASK As String
            Get
                Return UNIQUE_CODE_MASK_STRUCTURE
            End Get
        End Property

        ''' <summary>
        ''' Throws a BusinessException when no unique code mask, or more than one, is the active default
        ''' mask for aObjectType (the MultDefMaskFor... and NoDfltMaskFor... business errors); of one mask,
        ''' the highest active version is read.
        ''' </summary>
        Private Function GetDefaultCodeMask(aObjectType As String) As String
            ' ACTIVE is read from its stored code, so it is compared once the rows are loaded.
            Dim lMasks = Session.Context.RndvUc.Where(Function(x) x.DEF_MASK_FOR = aObjectType).ToList().
                    Where(Function(x) x.ACTIVE = RnD.Common.Enums.NullableBool.True).ToList()
            If Not lMasks.Any Then
                Throw New BusinessException(String.Format(CustomConstants.Culture, "No default unique code mask is defined for '{0}'.", aObjectType), RnD.Common.Exceptions.BusinessError.NotFound)
            End If
            If lMasks.Select(Function(x) x.UC).Distinct().Count() > 1 Then
                Throw New BusinessException(String.Format(CustomConstants.Culture, "More than one default unique code mask is defined for '{0}'.", aObjectType))
            End If
            Return lMasks.OrderByDescending(Function(x) x.VERSION).First().UC_STRUCTURE
        End Function

        ''' <summary>
        ''' The code the code mask custom function aCustomFunction (the xx_UC setting of the object's
        ''' type, a BaseCodeMask or else an obsolete BaseCustomCodeMask) generates for aContext, in
        ''' aCodeMask. False, with aCodeMask left as it was, when no such function is found or it gives
        ''' no code. A code is logged to the code mask history when the function asks for it.
        ''' </summary>
        Protected Function TryGetCodeMask(Of TContext As Global.RnD.Model.ICustomizationObject)(aCustomFunction As String, aContext As RnD.Common.Interfaces.IBaseDTO, ByRef aCodeMask As String, Optional aReferenceDate As DateTimeOffset? = Nothing) As Boolean
            Dim lDetails = TryGet_BaseCodeMask(Of TContext)(aCustomFunction, aContext, aReferenceDate)
            If Not lDetails.codeMaskSucceded Then
                lDetails = TryGet_BaseCustomCodeMask(Of TContext)(aCustomFunction, aContext, aReferenceDate)
            End If
            Return TakeCodeMask(lDetails, aContext, aCodeMask)
        End Function

        ''' <summary>
        ''' As TryGetCodeMask, for an element (aChildContext) of a parent object (aParentContext): only a
        ''' BaseCodeMask takes both.
        ''' </summary>
        Protected Function TryGetCodeMask(Of TParent As Global.RnD.Model.ICustomizationObject, TChild As Global.RnD.Model.ICustomizationObject)(aCustomFunction As String, aParentContext As RnD.Common.Interfaces.IBaseDTO, aChildContext As RnD.Common.Interfaces.IBaseDTO, ByRef aCodeMask As String, Optional aReferenceDate As DateTimeOffset? = Nothing) As Boolean
            Dim lFunction = Session.CustomFunctionResolver.GetCustomFunction(Of Global.RnD.Model.BaseCodeMask)(aCustomFunction)
            If lFunction Is Nothing Then Return False
            Dim lCode = lFunction.GetCodeMask(GetCustomizationObject(Of TParent)(aParentContext), GetCustomizationObject(Of TChild)(aChildContext), aReferenceDate)
            Return TakeCodeMask(NewCodeMaskDetails(CodeMaskType.BaseCodeMask, lCode, lFunction.LogHistory), aParentContext, aCodeMask)
        End Function

        ''' <summary>
        ''' The code a BaseCodeMask custom function generates for a sample child element of a parent
        ''' object (its GetCodeMaskForSampleChild).
        ''' </summary>
        Protected Function TryGetCodeMask_child(Of TParent As Global.RnD.Model.ICustomizationObject, TChild As Global.RnD.Model.ICustomizationObject)(aCustomFunction As String, aParentContext As RnD.Common.Interfaces.IBaseDTO, aChildContext As RnD.Common.Interfaces.IBaseDTO, Optional aReferenceDate As DateTimeOffset? = Nothing) As CodeMaskDetails
            Dim lFunction = Session.CustomFunctionResolver.GetCustomFunction(Of Global.RnD.Model.BaseCodeMask)(aCustomFunction)
            If lFunction Is Nothing Then Return NewCodeMaskDetails(CodeMaskType.ChildBaseCodeMask, Nothing, False)
            Dim lCode = lFunction.GetCodeMaskForSampleChild(GetCustomizationObject(Of TParent)(aParentContext), GetCustomizationObject(Of TChild)(aChildContext), aReferenceDate)
            Return NewCodeMaskDetails(CodeMaskType.ChildBaseCodeMask, lCode, lFunction.LogHistory)
        End Function

        ''' <summary>
        ''' The code a BaseCodeMask custom function generates for aContext.
        ''' </summary>
        Protected Function TryGet_BaseCodeMask(Of TContext As Global.RnD.Model.ICustomizationObject)(aCustomFunction As String, aContext As RnD.Common.Interfaces.IBaseDTO, Optional aReferenceDate As DateTimeOffset? = Nothing) As CodeMaskDetails
            Dim lFunction = Session.CustomFunctionResolver.GetCustomFunction(Of Global.RnD.Model.BaseCodeMask)(aCustomFunction)
            If lFunction Is Nothing Then Return NewCodeMaskDetails(CodeMaskType.BaseCodeMask, Nothing, False)
            Dim lCode = lFunction.GetCodeMask(GetCustomizationObject(Of TContext)(aContext), Nothing, aReferenceDate)
            Return NewCodeMaskDetails(CodeMaskType.BaseCodeMask, lCode, lFunction.LogHistory)
        End Function

        ''' <summary>
        ''' The code an obsolete BaseCustomCodeMask custom function generates for aContext; such a
        ''' function takes no reference date.
        ''' </summary>
        Protected Function TryGet_BaseCustomCodeMask(Of TContext As Global.RnD.Model.ICustomizationObject)(aCustomFunction As String, aContext As RnD.Common.Interfaces.IBaseDTO, Optional aReferenceDate As DateTimeOffset? = Nothing) As CodeMaskDetails
#Disable Warning BC40000 ' the obsolete base is still what older customer functions derive from
            Dim lFunction = Session.CustomFunctionResolver.GetCustomFunction(Of Global.RnD.Model.BaseCustomCodeMask)(aCustomFunction)
#Enable Warning BC40000
            If lFunction Is Nothing Then Return NewCodeMaskDetails(CodeMaskType.BaseCustomCodeMask, Nothing, False)
            Dim lCode = lFunction.GetCodeMask(GetCustomizationObject(Of TContext)(aContext))
            Return NewCodeMaskDetails(CodeMaskType.BaseCustomCodeMask, lCode, lFunction.LogHistory)
        End Function

        Private Function GetCustomizationObject(Of TContext As Global.RnD.Model.ICustomizationObject)(aContext As RnD.Common.Interfaces.IBaseDTO) As TContext
            If aContext Is Nothing Then Return Nothing
            Return CType(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aContext), TContext)
        End Function

        ''' <summary>
        ''' A code mask custom function succeeds when it gives a code.
        ''' </summary>
        Private Shared Function NewCodeMaskDetails(aType As CodeMaskType, aCode As String, aLogHistory As Boolean) As CodeMaskDetails
            Return New CodeMaskDetails With {.codeMaskType = aType, .codeMask = aCode, .logHistory = aLogHistory, .codeMaskSucceded = Not String.IsNullOrEmpty(aCode)}
        End Function

        Private Function TakeCodeMask(aDetails As CodeMaskDetails, aContext As RnD.Common.Interfaces.IBaseDTO, ByRef aCodeMask As String) As Boolean
            If Not aDetails.codeMaskSucceded Then Return False
            aCodeMask = aDetails.codeMask
            If aDetails.logHistory AndAlso TypeOf aContext Is RnD.Common.Interfaces.ISupportsCodeMask Then
                LogCodeMaskHistory(CType(aContext, RnD.Common.Interfaces.ISupportsCodeMask), aCodeMask)
            End If
            Return True
        End Function

        Protected Function Generate(ByVal aUniqueCodeMask As String) As String
            ' No object id is passed here either, so this overload works only for masks without
            ' sequence tokens.
            Return Generate(aUniqueCodeMask, Nothing, Nothing)    'used in obsolete GenerateUniqueCode()
        End Function

        Protected Function Generate(ByVal aContext As RnD.Common.Interfaces.ISupportsCodeMask, ByVal aUniqueCodeMask As String, ByVal aReferenceDate As DateTimeOffset?, Optional aObjectType As String = Nothing) As String
            ' The context's CodeMask is passed as the object id, so sequence counters are kept per
            ' CodeMask value.
            Dim lUniqueCode As String = Generate(aUniqueCodeMask, aReferenceDate, aContext.CodeMask, aObjectType)
            ' History is written only after Generate has returned, so a code rejected as too long
            ' leaves no audit entry.
            LogCodeMaskHistory(aContext, lUniqueCode)
            Return lUniqueCode
        End Function

        Protected Function GenerateWithoutAudit(ByVal aContext As RnD.Common.Interfaces.ISupportsCodeMask, ByVal aUniqueCodeMask As String, ByVal aReferenceDate As DateTimeOffset?, Optional aObjectType As String = Nothing) As String
            Return Generate(aUniqueCodeMask, aReferenceDate, aContext.CodeMask, aObjectType)
        End Function

        Protected Function Generate(ByVal aContext As RnD.Common.Interfaces.IBaseDTO, ByVal aUniqueCodeMask As String, ByVal aReferenceDate As DateTimeOffset?) As String
            ' No object id is passed, so a sequence token in this mask fails the object id check
            ' in HandleSequenceCounter.
            Return Generate(aUniqueCodeMask, aReferenceDate)    'code mask is generated but not logged for these particular cases
        End Function

        ''' <summary>
        ''' aObjectType defaults to "rq", and it keys the object counter together with aObjectId.
        ''' </summary>
        Protected Function Generate(ByVal aUniqueCodeMask As String, ByVal aReferenceDate As DateTimeOffset?, Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq") As String
            'Generates a unique code based on the unique code mask (aUniqueCodeMask) passed. Every element in square brackets is evaluated and replaced.
            'If no reference date (aReferenceDate) is passed, the current client time is used.
            'DocCounter                                     day counter of the calendar, always five digits
            'DayCounter                                     day counter of the calendar
            'DayCounter\[Formatlength]                      parameterizable format length for this counter, padded with zeros
            'WeekCounter                                    week counter of the calendar
            'WeekCounter\[Formatlength]                     parameterizable format length for this counter
            'MonthCounter                                   month counter of the calendar
            'MonthCounter\[Formatlength]                    parameterizable format length for this counter
            'YearCounter                                    year counter of the calendar
            'YearCounter\[Formatlength]                     parameterizable format length for this counter
            '[Rq]Seq0 / [Rq]Seq1                            sequence counter per object (aObjectId), three digits

            'Available date tokens:
            '[Y]     Year, last digit
            '[YY]    Year, last two digits, yy = 08
            '[YYYY]  Year always four characters, yyyy = 2008
            '[MM]    Month always two characters mm = 01 or mm = 08
            '[MMM]   Month abbreviation in upper case
            '[DDD]   current day in year (day of year)
            '[DD]    Day in current month always two characters, dd = 01 or dd = 31
            '[hh]    Hour of day, always two characters, hh = 08 or hh = 22
            '[mm]    Minute of hour, always two characters
            '[ss]    second of minute, always two characters, ss = 08 or ss = 22
            '[WW]    Week number as two digits
            '[IY]    Unilab Year Number (last digit)
            '[IYY]   Unilab Year Number (last two digits)
            '[IYYYY] Unilab Year Number
            '[D]     Weekday number

            'The tokens are case sensitive. All characters outside of square brackets are rendered as typed.

            If String.IsNullOrEmpty(aUniqueCodeMask) Then
                Throw New ArgumentException("Value not set.", "aUniqueCodeMask")
            End If

            If Not aReferenceDate.HasValue Then
                ' A missing reference date falls back to the current time in the client time zone.
                aReferenceDate = TimeZone.ClientTimeZoneNow()
            End If

            Dim sb As New System.Text.StringBuilder(aUniqueCodeMask)
            For Each mMatch As Match In Regex.Matches(aUniqueCodeMask, PATTERN)
                ' StringBuilder.Replace substitutes every occurrence of the matched text, so a
                ' token repeated in the mask receives the value from its first evaluation. Matches
                ' come from the original mask, so brackets inside a replacement value are never
                ' evaluated again.
                sb.Replace(mMatch.Value, Evaluate(mMatch.Groups(1).Value, aReferenceDate.Value, aObjectId, aObjectType))
            Next
            Dim lUniqueCode As String = sb.ToString()

            ' The length limit is checked on the finished code, after every token has been
            ' replaced.
            ValidateCodeMask(lUniqueCode)
            Return lUniqueCode
        End Function

        Private Function Generate_Interface(aUniqueCodeMask As String, aReferenceDate As DateTimeOffset?, Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq") As String Implements RnD.BusinessLayer.Interfaces.Common.IUniqueCodeGenerator.Generate
            Return Generate(aUniqueCodeMask, aReferenceDate, aObjectId, aObjectType)
        End Function

        Protected Function Evaluate(ByVal aValue As String, ByVal aReferenceDate As DateTimeOffset, Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq") As String
            Dim lResult As String = Nothing

            If aValue = "Y" Then
                ' Cuts from the four-digit year: 2008 gives "8" here and "08" for [YY].
                lResult = GetLastCharacters(aReferenceDate.ToString("yyyy", Constants.CustomConstants.Culture), 1)
            ElseIf aValue = "YY" Then
                lResult = GetLastCharacters(aReferenceDate.ToString("yyyy", Constants.CustomConstants.Culture), 2)
            ElseIf aValue = "YYYY" Then
                lResult = aReferenceDate.ToString("yyyy", Constants.CustomConstants.Culture)
            ElseIf aValue = "MM" Then
                lResult = aReferenceDate.ToString("MM", Constants.CustomConstants.Culture)
            ElseIf aValue = "MMM" Then
                lResult = aReferenceDate.ToString("MMM", Constants.CustomConstants.Culture).ToUpper(Constants.CustomConstants.Culture)
            ElseIf aValue = "DDD" Then
                ' Not padded, so the length varies: January 5 gives "5" and February 1 gives "32".
                lResult = aReferenceDate.DayOfYear().ToString(Constants.CustomConstants.Culture)
            ElseIf aValue = "DD" Then
                lResult = GetLastCharacters(aReferenceDate.ToString("dd", Constants.CustomConstants.Culture), 2)
            ElseIf aValue = "hh" Then
                ' Uses the 24-hour "HH" format, so 10 pm gives "22" rather than "10".
                lResult = aReferenceDate.ToString("HH", Constants.CustomConstants.Culture)
            ElseIf aValue = "mm" Then
                lResult = aReferenceDate.ToString("mm", Constants.CustomConstants.Culture)
            ElseIf aValue = "ss" Then
                lResult = aReferenceDate.ToString("ss", Constants.CustomConstants.Culture)
            ElseIf aValue = "WW" Then
                ' The week number is padded to two digits with "00": week 5 gives "05".
                lResult = UnilabCalendar.GetWeekNumber(aReferenceDate).ToString(SUBSAMPLE_PATTERN, Constants.CustomConstants.Culture)
            ElseIf aValue = "IY" Then
                lResult = GetLastCharacters(UnilabCalendar.GetYearNumber(aReferenceDate).ToString(Constants.CustomConstants.Culture), 1)
            ElseIf aValue = "IYY" Then
                lResult = GetLastCharacters(UnilabCalendar.GetYearNumber(aReferenceDate).ToString(Constants.CustomConstants.Culture), 2)
            ElseIf aValue = "IYYYY" Then
                lResult = UnilabCalendar.GetYearNumber(aReferenceDate).ToString(Constants.CustomConstants.Culture)
            ElseIf aValue = "D" Then
                lResult = UnilabCalendar.GetDayOfWeek(aReferenceDate).ToString(Constants.CustomConstants.Culture)

            ElseIf aValue = "userid" Then
                ' These tokens are recognised but rejected with NotSupportedException instead of
                ' the BusinessException used for unknown tokens.
                Throw New NotSupportedException()
            ElseIf aValue = "st" Then
                Throw New NotSupportedException()
            ElseIf aValue = "wt" Then
                Throw New NotSupportedException()
            ElseIf aValue.StartsWith("au" & "->", StringComparison.Ordinal) Then
                Throw New NotSupportedException()
            ElseIf aValue.StartsWith("upau" & "->", StringComparison.Ordinal) Then
                Throw New NotSupportedException()
            ElseIf aValue.StartsWith("usau" & "->", StringComparison.Ordinal) OrElse aValue.StartsWith("udau" & "->", StringComparison.Ordinal) Then
                Throw New NotSupportedException()
            ElseIf aValue = "rt" Then
                Throw New NotSupportedException()
            ElseIf aValue.StartsWith("rt" & "au->", StringComparison.Ordinal) Then
                Throw New NotSupportedException()

            ElseIf aValue = "rq" Then
                Throw New NotSupportedException()
            ElseIf aValue.Contains("[Rq]Seq0") OrElse aValue.Contains("[Rq]Seq1") Then
                ' The "[Rq]" prefix is stripped, and the remaining "Seq0" or "Seq1" is passed as
                ' the sequence type.
                Return HandleSequenceCounter(aObjectId, aValue.Replace("[Rq]", String.Empty), aObjectType)

            ElseIf aValue = "pt" Then
                Throw New NotSupportedException()
            ElseIf aValue.StartsWith("ptau" & "->", StringComparison.Ordinal) Then
                Throw New NotSupportedException()

            ElseIf aValue = "sd" Then
                Throw New NotSupportedException()
            ElseIf aValue = "sd seq0" OrElse aValue = "sd seq1" Then
                Throw New NotSupportedException()
            ElseIf aValue.EndsWith(" seq0", StringComparison.Ordinal) OrElse aValue.EndsWith(" seq1", StringComparison.Ordinal) Then
                Throw New NotSupportedException()
            ElseIf aValue.Contains("DayCounter") Then
                ' PadLeft only adds zeros and never truncates: a counter of 42 with length 5 gives
                ' "00042", and with length 1 gives "42".
                lResult = HandleDayCounter(aReferenceDate, GetFormatLength(aValue))
            ElseIf aValue.Contains("WeekCounter") Then
                lResult = HandleWeekCounter(aReferenceDate, GetFormatLength(aValue))
            ElseIf aValue.Contains("MonthCounter") Then
                lResult = HandleMonthCounter(aReferenceDate, GetFormatLength(aValue))
            ElseIf aValue.Contains("YearCounter") Then
                lResult = HandleYearCounter(aReferenceDate, GetFormatLength(aValue))
            ElseIf aValue = "DocCounter" Then
                lResult = HandleDocCounter(aReferenceDate)
            Else
                ' Any token not listed above is rejected as an invalid mask.
                Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("InvalidUniqueCodeMask"))
            End If

            'Unique Code has to be filled - if not it means that the Code Mask Element is unknown - Throw exception
            If lResult Is Nothing Then
                Throw New RnD.Common.Exceptions.BusinessException(GetTranslatedException("CodeMaskNotFound"))
            End If

            Return lResult
        End Function

        Private Function Evaluate_Interface(aValue As String, aReferenceDate As DateTimeOffset, Optional aObjectId As String = Nothing, Optional aObjectType As String = "rq") As String Implements RnD.BusinessLayer.Interfaces.Common.IUniqueCodeGenerator.Evaluate
            Return Evaluate(aValue, aReferenceDate, aObjectId, aObjectType)
        End Function

        Private Function HandleDocCounter(ByVal aReferenceDate As DateTimeOffset) As String
            Dim lCounter As Decimal = UnilabCalendar.GetDayCounter(aReferenceDate)
            ' Always at least five digits: a counter of 42 gives "00042".
            Return lCounter.ToString("00000", Constants.CustomConstants.Culture)
        End Function

        Private Function HandleDayCounter(ByVal aReferenceDate As DateTimeOffset, aFormatLength As Integer) As String
            Dim lCounter As Decimal = UnilabCalendar.GetDayCounter(aReferenceDate)
            Return lCounter.ToString().PadLeft(aFormatLength, "0"c)
        End Function

        Private Function HandleWeekCounter(ByVal aReferenceDate As DateTimeOffset, aFormatLength As Integer) As String
            Dim lCounter As Decimal = UnilabCalendar.GetWeekCounter(aReferenceDate)
            Return lCounter.ToString().PadLeft(aFormatLength, "0"c)
        End Function

        Private Function HandleMonthCounter(ByVal aReferenceDate As DateTimeOffset, aFormatLength As Integer) As String
            Dim lCounter As Decimal = UnilabCalendar.GetMonthCounter(aReferenceDate)
            Return lCounter.ToString().PadLeft(aFormatLength, "0"c)
        End Function

        Private Function HandleYearCounter(ByVal aReferenceDate As DateTimeOffset, aFormatLength As Integer) As String
            Dim lCounter As Decimal = UnilabCalendar.GetYearCounter(aReferenceDate)
            Return lCounter.ToString().PadLeft(aFormatLength, "0"c)
        End Function

        Private Function HandleSequenceCounter(aObjectId As String, aSequenceType As String, aObjectType As String) As String
            If String.IsNullOrEmpty(aObjectId) Then
                Throw New ArgumentException("Value not set.", "aObjectId")
            End If

            Dim lResult As String = String.Empty
            Try
                ' The counter runs in its own session with TransactionScopeOption.RequiresNew, so
                ' the increment is committed here whether or not the caller's transaction later
                ' commits or rolls back.
                Using lLocalSessionSample As ISession(Of RnDConnection) = GetLocalSession()
                    ' The named lock on aObjectId serialises callers for the same object, so two
                    ' concurrent generations cannot read the same counter before it is
                    ' incremented.
                    lLocalSessionSample.AcquireNamedLock(aObjectId, True)
                    Dim lObjectCounter As New ObjectCounter(lLocalSessionSample)

                    ' There are three cases. With no row, a row is created. With a row but no
                    ' counter, a counter is inserted. In every case UseCounter below then supplies
                    ' the next number.
                    If (lObjectCounter.GetObjectCounter(aObjectType, aObjectId) Is Nothing) Then
                        'No Entry for the CodeMask with objectId, Create new ObjectCounter mask
                        lObjectCounter.AddObjectCounter(aObjectType, aObjectId, aSequenceType)
                    Else
                        'No Counter Number for the CodeMask, Create new Counter number
                        Dim lcounter As Decimal? = lObjectCounter.GetCounter(aObjectType, aObjectId)
                        If Not lcounter.HasValue Then
                            lObjectCounter.InsertCounter(aObjectType, aObjectId, aSequenceType)
                        End If
                    End If

                    'Increment the Counter Number
                    Dim lNewCounter As Decimal = Convert.ToDecimal(lObjectCounter.UseCounter(aObjectType, aObjectId), Globalization.CultureInfo.InvariantCulture)
                    ' The "000" format pads to at least three digits without truncating: 7 gives
                    ' "007" and 1234 gives "1234".
                    lResult = lNewCounter.ToString(mPatternForCodeMask, Constants.CustomConstants.Culture)
                    ' The counter is saved before the Using block ends, so the reserved number
                    ' stays used even if the code built from it is later rejected.
                    lLocalSessionSample.SaveChanges("GetNextSequenceFor " & aObjectId, False, False)
                End Using
                Return lResult
            Catch ex As Exception
                Throw ex
            Finally
                ' Runs on success and on failure, so a thrown exception does not leave the object
                ' id locked.
                Session.ReleaseNamedLock(aObjectId)
            End Try
        End Function

        ''' <summary>
        ''' Reserves a block of aNumberOfObjects values in one step and returns the counter value
        ''' from before the block. For example, a stored counter of 10 with 5 objects returns 10 and
        ''' stores 15.
        ''' </summary>
        Friend Function GetNextValAndSetSequenceCounterForBulkInsert(aObjectId As String, aSequenceType As String, aObjectType As String, aNumberOfObjects As Decimal) As Decimal
            If String.IsNullOrEmpty(aObjectId) Then
                Throw New ArgumentException("Value not set.", "aObjectId")
            End If

            Dim lCounterResult As Decimal = -1
            Try
                Using lLocalSessionSample As ISession(Of RnDConnection) = GetLocalSession()
                    Session.AcquireNamedLock(aObjectId, True)
                    Dim lObjectCounter As New ObjectCounter(lLocalSessionSample)
                    Dim lRndvUcObjectCounter As RndvUcObjectCounter = lObjectCounter.GetObjectCounter(aObjectType, aObjectId)

                    If (lRndvUcObjectCounter Is Nothing) Then 'No Entry for the CodeMask with aObjectId, initialize counter

                        'Call to GetNextValue_forInitCounter will return the current counter based on the aObjectType and aSequenceType.......
                        '....The counter will be initialized based on previous counter defined by the aObjectType and aSequenceType
                        lCounterResult = lObjectCounter.GetNextValue_forInitCounter(aObjectType, aObjectId, aSequenceType, aNumberOfObjects)

                        'Now we can define the new counter = lCounterResult + aNumberOfObjects
                        Dim lNewCounter As Decimal = lCounterResult + aNumberOfObjects

                        'Initialize/Overwrite the current ObjectId counter to the new value
                        lObjectCounter.AddNewCounterForCodeMask(aObjectType, aObjectId, aSequenceType, lNewCounter)
                    Else
                        ' A counter row without a value yields -1, which the check below turns
                        ' into a BusinessException.
                        lCounterResult = If(lRndvUcObjectCounter.OBJECT_COUNTER.HasValue, lRndvUcObjectCounter.OBJECT_COUNTER.Value, -1)
                        lRndvUcObjectCounter.OBJECT_COUNTER = lCounterResult + aNumberOfObjects
                    End If

                    ' This check comes before SaveChanges, so the counter changed above is not
                    ' saved by this method when it fails.
                    If lCounterResult = -1 Then Throw New BusinessException(String.Format(GetTranslatedException("GetUcObjectCounterFailed"), aObjectId))
                    lLocalSessionSample.SaveChanges("GetNextSequenceFor " & aObjectId, False, False)
                End Using
            Catch ex As Exception
                Throw ex
            Finally
                Session.ReleaseNamedLock(aObjectId)
            End Try
            Return lCounterResult
        End Function

        ''' <summary>
        ''' Takes the trailing characters. An input shorter than aNumberOfCharacters makes Substring
        ''' throw ArgumentOutOfRangeException.
        ''' </summary>
        Private Shared Function GetLastCharacters(ByVal aInput As String, ByVal aNumberOfCharacters As Integer) As String
            Return aInput.Substring(aInput.Length - aNumberOfCharacters)
        End Function

        ''' <summary>
        ''' The padding length follows a backslash, so "DayCounter\5" gives 5. No backslash, a
        ''' non-numeric value or more than one backslash gives 0, which leaves the counter unpadded.
        ''' A negative length makes PadLeft throw ArgumentOutOfRangeException.
        ''' </summary>
        Private Function GetFormatLength(aCodeMaskElement As String) As Integer
            Dim lFormatLength As Integer = 0
            Dim codeMaskParts() As String = aCodeMaskElement.Split("\"c)
            If codeMaskParts.Length = 2 Then
                Dim formatLengthValue As String = codeMaskParts(1)
                Dim lParsedLength As Integer
                If Integer.TryParse(formatLengthValue, lParsedLength) Then
                    lFormatLength = lParsedLength
                Else
                    Log.WarnFormat("Invalid code mask length value '{0}'.", formatLengthValue)
                End If
            ElseIf codeMaskParts.Length > 2 Then
                Log.Warn("Invalid code mask counter. More than one '/' has been used for mask generation.")
            End If
            Return lFormatLength
        End Function

        Private Sub LogCodeMaskHistory(aContext As RnD.Common.Interfaces.ISupportsCodeMask, aCodeMask As String)
            Dim lAuditEntry As RndvUcHs = GetAuditEntryForCodeMask(aContext, aCodeMask)
            ' The history entry is added to the caller's session context, unlike the counters,
            ' which are committed through a separate local session.
            MyBase.Session.Context.RndvUcHs.AddFast(MyBase.Session.Context, lAuditEntry)
        End Sub

        Friend Function GetAuditEntryForCodeMask(aContext As RnD.Common.Interfaces.ISupportsCodeMask, aCodeMask As String) As RndvUcHs
            Dim lContextName As String = Nothing
            Dim lContextType As System.Type = CType(aContext, System.Object).GetType()
            ' A match requires the runtime type to be the DTO type or a base of it. Any other type
            ' leaves lContextName as Nothing, so the description has an empty name.
            If lContextType.IsAssignableFrom(GetType(RnD.BusinessLayer.Interfaces.Model.RequestFullDTO)) Then
                lContextName = "request template"
            ElseIf lContextType.IsAssignableFrom(GetType(RnD.BusinessLayer.Interfaces.Model.SampleFullDTO)) Then
                lContextName = "sample type"
            ElseIf lContextType.IsAssignableFrom(GetType(RnD.BusinessLayer.Interfaces.Belmebex.Model.SpecificationFullDTO)) Then
                lContextName = "specification"
            End If
            Dim lAuditEntry As New RndvUcHs() With {.WHO = Session.User.UserId,
                                                          .WHO_DESCRIPTION = Session.User.Username,
                                                          .WHAT = "CodeMaskCreated",
                                                          .WHAT_DESCRIPTION = "Unique code with value '" & aCodeMask & "' generated for " & lContextName & " '" & aContext.TemplateId & If(aContext.TemplateVersion Is Nothing, "'.", "' with version '" & aContext.TemplateVersion.Value & "'."),
                                                          .LOGDATE = TimeZone.ClientTimeZoneNow()}
            Return lAuditEntry
        End Function

        Friend Sub ValidateCodeMask(aCodeMask As String)
            'In many cases the maskname ends up in the code mask. This way the mask is getting very long. Therefore validate the code mask length
            If aCodeMask.Length > 20 Then Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("UniqueCodeTooLong"), aCodeMask.Length))
        End Sub

        Private Function GetLocalSession() As ISession(Of RnDConnection)
            'Creates a Local session, so all changes are committed !!!!!
            Return RnD.BusinessLayer.EF.Factory.SessionFactoryLocator.Factory.Create(Session.ConnectionName, RnD.Common.Enums.DatabaseAccessMode.ReadWrite, Session.TimeZoneId, System.Transactions.TransactionScopeOption.RequiresNew, True, Nothing, Nothing, Nothing, False)
        End Function

        ''' <summary>
        ''' Created on first use and then reused for every token evaluated by this instance.
        ''' </summary>
        Private ReadOnly Property UnilabCalendar() As UnilabCalendar
            Get
                If mUnilabCalendar Is Nothing Then
                    mUnilabCalendar = New UnilabCalendar(Session)
                End If
                Return mUnilabCalendar
            End Get
        End Property

        Protected ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
                End If
                Return mTimeZone
            End Get
        End Property

        Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone

    End Class

End Namespace
