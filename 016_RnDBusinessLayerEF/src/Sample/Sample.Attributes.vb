' Sample exposes its attribute and location-link collections as lazily created properties: each is
' built on first access with the sample's Session and cached, so later reads return the same
' instance.
Imports System.ComponentModel
Imports RnD.BusinessLayer.EF.Location

Namespace Sample

    Partial Public Class Sample

        Protected mSampleAttributes As SampleAttributes
        Private mSampleLocations As LocationLinks

        Friend Overridable ReadOnly Property Attributes As SampleAttributes
            Get
                ' Derived classes can override these properties, and the field is protected, so
                ' they may supply their own instance.
                If mSampleAttributes Is Nothing Then
                    mSampleAttributes = New SampleAttributes(Session)
                End If
                Return mSampleAttributes
            End Get
        End Property

        Friend Overridable ReadOnly Property Locations As LocationLinks
            Get
                If mSampleLocations Is Nothing Then
                    mSampleLocations = New LocationLinks(Session)
                End If
                Return mSampleLocations
            End Get
        End Property
    End Class

End Namespace
