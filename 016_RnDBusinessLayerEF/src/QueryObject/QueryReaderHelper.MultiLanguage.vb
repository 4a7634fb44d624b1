' Maps the columns of a multi-language result to language slots. InitMetadata fills Columns, then
' GetLanguageId and GetLanguageIndex read it by slot. Slot 0 holds the session language and slot 1
' the default language.
Imports System.Data.SqlClient
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.Interfaces.QueryObject
Imports RnD.Security.Annotations

Namespace QueryObject
    Partial Public MustInherit Class QueryReaderHelper
        Inherits BusinessObject
        Implements IDisposable
        Implements IQueryMethod


        ''' <summary>
        ''' Row 0 holds language ids and row 1 the reader ordinal for each slot; columns named 3,1,2
        ''' with session language 2 end as {2,1,3} and {2,1,0}.
        ''' </summary>
        Friend Property Columns() As Integer()() = New Integer(1)() {} Implements IQueryMethod.Columns

        Friend Property IsMultiColumn As Boolean = False Implements IQueryMethod.IsMultiColumn

        Friend Function GetLanguageId(ByVal aLangIdx As Integer) As Integer Implements IQueryMethod.GetLanguageId
            Return Columns(0)(aLangIdx)
        End Function

        Friend Function GetLanguageIndex(ByVal aLangIdx As Integer) As Integer Implements IQueryMethod.GetLanguageIndex
            Return Columns(1)(aLangIdx)
        End Function

        Friend Property CurrentRow As Integer = 0 Implements IQueryMethod.CurrentRow


        Friend ReadOnly Property CurrentLanguage() As Integer Implements IQueryMethod.CurrentLanguage
            Get
                Return 0
            End Get
        End Property

        Friend ReadOnly Property DefaultLanguage() As Integer Implements IQueryMethod.DefaultLanguage
            Get
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' Set by InitMetadata from SwampValues results; -1 until then.
        ''' </summary>
        Friend Property QueryHasRequiredLang As Integer = -1 Implements IQueryMethod.QueryHasRequiredLang
    End Class
End Namespace
