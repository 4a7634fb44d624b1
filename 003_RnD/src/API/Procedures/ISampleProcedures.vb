Imports RnD.Common
Imports RnD.Model

Namespace API.Procedures
  ''' <summary>
  ''' Sample API Procedures
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface ISampleProcedures

    ''' <summary>
    ''' Gets a Sample By Id.
    ''' </summary>
    ''' <param name="aSampleId">The sample id.</param>
    ''' <returns>The sample.</returns>
    Function GetSample(ByVal aSampleId As Nullable(Of Decimal)) As ISample

    ''' <summary>
    ''' Gets a Sample By its ShortDescription
    ''' </summary>
    ''' <param name="aSampleShortDescription">The sample to fetch.</param>
    ''' <returns>The sample object when found, otherwise nothing.</returns>
    Function GetSample(ByVal aSampleShortDescription As String) As ISample

    ''' <summary>
    ''' Creates a copy of a sample.
    ''' </summary>
    ''' <param name="aSampleId">The ID of the sample to copy.</param>
    ''' <returns>A new sample.</returns>
    Function Copy(ByVal aSampleId As Nullable(Of Decimal)) As ISample

    ''' <summary>
    ''' Clones a list of samples.
    ''' </summary>
    ''' <param name="aSample">The sample to clone.</param>
    ''' <param name="aNumberOfCopies">The the number of clones.</param>
    ''' <param name="aParentRequest">The parent request if applicable.</param>
    ''' <returns>The list of cloned samples.</returns>
    Function Clone(ByVal aSample As Nullable(Of Decimal), aNumberOfCopies As Decimal, Optional aParentRequest As Nullable(Of Decimal) = Nothing) As List(Of ISample)

    ''' <summary>
    ''' Gets all the mandatory Info Fields for specific Sample and its ShortDescription
    ''' </summary>
    ''' <param name="aSampleShortDescription">The sample short description</param>
    ''' <returns>A list of Info Fields</returns>
    ''' <remarks></remarks>
    Function GetSampleMandatoryInfoFields(ByVal aSampleShortDescription As String) As List(Of IInfoField)

    ''' <summary>
    ''' Gets all the mandatory Info Fields for specific Sample and its ID
    ''' </summary>
    ''' <param name="aSampleId">The sample ID</param>
    ''' <returns>A list of Info Fields</returns>
    ''' <remarks></remarks>
    Function GetSampleMandatoryInfoFields(ByVal aSampleId As Nullable(Of Decimal)) As List(Of IInfoField)

    ''' <summary>
    ''' Gets all sample parent requests
    ''' </summary>
    ''' <param name="aSample">The sample</param>
    ''' <returns>A list of requests</returns>
    ''' <remarks></remarks>
    Function GetRequestsOfSample(ByVal aSample As ISample) As IEnumerable(Of IRequest)


    ''' <summary>
    ''' Creates a new Sample by its ShortDescription
    ''' NOTE: Though this Resturns a sample it is not yet persited, use GetSample to abtain access to the persited object.
    ''' </summary>
    ''' <param name="aShortDescription">The ShortDescription</param>
    ''' <param name="aCreationType">Specifies if depth creation must be done </param>
    ''' <returns>the created sample</returns>
    Function CreateSample(ByVal aShortDescription As String,
                          Optional aCreationType As Common.Enums.ScCreatePg = Common.Enums.ScCreatePg.NormalCreation) As ISample

    ''' <summary>
    ''' Creates a new sample by providing the id of the sampletype the sample will be based on
    ''' NOTE: Though this returns a sample it is not yet persited, use GetSample to abtain access to the persited sample.
    ''' </summary>
    ''' <param name="aSampleTypeId">The ID of the sample type</param>
    ''' <param name="aSampleTypeVersion">The version of the sample type</param>
    ''' <param name="aCreationType">Let's you dictate if you want to trigger depth creation when True is passed</param>
    ''' <returns>The newly created sample</returns>
    Function CreateSample(ByVal aSampleTypeId As Nullable(Of Decimal),
                          ByVal aSampleTypeVersion As Nullable(Of Decimal),
                          Optional ByVal aCreationType As Common.Enums.ScCreatePg = Common.Enums.ScCreatePg.NormalCreation) As ISample

    ''' <summary>
    ''' Changes the status of an sample and executes an optional comment text
    ''' </summary>
    ''' <param name="aSample">The sample for which the status is to be changed</param>
    ''' <param name="aStatusId">The id of the new status for the sample</param>
    ''' <param name="aComment">An optional comment text</param>
    ''' <remarks></remarks>
    Sub ChangeStatus(ByVal aSample As ISample, ByVal aStatusId As Decimal, Optional aComment As String = Nothing)

    ''' <summary>
    ''' Initializes and create depth  details for sample
    ''' </summary>
    ''' <param name="aSample"></param>
    ''' <remarks></remarks>
    Sub InitAndCreateDetails(ByVal aSample As ISample)

    ''' <summary>
    ''' Gets all the worksheets that contain the passed sample 
    ''' </summary>
    ''' <param name="aSample">The sample object</param>
    ''' <returns>A list of worksheets that contain the passed sample </returns>
    ''' <remarks></remarks>
    Function GetWorksheetsOfSample(ByVal aSample As ISample) As IEnumerable(Of IWorksheet)

    ''' <summary>
    ''' Gets and returns a list of samples with active life cycle 
    ''' </summary>
    ''' <returns>A list of samples where status life cycle phase is set to active </returns>
    ''' <remarks></remarks>
    Function GetActiveSamples() As List(Of ISample)


    ''' <summary>
    ''' Assigns an attribute to a sample object
    ''' </summary>
    ''' <param name="aSample">The sample object the attribute is assigned</param>
    ''' <param name="aAttribute">The attribute object that assign to a sample </param>
    ''' <remarks></remarks>
    Sub AssignAttribute(ByVal aSample As ISample, aAttribute As IAttribute)

    ''' <summary>
    ''' Removes an attribute from the passed sample 
    ''' </summary>
    ''' <param name="aSample"></param>
    ''' <param name="aAttribute"></param>
    ''' <remarks></remarks>
    Sub RemoveAttribute(ByVal aSample As ISample, aAttribute As IAttribute)


    ''' <summary>
    ''' Assigns and Inserts a parameter profile to a sample 
    ''' </summary>
    ''' <param name="aSample">The sample represents the object want to be assigned</param>
    ''' <param name="aParameterProfile">The paramterprofile id want be assigned to a sample </param>
    ''' <param name="aVersion">The version of the parameterprofile</param>
    ''' <param name="aParameterProfileContext"></param>
    ''' <param name="aParameterProfileKey1"></param>
    ''' <param name="aParameterProfileKey2"></param>
    ''' <param name="aParameterProfileKey3"></param>
    ''' <param name="aParameterProfileKey4"></param>
    ''' <param name="aParameterProfileKey5"></param>
    ''' <param name="aPosition">The position of parameter profile </param>
    ''' <remarks></remarks>
    Sub AssignParameterProfile(ByVal aSample As ISample,
                               ByVal aParameterProfile As Decimal,
                               ByVal aVersion As Decimal,
                               ByVal aParameterProfileContext As Decimal,
                               ByVal aParameterProfileKey1 As String,
                               ByVal aParameterProfileKey2 As String,
                               ByVal aParameterProfileKey3 As String,
                               ByVal aParameterProfileKey4 As String,
                               ByVal aParameterProfileKey5 As String,
                               Optional aPosition As Integer = -1)

    ''' <summary>
    ''' Creates sub samples for the given parent sample based on the sampletype list
    ''' </summary>
    ''' <param name="aSample">The parent sample</param>
    ''' <param name="aSampleTypes">A collection of sampletypeInfo</param>
    ''' <param name="aCount">The number of samples that should be created for each sampletype</param>
    ''' <returns>An Ienumerable of created sub samples</returns>
    Function CreateSubSamples(ByVal aSample As ISample, ByVal aSampleTypes As IEnumerable(Of ITemplateInfo), ByVal aCount As Integer) As IEnumerable(Of ISample)

    ''' <summary>
    ''' Assign a sample to sample 
    ''' </summary>
    ''' <param name="aParentSampleId">The id of the parent sample which sample is being assigned</param>
    ''' <param name="aSamplesToAssign">The list of id of the samples which are being assigned to parent sample </param>
    ''' <remarks></remarks>
    Sub AssignSampleToSample(ByVal aParentSampleId As Decimal,
                             ByVal aSamplesToAssign As List(Of Decimal))
    ''' <summary>
    ''' Removes the assigned sample to sample list and deletes the corresponding relation between two samples
    ''' </summary>
    ''' <param name="aParentSampleId">The id of the parent sample</param>
    ''' <param name="aSampleToRemoveId">The id of the sample which is being removed</param>
    ''' <param name="aRemovedSampleDescription">The short description of the removed sample</param>
    Sub RemoveAssignedSample(ByVal aParentSampleId As Decimal,
                             ByVal aSampleToRemoveId As Decimal,
                             ByVal aRemovedSampleDescription As String)


  End Interface
End Namespace
