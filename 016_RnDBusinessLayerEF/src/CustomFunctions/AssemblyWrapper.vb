' Handles one assembly file and its optional debug-symbols file: it can date-stamp their names,
' move them to another folder and load them into memory. The constructor reads the file date and
' assembly name from disk without loading the assembly. SetDateInFileName and MoveFile change the
' stored paths. Load then reads the bytes from the current paths, so it must come after any rename
' or move. GetTypeByName finds nothing until Load has run.
Imports System.Reflection
Imports RnD.Common.Utilities
Imports System.AppDomain
Imports System.Text
Imports LorriVio.Logger

Namespace CustomFunctions
Public Class AssemblyWrapper
    Private ReadOnly mLogger As ILog
    Private mCompanyName As String

    Private mDllPath As String
    Private mPdbPath As String
    Private mFileName As String

    Private ReadOnly mAssemblyName As AssemblyName
    Private ReadOnly mFileDateS As String
    Private ReadOnly mFileDate As DateTime
    Public Property Assembly As Assembly
    Public Property Domain As AppDomain

    Public Sub New(aDllPath As String, aPdbPath As String, ByRef aLogger As ILog)
        Assembly = Nothing
        mDllPath = aDllPath
        mPdbPath = aPdbPath
        mLogger = aLogger

        mFileDate = IO.File.GetLastWriteTime(aDllPath)
        ' The file's last write time is turned into text with the shared date pattern.
        ' RenameFileWithDate uses this text in new names and to spot files already stamped.
        mFileDateS = String.Format("{0:" & ConstantValues.NormalDatePattern & "}", mFileDate)
        mAssemblyName = AssemblyName.GetAssemblyName(aDllPath)
    End Sub

    Public Sub SetDateInFileName()
        mDllPath = RenameFileWithDate(mDllPath)
        mPdbPath = RenameFileWithDate(mPdbPath)
        UpdateFileName()
    End Sub

    Public Sub MoveFile(aToPath As String)
        ' The suffix keeps the leading separator, so aToPath should not end with one. For example,
        ' "D:\bin" plus "\Calc.dll" gives "D:\bin\Calc.dll".
        Dim target = String.Concat(aToPath, mDllPath.Substring(mDllPath.LastIndexOf(IO.Path.DirectorySeparatorChar)))
        TryMoveFile(mDllPath, target)
        ' The stored path is updated even when TryMoveFile only logged a failure.
        mDllPath = target

        If Not String.IsNullOrWhiteSpace(mPdbPath) Then
            target = String.Concat(aToPath, mPdbPath.Substring(mPdbPath.LastIndexOf(IO.Path.DirectorySeparatorChar)))
            TryMoveFile(mPdbPath, target)
            mPdbPath = target
        End If
    End Sub

    Public Sub Load()
        If String.IsNullOrWhiteSpace(mPdbPath) Then
            ' Loading from a byte array leaves the file on disk unlocked, so it can still be
            ' renamed, moved or deleted afterward.
            Me.Assembly = System.Reflection.Assembly.Load(ReadAssembly(mDllPath))
        Else
            Me.Assembly = System.Reflection.Assembly.Load(ReadAssembly(mDllPath), ReadAssembly(mPdbPath))
        End If
        mCompanyName = Diagnostics.FileVersionInfo.GetVersionInfo(mDllPath).CompanyName
        mLogger.Info(String.Format("Assembly {0} was loaded from {1}", mAssemblyName.Name, mDllPath))
    End Sub

    Private Sub UpdateFileName()
        mFileName = mDllPath.Substring(mDllPath.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
        ' Drops the last four characters, which assumes an extension such as ".dll".
        mFileName = mFileName.Remove(mFileName.Length - 4)
    End Sub

    Private Shared Function ReadAssembly(aPath As String) As Byte()
        Dim reader As IO.StreamReader
        Dim bytes As Byte()
        ' Only BaseStream is used, so the encoding given here never affects the bytes returned.
        reader = New IO.StreamReader(aPath, Encoding.GetEncoding(1252), False)
        Try
            ReDim bytes(reader.BaseStream.Length - 1)
            reader.BaseStream.Read(bytes, 0, Convert.ToInt32(reader.BaseStream.Length))
        Finally
            If reader IsNot Nothing Then
                DirectCast(reader, IDisposable).Dispose()
            End If
        End Try
        Return bytes
    End Function

    Private Function RenameFileWithDate(aFilePath As String) As String
        Dim target = aFilePath
        If Not String.IsNullOrWhiteSpace(target) Then
            Dim fileName = target.Substring(target.LastIndexOf(IO.Path.DirectorySeparatorChar) + 1)
            If (Not fileName.Contains(mFileDateS)) Then
                ' Builds the folder, then the name without its last four characters, then "-",
                ' then the date text, then those four characters. For example, "C:\lib\Calc.dll"
                ' becomes "C:\lib\Calc-" followed by the date text and ".dll". The new path is
                ' returned even if the move fails.
                target = String.Format("{0}{4}{1}-{2}{3}", target.Remove(target.LastIndexOf(IO.Path.DirectorySeparatorChar)), fileName.Remove(fileName.Length - 4), mFileDateS, fileName.Substring(fileName.Length - 4), IO.Path.DirectorySeparatorChar)
                TryMoveFile(aFilePath, target)
            End If
        End If
        Return target
    End Function

    Private Sub TryMoveFile(aSourcePath As String, aTargetPath As String)
        ' Empty paths are skipped. So is a move onto the same path, compared case-insensitively.
        If Not String.IsNullOrWhiteSpace(aSourcePath) AndAlso Not String.IsNullOrWhiteSpace(aTargetPath) AndAlso
                Not String.Equals(aSourcePath, aTargetPath, StringComparison.OrdinalIgnoreCase) Then
            ' Any existing target is removed first, because File.Move fails when the target file
            ' already exists.
            TryDeleteFile(aTargetPath)
            Try
                UnCheckReadOnly(aTargetPath)
                IO.File.Move(aSourcePath, aTargetPath)
                mLogger.Info(String.Format("Success: Move {0} to {1}", aSourcePath, aTargetPath))
            Catch ex As Exception
                mLogger.Info(String.Format("Error  : Move {0} to {1} {2}", aSourcePath, aTargetPath, ex))
                mLogger.Warn(ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A missing file makes the delete a no-op. Other errors are logged and swallowed.
    ''' </summary>
    Private Sub TryDeleteFile(aSourcePath As String)
        Try
            UnCheckReadOnly(aSourcePath)
            IO.File.Delete(aSourcePath)
            mLogger.Info(String.Format("Success: Delete {0}", aSourcePath))
        Catch ex As Exception
            mLogger.Info(String.Format("Error  : Delete {0} {1}", aSourcePath, ex))
            mLogger.Warn(ex)
        End Try
    End Sub

    Private Shared Sub UnCheckReadOnly(aFilePath As String)
        If (IO.File.Exists(aFilePath)) Then
            ' Sets the attributes back to Normal, clearing read-only, so that Delete does not
            ' fail.
            IO.File.SetAttributes(aFilePath, IO.FileAttributes.Normal)
        End If
    End Sub

    Friend Function GetTypeByName(aTypeName As String) As Type
        If Assembly Is Nothing Then
            Return Nothing
        End If

        ' Compares only the simple type name, case-sensitively, and ignores namespaces. When
        ' several types share the name, the first one found is returned.
        Return Assembly.GetTypes.FirstOrDefault(Function(ix) ix.Name = aTypeName)
    End Function

    Public ReadOnly Property Name As String
        Get
            Return mAssemblyName.Name
        End Get
    End Property

    Public ReadOnly Property FullName As String
        Get
            Return mAssemblyName.FullName
        End Get
    End Property

    Public ReadOnly Property FileName As String
        Get
            ' Computed lazily from the current DLL path when SetDateInFileName has not already set
            ' it.
            If mFileName Is Nothing Then
                UpdateFileName()
            End If
            Return mFileName
        End Get
    End Property

    Public ReadOnly Property Version As Version
        Get
            Return mAssemblyName.Version
        End Get
    End Property

    Public ReadOnly Property CompanyName As String
        Get
            ' Stays Nothing until Load has run.
            Return mCompanyName
        End Get
    End Property

    Public ReadOnly Property CreatedOn As DateTime
        Get
            Return mFileDate
        End Get
    End Property
End Class
End Namespace
