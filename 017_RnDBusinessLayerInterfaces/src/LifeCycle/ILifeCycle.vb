Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common

Namespace LifeCycle
    ''' <summary>
    ''' Service contract for a single life cycle: read by id and version, edit, and version.
    ''' CreateNewVersion clones the given version, or starts empty when no version is passed, and
    ''' makes the previously active version inactive.
    ''' </summary>
    Public Interface ILifeCycle

#Region "Methods"

        ''' <summary>
        ''' Returns only the header; GetFull returns the complete life cycle for the same id and
        ''' version.
        ''' </summary>
        Function GetHeader(ByVal id As Decimal, ByVal version As Decimal) As LifeCycleDTO

        ''' <summary>
        ''' Maintains the correct RequestClassLifeCycleStatuses, when changing relations
        ''' </summary>
        ''' <param name="aOldItems"></param>
        ''' <param name="aNewItems"></param>
        ''' <remarks></remarks>
        Sub MaintainRequestClassLifeCycles(aOldItems As List(Of RequestClassDTO), aNewItems As List(Of RequestClassDTO))

        ''' <summary>
        ''' Gets the lifecycle, identified by the given id and version
        ''' </summary>
        ''' <param name="aLifeCycleId"></param>
        ''' <param name="aLifeCycleVersion"></param>
        ''' <returns></returns>
        Function GetFull(ByVal aLifeCycleId As Decimal, ByVal aLifeCycleVersion As Decimal) As LifeCycleFullDTO

        ''' <summary>
        ''' Creates a new, empty LifeCycle
        ''' </summary>
        Function CreateLifeCycle() As LifeCycleFullDTO

        ''' <summary>
        ''' Updates the lifecycle given the old & new data
        ''' </summary>
        ''' <param name="aNewLifeCycle"></param>
        ''' <param name="aOldLifeCycle"></param>
        Sub UpdateLifeCycle(ByVal aNewLifeCycle As LifeCycleFullDTO, aOldLifeCycle As LifeCycleFullDTO)

        ''' <summary>
        ''' returns LifeCycle with a certain id and version with editable = True
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEditableVersion(aId As Decimal?) As LifeCycleFullDTO

        ''' <summary>
        ''' Clones the given version (or creates a new empty configuration when aVersion is empty),
        ''' and assigns the clone a new version. Furthermore, the previous active lifecycle configuration is made inactive
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <param name="aVersion"></param>
        Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As LifeCycleFullDTO

#End Region

    End Interface
End Namespace
