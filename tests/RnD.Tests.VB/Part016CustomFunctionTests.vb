Imports System.IO
Imports RnD.Attributes
Imports RnD.BusinessLayer.EF.CustomFunctions
Imports RnD.Common.Enums
Imports Xunit

''' <summary>
''' Tests that copy the built actions library into a temporary Approved and Current folder pair,
''' then run it through AssemblyWrapper's stamp, move and load steps.
''' </summary>
Public Class Part016CustomFunctionTests

    ''' <summary>
    ''' A customer library and its pdb put in the Approved folder are date-stamped, moved to Current and loaded
    ''' from its bytes, as the assembly manager does; the loaded library exports 024's custom action
    ''' under its CustomFunction attribute.
    ''' </summary>
    <Fact>
    Public Sub AnApprovedLibraryIsStampedMovedToCurrentAndLoaded()
        ' A GUID-named folder under the temp path keeps repeated or parallel runs apart; the
        ' Finally block deletes it recursively even when an assert fails.
        Dim lFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim lApproved = Path.Combine(lFolder, "Approved")
        Dim lCurrent = Path.Combine(lFolder, "Current")
        Directory.CreateDirectory(lApproved)
        Directory.CreateDirectory(lCurrent)
        Try
            ' The library under test is the built assembly that defines the action type. Its pdb
            ' must sit beside it with the same base name, or the second File.Copy throws.
            Dim lBuilt = GetType(Actions.FenverexUpdatePasportNumber2).Assembly.Location
            File.Copy(lBuilt, Path.Combine(lApproved, "Actions.dll"))
            File.Copy(Path.ChangeExtension(lBuilt, "pdb"), Path.Combine(lApproved, "Actions.pdb"))
            Dim lLibrary As New AssemblyWrapper(Path.Combine(lApproved, "Actions.dll"), Path.Combine(lApproved, "Actions.pdb"), LorriVio.Logger.LogManager.GetLogger(GetType(Part016CustomFunctionTests)))
            ' The calls run in the order stamp, move, load. The asserts then expect Approved to be
            ' empty and both files to be in Current under the stamped FileName, which begins with
            ' "Actions-".
            lLibrary.SetDateInFileName()
            lLibrary.MoveFile(lCurrent)
            lLibrary.Load()

            Assert.Empty(Directory.GetFiles(lApproved))
            ' Directory.GetFiles gives no fixed order, so the names are sorted before they are
            ' compared; ".dll" sorts before ".pdb".
            Assert.Equal({lLibrary.FileName & ".dll", lLibrary.FileName & ".pdb"}, Directory.GetFiles(lCurrent).Select(Function(x) Path.GetFileName(x)).OrderBy(Function(x) x))
            Assert.StartsWith("Actions-", lLibrary.FileName)
            ' Single() fails the test if no exported type carries CustomFunctionAttribute, or if
            ' more than one does. The False argument leaves out inherited attributes.
            Dim lAttribute = lLibrary.Assembly.ExportedTypes.SelectMany(Function(x) x.GetCustomAttributes(GetType(CustomFunctionAttribute), False).OfType(Of CustomFunctionAttribute)).Single()
            Assert.Equal("fenverexUpdatePasportNumber2", lAttribute.CustomFunctionShortDescription)
            Assert.Equal({CustomFunctionType.UniversalCustomAction}, lAttribute.CustomFunctionType)
        Finally
            Directory.Delete(lFolder, True)
        End Try
    End Sub

End Class
