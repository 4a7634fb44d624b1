' Computes the next attribute sequence number for a sample or a request: the highest AUSEQ among
' that parent's attribute rows, counting both unsaved and stored rows, plus one.
Imports Microsoft.Practices.ServiceLocation
Imports RnD.API
Imports RnD.Model
Imports RnD.Model.EF
Imports LorriVio.Logger
Imports System.Linq.Dynamic
Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Attributes
Imports RnD.BusinessLayer.Interfaces.EntityRepo
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Linq
Imports RnD.Common.Utils
Imports RnD.API.AttributeValue
Imports Siemens.OpcenterLorriVioLibrary.ExtendedAPI.Extensions

Partial Public Class ExtendedAPI
    Inherits RnD.API.AdvancedAPI
    Implements IExtendedAPI

#Region "Notepad Comment"

    ''' <summary>
    ''' Local holds rows added but not yet saved, so two adds before a save get different numbers. A
    ''' row that is both tracked and stored is counted twice, but this does not change Max. For
    ''' example, stored rows 1 and 3 plus a pending row 4 give 5, and no rows give 1.
    ''' </summary>
    Private Function GetNextScAuSequence(aSampleId As Decimal) As Decimal
        Dim lScAu As List(Of RndvScAu) = (From aScAu In DatabaseContext.RndvScAu.Local Where aScAu.SC = aSampleId).ToList()
        lScAu.AddRange(DatabaseContext.RndvScAu.Where(Function(aScAu) aScAu.SC = aSampleId).ToList())
        If lScAu Is Nothing OrElse lScAu.Count = 0 Then Return 1
        Return lScAu.Max(Function(aX) aX.AUSEQ) + 1
    End Function

    ''' <summary>
    ''' Works the same way for request attribute rows, keyed by RQ.
    ''' </summary>
    Private Function GetNextRqAuSequence(aRequestId As Decimal) As Decimal
        Dim lRqAu As List(Of RndvRqAu) = (From aRqAu In DatabaseContext.RndvRqAu.Local Where aRqAu.RQ = aRequestId).ToList()
        lRqAu.AddRange(DatabaseContext.RndvRqAu.Where(Function(aRqAu) aRqAu.RQ = aRequestId).ToList())
        If lRqAu Is Nothing OrElse lRqAu.Count = 0 Then Return 1
        Return lRqAu.Max(Function(aX) aX.AUSEQ) + 1
    End Function

#End Region
End Class
