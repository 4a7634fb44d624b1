' Lazily creates one shared solver on first request and keeps it for later calls. GetSolver runs
' initialization once under a lock. InitializeSolver gets a folder from AssemblyManager and hooks
' AssemblyResolve only while ServiceLocator builds the solver. During that window, ResolveAssembly
' looks up each assembly the runtime can't find by its simple name plus ".dll" in that folder.
Imports System.IO
Imports System.Reflection
Imports LorriVio.SolverWrapper.Common.Interfaces
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace SolverService

	Module SolverResolver
		Private mPath As String = String.Empty
		Private mSolver As IRDnLSolver = Nothing
		Private mIsInitialized As Boolean = False
		Private ReadOnly mLock As New Object()

		Friend Function GetSolver(ByVal aSession As ISession(Of RnDConnection)) As IRDnLSolver
			SyncLock mLock
				If Not mIsInitialized Then
					InitializeSolver(aSession)
					' The flag is set only after InitializeSolver returns, so if initialization
					' throws it stays False and the next call tries again.
					mIsInitialized = True
				End If
			End SyncLock
			Return mSolver
		End Function

		Private Sub InitializeSolver(ByVal aSession As ISession(Of RnDConnection))
			mPath = New AssemblyManager(aSession).GetPath()
			AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembly
			Try
				mSolver = ServiceLocator.Instance.GetSolver()
			Finally
				RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf ResolveAssembly
			End Try
		End Sub

		Private Function ResolveAssembly(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
			Dim lAssemblyPath As String = Path.Combine(mPath, New AssemblyName(args.Name).Name + ".dll")
			If Not File.Exists(lAssemblyPath) Then
				Return Nothing
			End If
			Return Assembly.LoadFrom(lAssemblyPath)
		End Function

	End Module

End Namespace
