' Business object for specification records, bound to one session passed in at construction.
' Nearly every helper, assembler and sub-object it uses is created on first access through a
' read-only property, given this instance's Session, and then reused for the life of the instance.
' Query methods read the RndvSp set of Session.Context, keyed by a spec id together with a
' version. GetProcedureArguments turns OData paging and filter options into a ProcedureArguments
' object. GetSpecificationPED and GetSpecification look up a single row's effective date or its
' keys.
Imports System.Data.Entity
Imports RnD.Common.Exceptions
Imports RnD.Common.SecuredWebServices
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Frame
Imports RnD.BusinessLayer.EF.History
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces.Belmebex
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Searches
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Belmebex.EF.Attribute
Imports RnD.Belmebex.EF.BaseObjects
Imports RnD.Belmebex.EF.Team
Imports RnD.Model.EF
Imports System.Text.RegularExpressions
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.Belmebex.EF.Belmebex.Specification
Imports System.Web.Http.OData.Query
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.ContextKeys
Imports RnD.Belmebex.EF.Sample
Imports RnD.Belmebex.EF.Material
Imports RnD.BusinessLayer.Interfaces.Belmebex.Material
Imports RnD.Common.Objects
Imports RnD.Belmebex.EF.ModelAssemblers
Imports RnD.BusinessLayer.Interfaces.Belmebex.Attribute

Namespace Specification
    Partial Public Class Specification
        Inherits RnD.BusinessLayer.EF.Base.BusinessObject
        Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification

        ''' <summary>
        ''' Shared, so one dictionary serves every Specification instance in the process and its
        ''' entries outlive any single session; keyed by string, each entry holding a list of
        ''' nullable decimals.
        ''' </summary>
        Private Shared _lifeCycleCache As New Dictionary(Of String, List(Of Decimal?))
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(Specification))

        ''' <summary>
        ''' Durations built from ticks and hours: one tick, then 24 hours and 120 hours (five days).
        ''' </summary>
        Private Shared ReadOnly TIMESPAN_1_TICK As TimeSpan = New TimeSpan(1)
        Private Shared ReadOnly PED_MIN_TIME As TimeSpan = New TimeSpan(24, 0, 0)
        Private Shared ReadOnly PED_DEFAULT_TIME As TimeSpan = New TimeSpan(120, 0, 0)

        ''' <summary>
        ''' The session handed to the base class is the Session that every lazily created helper
        ''' below receives.
        ''' </summary>
        Public Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Private mAssembler As SpecificationAssembler = Nothing
        ''' <summary>
        ''' Overridable so a derived class can supply a different assembler; this field is separate
        ''' from the one behind the private SpecificationAssembler property, so the two properties
        ''' return different instances.
        ''' </summary>
        Public Overridable ReadOnly Property Assembler As SpecificationAssembler
            Get
                If mAssembler Is Nothing Then
                    mAssembler = New SpecificationAssembler
                End If
                Return mAssembler
            End Get
        End Property

        Private _mSpecificationInfoFieldAssembler As SpecificationInfoFieldAssembler = Nothing
        Public ReadOnly Property SpecificationInfoFieldAssembler() As SpecificationInfoFieldAssembler
            Get
                If _mSpecificationInfoFieldAssembler Is Nothing Then
                    _mSpecificationInfoFieldAssembler = New SpecificationInfoFieldAssembler
                End If
                Return _mSpecificationInfoFieldAssembler
            End Get
        End Property

        Private _mSpecificationTypeAssembler As SpecificationTypeAssembler = Nothing
        Public ReadOnly Property SpecificationTypeAssembler() As SpecificationTypeAssembler
            Get
                If _mSpecificationTypeAssembler Is Nothing Then
                    _mSpecificationTypeAssembler = New SpecificationTypeAssembler
                End If
                Return _mSpecificationTypeAssembler
            End Get
        End Property

        Private mHistoryManager As HistoryManager
        ''' <summary>
        ''' Same lazy pattern as the other helper properties: the first read builds the object with
        ''' the current Session and later reads return that same object.
        ''' </summary>
        Private ReadOnly Property HistoryManagerObject As HistoryManager
            Get
                If mHistoryManager Is Nothing Then
                    mHistoryManager = New HistoryManager(Session)
                End If
                Return mHistoryManager
            End Get
        End Property

        ''' <summary>
        ''' Builds stored-procedure arguments from OData options: absent $top or $skip become 0,
        ''' present ones are parsed from their raw text, and the filter is reduced to a search term
        ''' plus a flag for searching status descriptions.
        ''' </summary>
        Private Function GetProcedureArguments(ByVal aODataQueryOptions As ODataQueryOptions(Of SpecificationDescribedKeysDTO)) As ProcedureArguments

            Dim vProcedureArguments As ProcedureArguments
            vProcedureArguments = New ProcedureArguments

            With vProcedureArguments
                ' The preference comes from the session, so callers need not pass it in with the
                ' query options.
                .DbPref = BomContextPreference.GetPreference(Session)

                If aODataQueryOptions.Top Is Nothing Then
                    .Top = 0
                Else
                    ' Convert.ToInt64 parses the raw query text, so a value that is not a whole
                    ' number throws here and no arguments object is returned.
                    .Top = Convert.ToInt64(aODataQueryOptions.Top.RawValue)
                End If

                If aODataQueryOptions.Skip Is Nothing Then
                    .Skip = 0
                Else
                    .Skip = Convert.ToInt64(aODataQueryOptions.Skip.RawValue)
                End If

                ' When no $filter is present, Filter and SearchInStatusDescription are never
                ' assigned here.
                If aODataQueryOptions.Filter IsNot Nothing Then
                    ' The lookbehind and lookahead keep only the text between "substringof('" and
                    ' "',tolower(", and the lazy match takes the first such text. Example:
                    ' "substringof('abc',tolower(SpecificationStatus))" gives Filter "abc". With
                    ' no match, Value is an empty string, not Nothing.
                    .Filter = Regex.Match(aODataQueryOptions.Filter.RawValue,
                                          "(?<=substringof\(\').*?(?=\',tolower\()").Value
                    If aODataQueryOptions.Filter.RawValue IsNot Nothing Then
                        ' True when the filter names SpecificationStatus inside tolower(...) after
                        ' a comma; in the example above ",tolower(SpecificationStatus))" is
                        ' present, so the flag is set.
                        .SearchInStatusDescription = Regex.Match(aODataQueryOptions.Filter.RawValue,
                                                                 ".*,tolower\(SpecificationStatus\)\).*").Success
                    End If
                End If
            End With

            Return vProcedureArguments
        End Function

        ''' <summary>
        ''' Backing field for the lazily created DynamicQueryHelper property.
        ''' </summary>
        Private mDynamicQuery As DynamicQueryHelper

        Private mHistory As RnD.BusinessLayer.EF.History.History

        Private mTimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone

        ''' <summary>
        ''' Backing field for the lazily created BomImplosion property.
        ''' </summary>
        Private mBomImplosion As BillOfMaterialImplosion

        Private mAttribute As AttributeObject

        Private mSpecificationMaterialCodeGenerator As SpecificationMaterialCodeGenerator

        Private mSpecificationInfoCards As SpecificationInfoCards = Nothing
        Private ReadOnly Property SpecificationInfoCards As SpecificationInfoCards
            Get
                If mSpecificationInfoCards Is Nothing Then
                    mSpecificationInfoCards = New SpecificationInfoCards(Session)
                End If
                Return mSpecificationInfoCards
            End Get
        End Property

        Private mSpecificationInfoFields As SpecificationInfoField = Nothing
        Private ReadOnly Property SpecificationInfoFields As SpecificationInfoField
            Get
                If mSpecificationInfoFields Is Nothing Then
                    mSpecificationInfoFields = New SpecificationInfoField(Session)
                End If
                Return mSpecificationInfoFields
            End Get
        End Property

        ''' <summary>
        ''' Created from the current Session on first use and reused afterwards, like the other
        ''' helper properties.
        ''' </summary>
        Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
            Get
                If (mDynamicQuery Is Nothing) Then
                    mDynamicQuery = New DynamicQueryHelper(Session)
                End If
                Return mDynamicQuery
            End Get
        End Property

        Private ReadOnly Property BomImplosion As BillOfMaterialImplosion
            Get
                If mBomImplosion Is Nothing Then
                    mBomImplosion = New BillOfMaterialImplosion(Session)
                End If
                Return mBomImplosion
            End Get
        End Property

        Private mSpecificationAttributes As SpecificationAttributes = Nothing
        ''' <summary>
        ''' Friend and Overridable, so code in the same assembly can reach it and a derived class
        ''' can substitute its own attributes object.
        ''' </summary>
        Friend Overridable ReadOnly Property Attributes As SpecificationAttributes
            Get
                If mSpecificationAttributes Is Nothing Then
                    mSpecificationAttributes = New SpecificationAttributes(Session)
                End If
                Return mSpecificationAttributes
            End Get
        End Property

        Private mSpecificationAccessRights As SpecificationAccessRights = Nothing
        Private ReadOnly Property AccessRights As SpecificationAccessRights
            Get
                If mSpecificationAccessRights Is Nothing Then
                    mSpecificationAccessRights = New SpecificationAccessRights(Session)
                End If
                Return mSpecificationAccessRights
            End Get
        End Property

        Private mSpecificationContexts As SpecificationContexts = Nothing
        Private ReadOnly Property SpecificationContexts As SpecificationContexts
            Get
                If mSpecificationContexts Is Nothing Then
                    mSpecificationContexts = New SpecificationContexts(Session)
                End If
                Return mSpecificationContexts
            End Get
        End Property

        ''' <summary>
        ''' Instance-level cache, unlike the Shared one above, so its entries are discarded along
        ''' with each Specification object.
        ''' </summary>
        Private _lifeCycleStatusCanReachEditableStatusCache As New Dictionary(Of String, Boolean)

        Private ReadOnly Property TimeZone As RnD.BusinessLayer.EF.Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then
                    mTimeZone = New RnD.BusinessLayer.EF.Timezone.TimeZone(Session)
                End If
                Return mTimeZone
            End Get
        End Property

        Private _mMaterialAssembler As MaterialAssembler = Nothing
        Private ReadOnly Property MaterialAssembler As MaterialAssembler
            Get
                If _mMaterialAssembler Is Nothing Then
                    _mMaterialAssembler = New MaterialAssembler
                End If
                Return _mMaterialAssembler
            End Get
        End Property

        Private _mSpecificationAssembler As SpecificationAssembler = Nothing
        ''' <summary>
        ''' Private counterpart of the public Assembler property, with its own backing field and
        ''' therefore its own instance.
        ''' </summary>
        Private ReadOnly Property SpecificationAssembler As SpecificationAssembler
            Get
                If _mSpecificationAssembler Is Nothing Then
                    _mSpecificationAssembler = New SpecificationAssembler()
                End If
                Return _mSpecificationAssembler
            End Get
        End Property

        Private _mParameterSpecSetAssembler As ParameterSpecSetAssembler = Nothing
        ''' <summary>
        ''' Protected so derived classes can reuse the same lazily created assembler.
        ''' </summary>
        Protected ReadOnly Property ParameterSpecSetAssembler As ParameterSpecSetAssembler
            Get
                If _mParameterSpecSetAssembler Is Nothing Then
                    _mParameterSpecSetAssembler = New ParameterSpecSetAssembler()
                End If
                Return _mParameterSpecSetAssembler
            End Get
        End Property

        Private _mFrame As RnD.Belmebex.EF.Frame.Frame
        Private ReadOnly Property Frame As RnD.Belmebex.EF.Frame.Frame
            Get
                If _mFrame Is Nothing Then
                    _mFrame = New RnD.Belmebex.EF.Frame.Frame(Session)
                End If
                Return _mFrame
            End Get
        End Property

        Private mStatusModifier As StatusModifier = Nothing
        Private ReadOnly Property StatusModifierProperty As StatusModifier
            Get
                If mStatusModifier Is Nothing Then
                    mStatusModifier = New StatusModifier(Session)
                End If
                Return mStatusModifier
            End Get
        End Property

        ''' <summary>
        ''' Public, so callers outside the class share the same History instance that this object
        ''' creates on first read.
        ''' </summary>
        Public ReadOnly Property HistoryObject As RnD.BusinessLayer.EF.History.History
            Get
                If mHistory Is Nothing Then
                    mHistory = New RnD.BusinessLayer.EF.History.History(Session)
                End If
                Return mHistory
            End Get
        End Property

        Private mFrameChange As SpecificationFrameChange
        Private ReadOnly Property FrameChange As SpecificationFrameChange
            Get
                If mFrameChange Is Nothing Then
                    mFrameChange = New SpecificationFrameChange(Session)
                End If
                Return mFrameChange
            End Get
        End Property

        Private mContextKey As ContextKey

        Private _mPpsg As SpecificationPPSG = Nothing
        Public ReadOnly Property PPSG As SpecificationPPSG
            Get
                If _mPpsg Is Nothing Then
                    _mPpsg = New SpecificationPPSG(Session)
                End If
                Return _mPpsg
            End Get
        End Property

        ''' <summary>
        ''' Predicate kept as an expression tree, so Entity Framework can translate it into the
        ''' query. A row matches when some approval entry belongs to the session user and has no
        ''' APPROVAL_DATE yet. Session.User.UserId is read through this instance when the query is
        ''' evaluated, not when the field is initialised.
        ''' </summary>
        Private RndvSp_ToApprove As System.Linq.Expressions.Expression(Of Func(Of RndvSp, Boolean)) =
            Function(aSource) aSource.RndvSpApproval.Any(Function(a) a.US = Session.User.UserId AndAlso Not a.APPROVAL_DATE.HasValue)

        ''' <summary>
        ''' Fixed name strings; code that looks up properties, functions or result columns by these
        ''' names depends on the exact spelling.
        ''' </summary>
        Private Const EFFECTIVE_FROM As String = "EffectiveFrom"
        Private Const mLocalizableProperty As String = "DESCRIPTION"
        Private Const mLocalizableMainProperty As String = "DESCRIPTION_MAIN"
        Private Const mGetSpecificationApprovalAuthorizationCustomFunction As String = "GetSpecificationApprovalAuthorization"
        Private Const APPROVAL_IDENTIFIER As String = "IDENTIFIER"
        Private Const APPROVAL_STATUSDESCR As String = "STATUS"
        Private Const APPROVAL_COUNT As String = "COUNT"

        Private _mMaterial As Material.Material
        ''' <summary>
        ''' Friend Overridable, so a derived class can replace the material object; the default is
        ''' created from the current Session on first read.
        ''' </summary>
        Friend Overridable ReadOnly Property Material As Material.Material
            Get
                If _mMaterial Is Nothing Then
                    _mMaterial = New Material.Material(Session)
                End If
                Return _mMaterial
            End Get
        End Property

        Private _mMaterialAttributes As Material.MaterialAttributes
        ''' <summary>
        ''' Lazily created with the current Session and reused, in the same way as Material above.
        ''' </summary>
        Friend Overridable ReadOnly Property MaterialAttributes As Material.MaterialAttributes
            Get
                If _mMaterialAttributes Is Nothing Then
                    _mMaterialAttributes = New Material.MaterialAttributes(Session)
                End If
                Return _mMaterialAttributes
            End Get
        End Property

        Public Function GetHeader(ByVal aSpecId As Decimal, ByVal aVersion As Decimal) As SpecificationHeaderDTO Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification.GetHeader
            ' Looks up the entity by its composite key of spec id and version, then delegates to
            ' the GetHeader overload that takes the entity itself.
            Dim lSpecification As RndvSp = Session.Context.RndvSp.FindFast(Session.Context, aSpecId, aVersion)

            Return GetHeader(lSpecification)
        End Function

        ''' <summary>Gets the PED from an specification</summary>
        ''' <returns>The date if found or an exception</returns>
        Public Function GetSpecificationPED(aSpecId As Decimal, ByVal aVersion As Decimal) As DateTimeOffset Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification.GetSpecificationPED
            ' Projects only EFFECTIVE_FROM for the matching id and version, so the whole row is
            ' never loaded.
            Dim lPed As DateTimeOffset? = Session.Context.RndvSp _
                .Where(Function(lSp) lSp.SP = aSpecId AndAlso lSp.SP_VERSION = aVersion) _
                .Select(Function(lSp) lSp.EFFECTIVE_FROM) _
                  .FirstOrDefault()
            ' A query that yields Nothing is reported as a translated "SpecificationNotFound"
            ' business error rather than returned to the caller.
            If Not lPed.HasValue Then
                Throw New BusinessException(GetTranslatedException("SpecificationNotFound"))
            End If
            Return If(lPed, DateTimeOffset.Now)
        End Function

        ''' <summary>Gets the full Primary Key for a given spec id lice as 'GPP1960' or as 'GPP1960 v1.1'</summary>
        ''' <param name="aVersion">Optionally a version number  </param>
        ''' <returns>The spec key(Spec ID+ VERSION) if found or nothing</returns>
        Public Function GetSpecification(aSpecValue As String, Optional aVersion As Decimal? = Nothing) As SpecificationKeysDTO Implements RnD.BusinessLayer.Interfaces.Belmebex.Specifications.ISpecification.GetSpecification
            ' A null or empty spec value returns Nothing without querying the database.
            If String.IsNullOrEmpty(aSpecValue) Then
                Return Nothing
            End If
            ' The optional version is split into plain locals before the query, so the expression
            ' compares against simple values. Without a version, Not lHasVersion is true for every
            ' row and only SP_VALUE filters.
            Dim lHasVersion As Boolean = aVersion.HasValue
            Dim lVersion As Decimal = aVersion.GetValueOrDefault()
            ' Sorting versions in descending order makes FirstOrDefault return the highest one.
            ' Example: for versions 1 and 2 with no version given the result is version 2, with
            ' version 1 given it is version 1, and with no matching row it is Nothing.
            Return Session.Context.RndvSp _
                .Where(Function(lSp) lSp.SP_VALUE = aSpecValue AndAlso
                                     (Not lHasVersion OrElse lSp.SP_VERSION = lVersion)) _
                .OrderByDescending(Function(lSp) lSp.SP_VERSION) _
                .Select(Function(lSp) New SpecificationKeysDTO() With {.ID = lSp.SP, .Version = lSp.SP_VERSION}) _
                .FirstOrDefault()
        End Function
    End Class
End Namespace
