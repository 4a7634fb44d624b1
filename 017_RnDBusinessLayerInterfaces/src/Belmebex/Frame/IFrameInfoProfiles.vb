Option Strict On
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex.Frame
''' <summary>
''' Defines the methods used for performing data operations on the FrameInfoProfiles domain model.
''' </summary>
Public Interface IFrameInfoProfiles

    ''' <summary>
    ''' Gets the frames with all properties
    ''' </summary>
    ''' <returns></returns>
    Function GetFull() As IEnumerable(Of FrameFullDTO)
    ''' <summary>
    ''' Gets the info profile relations of a particular frame
    ''' </summary>
    ''' <param name="aFrameId"></param>
    ''' <param name="aFrameVersion"></param>
    ''' <param name="aFrameContext"></param>
    ''' <returns></returns>
    Function GetFullRelations(aFrameId As Decimal, aFrameVersion As Decimal, aFrameContext As Decimal) As IQueryable(Of FrameInfoProfileFullDTO)
End Interface
End Namespace
