' Declares access-right lookup for a frame by nullable id and version plus its context.
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Collections.Generic

Namespace Belmebex.Frame

Public Interface IFrameAccessRights

    Function GetHeaders(aId As Decimal?, aVersion As Decimal?, aContext As Decimal) As List(Of AccessRightDTO)

End Interface

End Namespace
