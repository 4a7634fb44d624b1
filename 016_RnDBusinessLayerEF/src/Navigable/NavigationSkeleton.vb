' Wraps three model entities so they can be navigated within an RnDConnection session. The two
' attribute wrappers only pass the session, the entity and the inactive-versions flag to
' NavigableToAttributeBase. NavigableRndvSt adds a lookup of RndvRtSt rows for a request template
' and its wrapped SampleTypeRecord.
#Region " Imports "

Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF

#End Region 'Imports

Namespace Navigable


#Region " NavigableRndvRtStAu "

	Friend Class NavigableRndvRtStAu
        Inherits NavigableToAttributeBase(Of RndvRtStAu)

#Region " Constructors "

        Public Sub New(aSession As ISession(Of RnDConnection), aRtStAu As RndvRtStAu, _
                       Optional ByVal aIncludeInactiveVersions As Boolean = False)
            Call MyBase.New(aSession, aRtStAu, aIncludeInactiveVersions)
        End Sub

#End Region 'Constructors

    End Class

#End Region 'NavigableRndvRtStAu

#Region " NavigableRndvSt "

    Friend Class NavigableRndvSt
        Inherits NavigableBase(Of SampleTypeRecord)

#Region " Constructors "

        ''' <summary>
        ''' The flag defaults to False and reaches the base class unchanged.
        ''' </summary>
        Public Sub New(aSession As ISession(Of RnDConnection), aSt As SampleTypeRecord, _
                        Optional ByVal aIncludeInactiveVersions As Boolean = False)
            Call MyBase.New(aSession, aSt, aIncludeInactiveVersions)
        End Sub

#End Region 'Constructors

#Region " Methods "

        Public Function GetRndvRtSts(aRequestTemplateId As Decimal, aRequestTemplateVersion As Decimal) As IEnumerable(Of RndvRtSt)

			' The template id, template version and ST are filtered in the database. The first
			' ToList loads those rows so that GetVersion, an ordinary method call, can resolve
			' each row's ST and ST_VERSION in memory. Only rows that match the wrapped record's
			' VERSION are kept, and the result is an empty list if nothing matches.
			Return Session.Context.RndvRtSt.Where(Function(x) x.RT = aRequestTemplateId AndAlso x.VERSION = aRequestTemplateVersion AndAlso _
    			x.ST = mNavigableEntity.ST).ToList.Where(Function(x) GetVersion(Of SampleTypeRecord)(x.ST, x.ST_VERSION) = mNavigableEntity.VERSION).ToList

        End Function

#End Region 'Methods

    End Class

#End Region 'NavigableRndvSt

#Region " NavigableRndvStAu "

    Friend Class NavigableRndvStAu
        Inherits NavigableToAttributeBase(Of RndvStAu)

#Region " Constructors "

        Public Sub New(aSession As ISession(Of RnDConnection), aStAu As RndvStAu, _
                        Optional ByVal aIncludeInactiveVersions As Boolean = False)
            Call MyBase.New(aSession, aStAu, aIncludeInactiveVersions)
        End Sub

#End Region 'Constructors

    End Class

#End Region 'NavigableRndvStAu

End Namespace
