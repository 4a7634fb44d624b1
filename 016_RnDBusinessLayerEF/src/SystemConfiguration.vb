' Reads system settings and variable format ranges through the session's EF context. Settings rows
' are loaded once per connection string into a shared dictionary that every instance reuses. Each
' property then looks up one named row in that cached list. Variable formats are rebuilt into
' grouped DTOs only when the caller's count differs from the table's row count.
Imports System.Collections.Concurrent
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.SystemConfiguration
Imports RnD.Common.Enums
Imports RnD.Model.EF

Public NotInheritable Class SystemConfiguration
    Inherits SessionObject
    Implements ISystemConfiguration

#Region "private members"
    ''' <summary>
    ''' Only one thread at a time runs the first-load query. A thread that waited on the lock finds
    ''' the list already added by GetOrAdd.
    ''' </summary>
    Private Shared ReadOnly sSettingsLock As New Object()

    ''' <summary>
    ''' Keyed by connection string, so sessions against different databases keep separate lists.
    ''' Nothing here removes entries, so changed settings rows are not re-read by this class.
    ''' </summary>
    Private Shared ReadOnly sSettings As New ConcurrentDictionary(Of String, List(Of RndvSystem))

    Private ReadOnly mConnectionString As String
#End Region

#Region "constructor"
    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
        ' Captured once, at construction, to serve as the cache key.
        mConnectionString = Session.Context.Database.Connection.ConnectionString
    End Sub

#End Region

#Region "properties"
    Public ReadOnly Property DefaultFormat As String Implements ISystemConfiguration.DefaultFormat
        Get
            Return GetSetting(SystemSettings.DefaultFormat)
        End Get
    End Property

    Public ReadOnly Property DefaultTimeZone As String Implements ISystemConfiguration.DefaultTimeZone
        Get
            Return GetSetting(SystemSettings.DefaultTimeZone)
        End Get
    End Property

    Public ReadOnly Property CascadeReadOnly As Boolean
        Get
            ' Only exact, case-sensitive "YES" or "NO" are matched here. Any other text goes
            ' through CType, which accepts "True"/"False" or numbers and throws
            ' InvalidCastException for values like "yes".
            If String.Equals(GetSetting(SystemSettings.CascadeReadOnly), "YES") Then
                Return True
            ElseIf String.Equals(GetSetting(SystemSettings.CascadeReadOnly), "NO") Then
                Return False
            Else
                Return CType(GetSetting(SystemSettings.CascadeReadOnly), Boolean)
            End If
        End Get
    End Property
    Public ReadOnly Property LowDetectionLimit As String
        Get
            Return GetSetting(SystemSettings.LowDetectionLimit)
        End Get
    End Property

    Public ReadOnly Property LowDeterminationLimit As String
        Get
            Return GetSetting(SystemSettings.LowDeterminationLimit)
        End Get
    End Property

    Public ReadOnly Property HighDeterminationLimit As String
        Get
            Return GetSetting(SystemSettings.HighDeterminationLimit)
        End Get
    End Property
    Public ReadOnly Property HighDetectionLimit As String
        Get
            Return GetSetting(SystemSettings.HighDetectionLimit)
        End Get
    End Property

    ''' <summary>
    ''' Get system setting value by SystemSettings enum
    ''' </summary>
    ''' <param name="aSettingName">SystemSettings enum</param>
    ''' <returns>setting value</returns>
    Private Function GetSetting(aSettingName As SystemSettings) As String
        Dim lSettings As List(Of RndvSystem) = Nothing
        ' Lock-free fast path once the list for this connection is cached.
        If sSettings.TryGetValue(mConnectionString, lSettings) = False Then
            ' lock only when the settings of this connection are not cached yet
            SyncLock sSettingsLock
                ' at this point dictionary might be filled - need to check again before run query
                lSettings = sSettings.GetOrAdd(mConnectionString, Function() Session.Context.RndvSystem.AsNoTracking.ToList())
            End SyncLock
        End If

        ' Rows are matched on the enum member's description text. SingleOrDefault throws
        ' InvalidOperationException if two rows share that name.
        Dim lSetting = lSettings.Where(Function(lSt) lSt.SETTING_NAME = aSettingName.GetDescription).SingleOrDefault()

        If lSetting IsNot Nothing Then ' if record found return value
            Return lSetting.SETTING_VALUE
        Else
            ' A missing row surfaces as ArgumentException carrying the enum member name, never as
            ' an empty string.
            Throw New ArgumentException(String.Format(CustomConstants.Culture, "The system setting {0} was not found!", aSettingName))
        End If
    End Function

    ''' <summary>
    ''' Gets all Variable formats defined in RnD in format of FormatDTO
    ''' </summary>
    ''' <param name="aCount">incoming array count (of all format ranges) to check against for a cache flush</param>
    ''' <returns>valid variable format list</returns>
    Public Function GetAllVariableFormats(aCount As Decimal?) As List(Of FormatDTO) Implements ISystemConfiguration.GetAllVariableFormats
        ' For example, with 12 rows in the table, aCount 12 returns an empty list, while aCount 10
        ' returns the full grouped list. A Nothing count or an empty table also returns an empty
        ' list.
        If Session.Context.RndvVFormat.Any AndAlso aCount.HasValue AndAlso Session.Context.RndvVFormat.Count <> aCount.Value Then
            ' ToList loads every row first, so grouping by RANGE_NAME runs in memory.
            Return Session.Context.RndvVFormat.ToList() _
                .GroupBy(Function(x) x.RANGE_NAME) _
                .Select(Function(x) New FormatDTO With {
                        .Format = x.Key,
                        .FormatRanges = x.Select(Function(y) New VariableRangeDTO With {
                                              .Format = y.FORMAT,
                                              .MaxRange = y.RANGE_MAX,
                                              .MaxRangeBoundary = y.RANGE_MAX_BOUNDARY,
                                              .MinRange = y.RANGE_MIN,
                                              .MinRangeBoundary = y.RANGE_MIN_BOUNDARY
                                         }).ToList()
                    }).ToList()

        Else
            ' An empty result means nothing to refresh, not that no formats exist.
            Return New List(Of FormatDTO)
        End If
    End Function
#End Region
End Class
