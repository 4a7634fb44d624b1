Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Enums
Imports RnD.Model
Imports RnD.Model.Helpers

''' <summary>
''' Holds no state of its own, so every GetFormatter call builds and returns a new formatter object.
''' </summary>
Friend Class GroupFormatterProcedures
  Inherits Procedure
  Implements IGroupFormatterProcedures

  ''' <summary>
  ''' Passes the business object factory straight to the base Procedure.
  ''' </summary>
  Sub New(aBusinessFactorySession As BusinessObjectFactory)
    MyBase.New(aBusinessFactorySession)
  End Sub

  ''' <summary>
  ''' If aGroup is Nothing, the TypeOf test is False, so the caller gets a DefaultGroupFormatter.
  ''' </summary>
  Public Function GetFormatter(aGroup As IComponentGroup, functionFormat As FunctionFormatType) As IGroupAndFunctionFormatter Implements IGroupFormatterProcedures.GetFormatter
    ' A function is also a group, so the function test has to come first. Plain groups ignore
    ' functionFormat.
    If TypeOf aGroup Is IComponentFunction Then
      Return GetComponentFunctionFormatter(functionFormat)
    Else
      Return GetDefaultGroupFormatter()
    End If
  End Function

  Private Shared Function GetComponentFunctionFormatter(functionFormat As FunctionFormatType) As GroupAndFunctionFormatter
    ' For example, a function with FunctionContentEnumeratedAfterAColon gets a
    ' FunctionContentEnumeratorAfterAColon, and a plain group never reaches this method.
    Select Case functionFormat
      Case FunctionFormatType.FunctionContentEnumeratedInPharanteses
        Return New FunctionContentEnumeratorInPharanteses
      Case FunctionFormatType.FunctionContentSimplyEnumerated
        Return New FunctionContentSimpleEnumerator
      Case FunctionFormatType.FunctionContentEnumeratedAfterAColon
        Return New FunctionContentEnumeratorAfterAColon
      ' Unknown formats fall back to the same parenthesised enumerator as the explicit case.
      Case Else
        Return GetDefaultFunctionFormatter()
    End Select
  End Function

  ''' <summary>
  ''' Shared, like the other builders, because none of them uses the base Procedure's factory.
  ''' </summary>
  Private Shared Function GetDefaultGroupFormatter() As GroupAndFunctionFormatter
    Return New DefaultGroupFormatter()
  End Function

  ''' <summary>
  ''' Both the explicit parenthesised case and the fallback build
  ''' FunctionContentEnumeratorInPharanteses.
  ''' </summary>
  Private Shared Function GetDefaultFunctionFormatter() As GroupAndFunctionFormatter
    Return New FunctionContentEnumeratorInPharanteses()
  End Function
End Class
