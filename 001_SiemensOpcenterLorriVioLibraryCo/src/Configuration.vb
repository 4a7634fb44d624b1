' Defines configuration types for the library. A configuration element exposes two attributes: a
' required flag that says whether Unilink files are saved, and an optional folder path for those
' files. Two enums give the choices for label output and scheduling frequency.
#Region "Imports"

Imports System.Collections.Concurrent
Imports System.Configuration
Imports System.IO
Imports Siemens.OpcenterLorriVioLibrary.ConfigSection.Common
Imports Siemens.OpcenterLorriVioLibrary.ConfigSection.LabelPrinter
Imports Siemens.OpcenterLorriVioLibrary.ConfigSection.Scheduler
Imports Siemens.OpcenterLorriVioLibrary.ConfigSection.UniconnectParsers

#End Region

Namespace UniconnectParsers

    Public Class UniconnectParsersElement
        Inherits ConfigurationElement

        ''' <summary>
        ''' Indication if Unilink files should be saved
        ''' </summary>
        ''' <value></value>
        <ConfigurationProperty("saveUnilinkFiles", IsRequired:=True)>
        Public Property SaveUnilinkFiles As Boolean?
            Get
                ' The raw attribute value passes through TypeHelpers to become a nullable Boolean,
                ' and the setter stores it under the same key string.
                Return TypeHelpers.ConvertToNullableBoolean(Me("saveUnilinkFiles"))
            End Get
            Set(value As Boolean?)
                Me("saveUnilinkFiles") = value
            End Set
        End Property

        ''' <summary>
        ''' The location of the files (fully qualified folder path with trailing slash)
        ''' </summary>
        ''' <value></value>
        <ConfigurationProperty("unilinkFileLocation")>
        Public Property UnilinkFileLocation As String
            Get
                ' The key must match the ConfigurationProperty name exactly, because both
                ' accessors use the element's indexer.
                Return CStr(Me("unilinkFileLocation"))
            End Get
            Set(value As String)
                Me("unilinkFileLocation") = value
            End Set
        End Property

    End Class

End Namespace

Namespace LabelPrinter

    ''' <summary>
    ''' The combined target is its own value, not a bit-flag combination, so code must test for
    ''' value 2 separately.
    ''' </summary>
    Public Enum PrintingType As Integer
        ToFile = 0
        ToPrinter = 1
        ToFileAndPrinter = 2
    End Enum

End Namespace

Namespace Scheduler

    ''' <summary>
    ''' The explicit values run from the shortest interval to the longest.
    ''' </summary>
    Public Enum SchedulingFrequency As Integer
        EverySecond = 0
        EveryMinute = 1
        Hourly = 2
        Daily = 3
        Weekly = 4
        Monthly = 5
    End Enum

End Namespace
