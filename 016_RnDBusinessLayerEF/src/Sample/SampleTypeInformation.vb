' Sample type information holds a sample type id, a requested version and an optional sequence. It
' resolves the values it needs lazily and keeps them for later reads. The first read of
' SampleTypeVersion asks VersionValidator for the active version and stores the answer. Context
' loads the sample type record on demand using that validated version, so it can raise the same
' validation error.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

Partial Public Class SampleTypeInformation
    Inherits Base.SessionObject
    Implements ISampleTypeInformation

    Private mSampleType As Decimal?
    Private mSampleTypeVersion As Decimal?
    ''' <summary>
    ''' This is the cached result of version validation; Nothing means validation has not run yet.
    ''' </summary>
    Private mValidatedSampleTypeVersion As Decimal?
    ''' <summary>
    ''' The sample type record is loaded on the first read of Context and reused afterwards.
    ''' </summary>
    Private mSampleTypeEntity As SampleTypeRecord
    Private mSequence As Decimal?

    Public Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), aSampleType As Decimal?, aSampleTypeVersion As Decimal?, Optional aSequence As Decimal? = Nothing)
        MyBase.New(aSession)
        mSequence = aSequence
        mSampleType = aSampleType
        mSampleTypeVersion = aSampleTypeVersion
    End Sub

    ''' <summary>
    ''' The copy keeps the validated version, so it skips validation. It does not keep the loaded
    ''' record, which is fetched again through this instance's session.
    ''' </summary>
    Public Sub New(aSession As ISession(Of Global.RnD.Model.EF.RnDConnection), aOtherSampleTypeInformation As SampleTypeInformation)
        MyBase.New(aSession)
        mSampleType = aOtherSampleTypeInformation.mSampleType
        mSampleTypeVersion = aOtherSampleTypeInformation.mSampleTypeVersion
        mValidatedSampleTypeVersion = aOtherSampleTypeInformation.mValidatedSampleTypeVersion
        mSequence = aOtherSampleTypeInformation.Sequence
    End Sub

    Public ReadOnly Property SampleType As Decimal? Implements ISampleTypeInformation.SampleType
        Get
            Return mSampleType
        End Get
    End Property

    Public ReadOnly Property SampleTypeVersion As Decimal? Implements ISampleTypeInformation.SampleTypeVersion
        Get
            'Check if Sample_Type_Version was changed by user, if not, we need to check if it still has the correct value
            If Not mValidatedSampleTypeVersion.HasValue Then
                If Not Me.SampleType.HasValue OrElse Not mSampleTypeVersion.HasValue Then
                    ' Nothing is cached on this path, so every read throws again until a type and
                    ' version are supplied.
                    Throw New Global.RnD.Common.Exceptions.BusinessException(GetTranslatedException("SampleTypeValidVersion"))
                Else
                    Dim lActiveSampleTypeVersion = VersionValidator.TryGetActiveVersion(Of SampleTypeRecord)(Me.SampleType.Value, mSampleTypeVersion.Value)
                    ' A missing active version is stored as 0 rather than Nothing, so the lookup
                    ' is not repeated. For example, type 5 with requested version 3 returns 4 if
                    ' the validator's active record has Version 4.
                    mValidatedSampleTypeVersion = If(lActiveSampleTypeVersion Is Nothing, 0D, lActiveSampleTypeVersion.Version)
                End If
            End If

            Return mValidatedSampleTypeVersion
        End Get
    End Property

    Public ReadOnly Property Context As Decimal? Implements ISampleTypeInformation.Context
        Get
            Return Me.SampleTypeEntity.CONTEXT
        End Get
    End Property

    Private ReadOnly Property SampleTypeEntity As SampleTypeRecord
        Get
            If mSampleTypeEntity Is Nothing Then
                ' Reading SampleTypeVersion here may trigger validation first. If validation
                ' stored 0, the record is looked up with version 0.
                mSampleTypeEntity = Me.Session.Context.RndvSt.FindFast(Me.Session.Context, Me.SampleType.Value, Me.SampleTypeVersion.Value)
            End If
            Return mSampleTypeEntity
        End Get
    End Property

    Public ReadOnly Property Sequence As Decimal? Implements ISampleTypeInformation.Sequence
        Get
            Return mSequence
        End Get
    End Property

End Class

End Namespace
