' Supplies an enum converter and a glossary synchronizer through IObjectFactory, creating each on
' first access and reusing it on later reads from the same instance. The converter is constructed
' directly, while the synchronizer comes from the ServiceLocator singleton.
Imports RnD.BusinessLayer.Interfaces.Converters
Imports RnD.BusinessLayer.Interfaces.Factory
Imports RnD.BusinessLayer.Interfaces.GlossarySync

Namespace Factory
Public Class ObjectFactory
    Implements IObjectFactory

    Private mEnumConverter As IEnumConverter = Nothing
    Private mGlossarySynchronizer As IGlossarySynchronizer = Nothing

    Public ReadOnly Property EnumConverter As IEnumConverter Implements IObjectFactory.EnumConverter
        Get
            If (mEnumConverter Is Nothing) Then
                mEnumConverter = New RnD.BusinessLayer.EF.Converters.EnumConverter()
            End If

            Return mEnumConverter
        End Get
    End Property

    Public ReadOnly Property GlossarySynchronizer As IGlossarySynchronizer Implements IObjectFactory.GlossarySynchronizer
        Get
            ' If the locator returns Nothing, the field stays Nothing and the next read asks the
            ' locator again.
            If (mGlossarySynchronizer Is Nothing) Then
                mGlossarySynchronizer = BusinessLayer.EF.ServiceLocator.ServiceLocator.Instance().GetGlossarySynchronizer()
            End If

            Return mGlossarySynchronizer
        End Get
    End Property
End Class
End Namespace
