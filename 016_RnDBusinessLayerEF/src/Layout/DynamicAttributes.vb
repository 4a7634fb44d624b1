Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Layout

    ''' <summary>
    ''' The dynamic attributes of a layout's columns, created lazily by Layout with its session.
    ''' </summary>
    Public Class DynamicAttributes
        Inherits SessionObject

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' The dynamic attributes an info card's grid row (parameter aPr at aPrSeq of info field aIe)
        ''' shows in layout aLayout (in version aLayoutVersion when given), in SEQ order, each with
        ''' the description of its attribute.
        ''' </summary>
        Public Function GetDynamicAttributes(aIp As Decimal, aIpVersion As Decimal, aIe As Decimal, aIeVersion As Decimal, aIeSeq As Decimal, aLayout As Decimal,
                                             aPr As Decimal, aPrVersion As Decimal, aPrSeq As Decimal, aLayoutVersion As Decimal?) As List(Of DynamicAttributeDTO)
            Dim lRows = Session.Context.RndvIpIePsDa.Where(Function(x) x.IP = aIp AndAlso x.VERSION = aIpVersion AndAlso x.IE = aIe AndAlso x.IE_VERSION = aIeVersion AndAlso
                                                               x.IE_SEQ = aIeSeq AndAlso x.LY = aLayout AndAlso x.PR = aPr AndAlso x.PR_VERSION = aPrVersion AndAlso x.PR_SEQ = aPrSeq).
                                                     OrderBy(Function(x) x.SEQ).ToList
            If aLayoutVersion.HasValue Then
                lRows = lRows.Where(Function(x) x.LY_VERSION = aLayoutVersion.Value).ToList
            End If
            Dim lResult As New List(Of DynamicAttributeDTO)
            For Each lRow In lRows
                Dim lAu = Session.Context.RndvAu.FindFast(Session.Context, lRow.AU, VersionValidator.GetActiveVersion(Of RndvAu)(lRow.AU, -1))
                lResult.Add(New DynamicAttributeDTO With {.ID = lRow.AU, .Description = If(lAu Is Nothing, Nothing, lAu.SHORT_DESC), .Sequence = lRow.SEQ, .ParentVersion = lRow.VERSION})
            Next
            Return lResult
        End Function

        ''' <summary>
        ''' Writes the dynamic attributes of grid row aParent: those only in aNew are added, those
        ''' only in aOld removed (matched by attribute and sequence). The rows belong to the layout
        ''' of aLayoutDetails, in its current version (-1).
        ''' </summary>
        Public Sub Update(aNew As List(Of DynamicAttributeDTO), aOld As List(Of DynamicAttributeDTO), aParent As RndvIpIePs, aLayoutDetails As List(Of LayoutDetailDTO))
            If aLayoutDetails Is Nothing OrElse Not aLayoutDetails.Any Then
                Return
            End If
            Dim lLayout = aLayoutDetails.First.Layout
            Dim lRows = Session.Context.RndvIpIePsDa.Local.Where(Function(x) x.IP = aParent.IP AndAlso x.VERSION = aParent.VERSION AndAlso x.IE = aParent.IE AndAlso
                                                                     x.IE_SEQ = aParent.IE_SEQ AndAlso x.PR_SEQ = aParent.PR_SEQ AndAlso x.LY = lLayout).
                        Union(Session.Context.RndvIpIePsDa.Where(Function(x) x.IP = aParent.IP AndAlso x.VERSION = aParent.VERSION AndAlso x.IE = aParent.IE AndAlso
                                                                     x.IE_SEQ = aParent.IE_SEQ AndAlso x.PR_SEQ = aParent.PR_SEQ AndAlso x.LY = lLayout)).ToList
            For Each lOld In aOld.Where(Function(o) Not aNew.Any(Function(n) n.ID = o.ID AndAlso n.Sequence = o.Sequence))
                Dim lOldCopy = lOld
                For Each lRow In lRows.Where(Function(x) x.AU = lOldCopy.ID AndAlso x.SEQ = lOldCopy.Sequence).ToList
                    lRow.WHAT = What.Removed.ToString()
                    Session.Context.RndvIpIePsDa.Remove(lRow)
                Next
            Next
            For Each lNew In aNew.Where(Function(n) Not aOld.Any(Function(o) o.ID = n.ID AndAlso o.Sequence = n.Sequence))
                Dim lNewCopy = lNew
                If lRows.Any(Function(x) x.AU = lNewCopy.ID AndAlso x.SEQ = lNewCopy.Sequence) Then Continue For
                Session.Context.RndvIpIePsDa.Add(New RndvIpIePsDa With {
                    .IP = aParent.IP, .VERSION = aParent.VERSION, .IE = aParent.IE, .IE_VERSION = aParent.IE_VERSION, .IE_SEQ = aParent.IE_SEQ,
                    .PR = aParent.PR, .PR_VERSION = aParent.PR_VERSION, .PR_SEQ = aParent.PR_SEQ,
                    .LY = lLayout, .LY_VERSION = -1, .SEQ = lNew.Sequence, .AU = lNew.ID,
                    .WHAT = What.Inserted.ToString()})
            Next
        End Sub

    End Class
End Namespace
