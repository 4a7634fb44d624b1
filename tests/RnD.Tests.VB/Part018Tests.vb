Imports System.ServiceModel
Imports System.Text
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model
Imports RnD.Model.Belmebex
Imports Xunit

''' <summary>
''' Checks that the scripting API's session meets the licence refusal, how the two group-content
''' formatters place brackets and colons around a label, that spreadsheet text attributes accept
''' Nothing, that a duplicate component identifier is refused, and which input and save types a
''' method cell falls back to. The xUnit collection shared with Part019Tests keeps the two classes
''' from running in parallel, because both host the licence service at the same address. TextLabel
''' is a minimal IComponentLabel that the formatter tests write into and read back as a string.
''' </summary>
<Xunit.Collection("LicenseServer")>
Public Class Part018Tests

    ''' <summary>
    ''' A custom action asked of the scripting API over a program's connection (as 012 builds it):
    ''' the API's session asks the licence server first, before the custom-function folder (the
    ''' database's DYNAMIC_LIBRARY_FOLDER setting) is read, and is refused.
    ''' </summary>
    <Fact>
    Public Sub ACustomActionAskedOfTheScriptingApi_MeetsTheLicenceRefusalAtTheSession()
        ' The service lives for the Using block and is opened before the API is built, so the
        ' session's licence request reaches it. The empty relative address puts the endpoint on
        ' the base address.
        Using lHost As New ServiceHost(GetType(LicenseServerStandIn.RefusingLicenseServer), New Uri("http://localhost:18733/LicenseServer"))
            lHost.AddServiceEndpoint(GetType(RnD.BusinessLayer.EF.LicenseServer.IServerLicenseManager), New BasicHttpBinding(), String.Empty)
            lHost.Open()
            ' Building the factory and asking for the custom function must throw a
            ' BusinessException carrying the licence server's refusal text.
            Dim lError = Assert.Throws(Of BusinessException)(
                Function() New RnD.API.AdvancedAPI(New BusinessObjectFactory("OpcenterLorriVio", DatabaseAccessMode.InMove, Nothing)).
                    GetFunction(Of ICustomAction(Of ICustomContext))("fenverexUpdatePasportNumber2"))
            Assert.Equal("No server license is available!", lError.Message)
        End Using
    End Sub

    <Fact>
    Public Sub BracketFormatterWrapsGroupContentsInParentheses()
        Dim lLabel As New TextLabel("Sugar ")
        Dim lFormatter As New FunctionContentEnumeratorInPharanteses()
        ' The callback appends the group contents with a trailing space. The expected text shows
        ' that space removed before the closing parenthesis and a single space added after it.
        ' TrimEnd is the only trim TextLabel supports.
        lFormatter.FormatGroupContents(lLabel, Sub() lLabel.Append("glucose, fructose "))
        Assert.Equal("Sugar (glucose, fructose) ", lLabel.ToString())
    End Sub

    <Fact>
    Public Sub ColonFormatterPutsTheColonRightAfterTheGroupName()
        Dim lLabel As New TextLabel("Emulsifier ")
        Dim lFormatter As New FunctionContentEnumeratorAfterAColon()
        ' Here the group name's trailing space must be gone before the colon, and the three spaces
        ' after lecithin shrink to one.
        lFormatter.FormatGroupContents(lLabel, Sub() lLabel.Append("lecithin   "))
        Assert.Equal("Emulsifier: lecithin ", lLabel.ToString())
    End Sub

    ''' <summary>
    ''' A sheet cell's and a worksheet's text attributes are cleared by assigning Nothing.
    ''' </summary>
    <Fact>
    Public Sub SpreadSheetTextAttributesAreClearedWithNothing()
        ' The second constructor argument is Nothing throughout. Each attribute starts with text
        ' from the DTO, so the assertions show Nothing replacing a value, not merely staying
        ' unset.
        Dim lCell As New SheetCell(New RnD.BusinessLayer.Interfaces.Model.SpreadSheet.SheetCellDTO With {.Value = "12", .Formula = "=A1*2"}, Nothing)
        lCell.Value = Nothing
        lCell.Formula = Nothing
        Assert.Null(lCell.Value)
        Assert.Null(lCell.Formula)

        Dim lSheet As New SpreadWorkSheet(New RnD.BusinessLayer.Interfaces.Model.SpreadSheet.WorkSheetDTO With {.Selection = "A1:B2"}, Nothing)
        lSheet.Selection = Nothing
        Assert.Null(lSheet.Selection)
    End Sub

    ''' <summary>
    ''' A sub-component whose identifier is already in the list is refused, as a top-level one is,
    ''' and the list stays as it was.
    ''' </summary>
    <Fact>
    Public Sub ASubComponentWithAnIdentifierAlreadyInTheListIsRefused()
        ' The list holds one component, ID 10 with Identifier 1. The newcomer differs in ID (20)
        ' but shares Identifier 1, so the identifier, not the ID, is what the check compares.
        Dim lList As New SpecificationComponentList(New RnD.BusinessLayer.Interfaces.Model.ComponentListFullDTO With {
            .Components = New List(Of RnD.BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO) From {
                New RnD.BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO With {.ID = 10D, .Identifier = 1D}}}, Nothing)
        Dim lSameIdentifier As New SpecificationComponent(New RnD.BusinessLayer.Interfaces.Belmebex.Model.ComponentFullDTO With {.ID = 20D, .Identifier = 1D}, Nothing)

        ' The refusal must throw a BusinessException and leave the count at one, so nothing is
        ' added before the check fails.
        Assert.Throws(Of BusinessException)(Sub() lList.AddSubComponent(1D, lSameIdentifier))
        Assert.Equal(1, lList.Components.Count)
    End Sub

    ''' <summary>
    ''' A method cell with no input or output identifier falls back to keyboard input and to
    ''' saving the method result.
    ''' </summary>
    <Fact>
    Public Sub AMethodCellWithoutIdentifiersFallsBackToKeyboardAndMethodResult()
        ' A header DTO with nothing set gives no input or output identifier.
        Dim lCell As New MethodCell(New RnD.BusinessLayer.Interfaces.Model.MethodCellHeaderDTO(), Nothing)
        Assert.Equal(InputType.Keyboard, lCell.InputType)
        Assert.Equal(SaveType.SaveMethodResult, lCell.SaveType)
    End Sub

    ''' <summary>
    ''' A plain-text label: only the members the formatters call do anything.
    ''' </summary>
    Private Class TextLabel
        Implements IComponentLabel

        ''' <summary>
        ''' Holds the label text. The formatters change it only through Append and TrimEnd.
        ''' </summary>
        Private ReadOnly mText As StringBuilder

        Public Sub New(aText As String)
            mText = New StringBuilder(aText)
        End Sub

        ''' <summary>
        ''' Returns Me so that calls can be chained.
        ''' </summary>
        Public Function Append(aString As String) As IComponentLabel Implements IComponentLabel.Append
            mText.Append(aString)
            Return Me
        End Function

        Public Function TrimEnd() As IComponentLabel Implements IComponentLabel.TrimEnd
            ' StringBuilder has no TrimEnd, so the text is trimmed as a string and written back
            ' into the cleared builder.
            Dim lTrimmed = mText.ToString().TrimEnd()
            mText.Clear().Append(lTrimmed)
            Return Me
        End Function

        Public Overrides Function ToString() As String Implements IComponentLabel.ToString
            Return mText.ToString()
        End Function

        ''' <summary>
        ''' These properties are never assigned, so they return Nothing.
        ''' </summary>
        Public ReadOnly Property Language As String Implements IComponentLabel.Language
        Public ReadOnly Property Tokens As List(Of ILabelToken) Implements IComponentLabel.Tokens
        Public ReadOnly Property Text As String Implements IComponentLabel.Text
        Public ReadOnly Property Html As String Implements IComponentLabel.Html

        Public Function Append(aToken As ILabelToken) As IComponentLabel Implements IComponentLabel.Append
            ' Members the formatters are not expected to call throw NotSupportedException, so a
            ' call to any of them fails the test at once.
            Throw New NotSupportedException()
        End Function

        Public Function AppendRange(aTokens As List(Of ILabelToken)) As IComponentLabel Implements IComponentLabel.AppendRange
            Throw New NotSupportedException()
        End Function

        Public Function AppendNewLine(aString As String) As IComponentLabel Implements IComponentLabel.AppendNewLine
            Throw New NotSupportedException()
        End Function

        Public Function AppendNewLine(aToken As ILabelToken) As IComponentLabel Implements IComponentLabel.AppendNewLine
            Throw New NotSupportedException()
        End Function

        Public Function AppendNewLine() As IComponentLabel Implements IComponentLabel.AppendNewLine
            Throw New NotSupportedException()
        End Function

        Public Function TrimStart() As IComponentLabel Implements IComponentLabel.TrimStart
            Throw New NotSupportedException()
        End Function

        Public Overloads Function ToString(aGenerationStrategy As ILabelTextGenerationStrategy) As String Implements IComponentLabel.ToString
            Throw New NotSupportedException()
        End Function

        Public Function ToHtml() As String Implements IComponentLabel.ToHtml
            Throw New NotSupportedException()
        End Function
    End Class
End Class
