Imports System.Data.Entity
Imports RnD.Belmebex.EF.Specification.Utils
Imports RnD.Model.EF

Namespace Specification
    ''' <summary>
    ''' The members of SpecificationInfoCards that its merge of one specification's info cards into
    ''' another calls: a grid field's rows with their cells, and the next attribute sequence of a
    ''' component list entry.
    ''' </summary>
    Partial Public Class SpecificationInfoCards

        ''' <summary>
        ''' The grid rows of the source specification's info field, each with its cells.
        ''' </summary>
        Private Function GetSourceParameters(aSp As Decimal, aSpVersion As Decimal, aSourceInfoField As SpecificationInfoItemRecord) As List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell)))
            Return GetParameters(aSp, aSpVersion, aSourceInfoField.ICNODE, aSourceInfoField.IINODE)
        End Function

        ''' <summary>
        ''' The grid rows of the target specification's info field, each with its cells, those
        ''' added in this session included.
        ''' </summary>
        Private Function GetTargetParameters(aTargetSpecificationProvider As ISpecificationDetailsProvider, aTargetInfoField As SpecificationInfoItemRecord) As List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell)))
            Return GetParameters(aTargetSpecificationProvider.SpecificationId, aTargetSpecificationProvider.SpecificationVersion, aTargetInfoField.ICNODE, aTargetInfoField.IINODE)
        End Function

        Private Function GetParameters(aSp As Decimal, aSpVersion As Decimal, aIcNode As Decimal, aIiNode As Decimal) As List(Of KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell)))
            ' Loading the stored rows and cells attaches them, so Local then holds them together
            ' with the ones added in this session.
            Session.Context.RndvSpIiPpsgRow.Where(Function(x) x.SP = aSp AndAlso x.SP_VERSION = aSpVersion AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode).Load()
            Session.Context.RndvSpIiPpsgCell.Where(Function(x) x.SP = aSp AndAlso x.SP_VERSION = aSpVersion AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode).Load()
            Dim lCells = Session.Context.RndvSpIiPpsgCell.Local.Where(Function(x) x.SP = aSp AndAlso x.SP_VERSION = aSpVersion AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode).ToList()
            Return Session.Context.RndvSpIiPpsgRow.Local.Where(Function(x) x.SP = aSp AndAlso x.SP_VERSION = aSpVersion AndAlso x.ICNODE = aIcNode AndAlso x.IINODE = aIiNode).
                OrderBy(Function(x) x.PR_SEQ).
                Select(Function(x) New KeyValuePair(Of RndvSpIiPpsgRow, List(Of RndvSpIiPpsgCell))(x, lCells.Where(Function(c) c.PR_SEQ = x.PR_SEQ).ToList())).ToList()
        End Function

        ''' <summary>
        ''' The attribute sequence after the highest one of a component list entry (1 for an entry
        ''' without attributes), stored or added in this session.
        ''' </summary>
        Private Function GetMaxAUSEQ(aUniqueId As Decimal) As Decimal
            Session.Context.RndvSpIiCompAu.Where(Function(x) x.UNIQUE_ID = aUniqueId).Load()
            Dim lAttributes = Session.Context.RndvSpIiCompAu.Local.Where(Function(x) x.UNIQUE_ID = aUniqueId).ToList()
            Return If(lAttributes.Any(), lAttributes.Max(Function(x) x.AUSEQ) + 1D, 1D)
        End Function

    End Class
End Namespace
