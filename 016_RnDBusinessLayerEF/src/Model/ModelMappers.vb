Option Strict On
Option Explicit On

Imports AutoMapper
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Security

Imports dto = RnD.BusinessLayer.Interfaces.Model
Imports ef = RnD.Model.EF
Imports app = RnD.Common.Enums


Namespace Model

    Partial Public Class ModelMappers


        Private Shared mInstance As ModelMappers
        Private Shared ReadOnly _Lock As New Object

        Public Shared Function Initialize() As ModelMappers
            ' Checking inside the lock stops concurrent first callers from both constructing an
            ' instance.
            SyncLock _Lock
                If mInstance Is Nothing Then
                    mInstance = New ModelMappers
                End If
                Initialize = mInstance
            End SyncLock
        End Function


        Private Sub New()

            ' Mapper.Initialize sets AutoMapper's process-wide static configuration, so this
            ' constructor must run only once; Initialize ensures that.
            Mapper.Initialize(Sub(cfg)

                                  Mapping(cfg)

                              End Sub)

        End Sub

    End Class

End Namespace
