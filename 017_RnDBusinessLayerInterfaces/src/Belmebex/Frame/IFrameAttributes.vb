' Declares attribute queries for a frame, and for a frame combined with an info profile given by
' id, version and sequence.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Belmebex.Frame

Public Interface IFrameAttributes

    ''' <summary>
    ''' The frame context is required even though id and version may be Nothing.
    ''' </summary>
    Function GetHeaders(aFrameId As Decimal?, aFrameVersion As Decimal?, aFrameContext As Decimal) As IQueryable(Of AttributeDTO)

End Interface

Public Interface IFrameInfoProfileAttributes

    Function GetHeaders(aFrameId As Nullable(Of Decimal), aFrameVersion As Nullable(Of Decimal), 
                        aInfoProfileId As Nullable(Of Decimal), aInfoProfileVersion As Nullable(Of Decimal),
                        aInfoProfileSequence As Nullable(Of Decimal)) As IQueryable(Of AttributeDTO)

End Interface

End Namespace
