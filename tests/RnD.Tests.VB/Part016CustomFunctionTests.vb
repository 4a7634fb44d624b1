Imports System.IO
Imports RnD.Attributes
Imports RnD.BusinessLayer.EF.CustomFunctions
Imports RnD.Common.Enums
Imports Xunit

Public Class Part016CustomFunctionTests

    ''' <summary>
    ''' J12: a customer library put in the Approved folder is date-stamped, moved to Current and loaded
    ''' from its bytes, as the assembly manager does; the loaded library exports 024's custom action
    ''' under its CustomFunction attribute.
    ''' </summary>
    <Fact>
    Public Sub AnApprovedLibraryIsStampedMovedToCurrentAndLoaded()
        Dim lFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim lApproved = Path.Combine(lFolder, "Approved")
        Dim lCurrent = Path.Combine(lFolder, "Current")
        Directory.CreateDirectory(lApproved)
        Directory.CreateDirectory(lCurrent)
        Try
            File.Copy(GetType(Actions.FenverexUpdatePasportNumber2).Assembly.Location, Path.Combine(lApproved, "Actions.dll"))
            Dim lLibrary As New AssemblyWrapper(Path.Combine(lApproved, "Actions.dll"), Nothing, LorriVio.Logger.LogManager.GetLogger(GetType(Part016CustomFunctionTests)))
            lLibrary.SetDateInFileName()
            lLibrary.MoveFile(lCurrent)
            lLibrary.Load()

            Assert.Empty(Directory.GetFiles(lApproved))
            Assert.Equal(lLibrary.FileName & ".dll", Path.GetFileName(Directory.GetFiles(lCurrent).Single()))
            Assert.StartsWith("Actions-", lLibrary.FileName)
            Dim lAttribute = lLibrary.Assembly.ExportedTypes.SelectMany(Function(x) x.GetCustomAttributes(GetType(CustomFunctionAttribute), False).OfType(Of CustomFunctionAttribute)).Single()
            Assert.Equal("fenverexUpdatePasportNumber2", lAttribute.CustomFunctionShortDescription)
            Assert.Equal({CustomFunctionType.UniversalCustomAction}, lAttribute.CustomFunctionType)
        Finally
            Directory.Delete(lFolder, True)
        End Try
    End Sub

End Class
