' Resolves which method definition version a method cell output should use, as one part of the
' SampleMethodCellOutputPropagation class. When the stub has no saved method or parameter
' definition version, the version is derived from the sample's parameter row and then from the
' parameter-method link table. Otherwise the saved method version is kept. Either way, the result
' goes through VersionValidator.GetActiveVersion for RndvMt before it is returned.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Tools.Extensions

Namespace Sample
    Partial Public Class SampleMethodCellOutputPropagation
        Inherits BusinessObject

#Region "   Internal Search Method Data Version   "

        ''' <summary>
        ''' The lookup runs only when both saved versions are zero; a nonzero saved parameter
        ''' version with a zero method version skips it, so zero is passed to the validator.
        ''' </summary>
        Private Function InternalSearchMtVersion(aMethodCellOutput As Stubs.MethodCellOutputStub) As Decimal
            Dim lMtVersion = aMethodCellOutput.SaveMethodDefinitionVersion
            '
            If lMtVersion = Decimal.Zero AndAlso
               aMethodCellOutput.SaveParameterDefinitionVersion = Decimal.Zero Then
                '
                Dim lPpVer = (From lPa In Me.Session.Context.RndvScPa.Local
                              Where lPa.SC = aMethodCellOutput.SampleId _
                             AndAlso lPa.PG = aMethodCellOutput.SaveParameterGroup _
                             AndAlso lPa.PGNODE = aMethodCellOutput.SaveParameterGroupNode _
                             AndAlso lPa.PA = aMethodCellOutput.SaveParameter _
                             AndAlso lPa.PANODE = aMethodCellOutput.SaveParameterNode _
                             Select lPa.PR_VERSION).FirstOrDefault

                ' Local holds only entities already loaded or added in this context, so those rows
                ' are checked first; the database is queried only when no local match yields a
                ' version, including a matching row whose PR_VERSION is null.
                If Not lPpVer.HasValue Then
                    lPpVer = (From lPa In Me.Session.Context.RndvScPa
                              Where lPa.SC = aMethodCellOutput.SampleId _
                             AndAlso lPa.PG = aMethodCellOutput.SaveParameterGroup _
                             AndAlso lPa.PGNODE = aMethodCellOutput.SaveParameterGroupNode _
                             AndAlso lPa.PA = aMethodCellOutput.SaveParameter _
                             AndAlso lPa.PANODE = aMethodCellOutput.SaveParameterNode _
                             Select lPa.PR_VERSION).FirstOrDefault
                End If

                ' Among links for the saved parameter at that version and the saved method, the
                ' lowest SEQ wins; with no matching link, lMtVersion becomes zero before
                ' validation.
                Dim lMtVer = (From lPrMt In Me.Session.Context.RndvPrMt
                              Where lPrMt.PR = aMethodCellOutput.SaveParameter _
                             AndAlso lPrMt.VERSION = lPpVer _
                             AndAlso lPrMt.MT = aMethodCellOutput.SaveMethod _
                             Order By lPrMt.SEQ _
                             Select lPrMt.MT_VERSION).FirstOrDefault
                '
                lMtVersion = If(lMtVer.HasValue, lMtVer.Value, Decimal.Zero)
            End If
            '
            Return VersionValidator.GetActiveVersion(Of RndvMt)(aMethodCellOutput.SaveMethod, lMtVersion)
        End Function

#End Region

#Region "   Private Class   "   '

        ''' <summary>
        ''' Carries key and column values as plain properties with no behaviour of its own.
        ''' </summary>
        Private Class PpPrKeys
            Public Property ParameterProfile As Decimal
            Public Property ParameterProfileVersion As Decimal
            Public Property Context As Decimal
            Public Property ContextKey1 As String
            Public Property ContextKey2 As String
            Public Property ContextKey3 As String
            Public Property ContextKey4 As String
            Public Property ContextKey5 As String

            Public Property ParameterDefinition As Decimal

            Public Property Sequence As Decimal

#Region "      New Columns      "

            Public Property Unit As String
            Public Property Format As String
#End Region

            Public Property OperationalNodeNumber As Decimal
        End Class


#End Region

    End Class
End Namespace
