' Builds a sample object on the given session and stores the caller's SampleSubSampleHandler for
' its later sub-sample handling.
Imports RnD.BusinessLayer.EF.Common

Namespace Sample

    Partial Public Class SampleSample
        Inherits Sample

        Friend Sub New(aSession As EF.Interfaces.ISession(Of Global.RnD.Model.EF.RnDConnection), ByRef aSampleSubSampleHandler As SampleSubSampleHandler)

            MyBase.New(aSession)

            Me.SampleSubSampleHandler = aSampleSubSampleHandler

        End Sub


    End Class

End Namespace
