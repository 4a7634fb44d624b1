' Resolves custom function classes from dynamically loaded customization assemblies and creates
' instances of them. A caller passes a short description, a plain numeric id or an "!<id;version>"
' form. Ids are first turned into a short description through an id cache, and the short
' description is then mapped to a class through a type cache. Both caches are filled on demand by
' TryPopulateCache from ExportedTypes, which scans the assemblies of a lazily created
' AssemblyManager, newest first. Instances receive the session's advanced or basic API in their
' constructor, depending on their base class.
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Collections
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.CustomFunctions
Imports System.Linq
Imports RnD.Common.CustomFunctions
Imports RnD.Attributes
Imports System.Collections.Concurrent
Imports RnD.Model
Imports System.Text.RegularExpressions
Imports RnD.Common
Imports RnD.Common.Exceptions

Namespace CustomFunctions
    Partial Public Class CustomFunctionResolver
        Implements ICustomFunctionResolver

        Private Shared sLogger As ILog = LogManager.GetLogger(GetType(CustomFunctionResolver))

        ''' <summary>
        ''' Session behind this resolver; it is passed to the AssemblyManager and supplies the API
        ''' objects handed to each new instance.
        ''' </summary>
        Private mSession As ISession(Of Global.RnD.Model.EF.RnDConnection)

        Friend Sub New(ByVal aSession As ISession(Of Global.RnD.Model.EF.RnDConnection))
            mSession = aSession
        End Sub

        Private Function GetCustomizationLibraries() As IEnumerable(Of Assembly)
            ' When the manager reports new assemblies, the cached list is dropped so it is rebuilt
            ' below.
            If AssemblyManager.CheckForNewAssemblies() Then
                mAssemblyList = Nothing
            End If

            If mAssemblyList Is Nothing Then
                ' Newest assemblies come first; because TryPopulateCache keeps only the first
                ' class seen for a short description, the newest assembly wins a duplicate.
                Dim lWrappers As List(Of AssemblyWrapper) = AssemblyManager.DynamicAssemblies.Select(Function(x) x.Value).OrderByDescending(Function(x) x.CreatedOn).ToList
                mAssemblyList = lWrappers.Select(Function(s) s.Assembly).ToList
            End If

            Return mAssemblyList
        End Function

        Private mAssemblyList As List(Of Assembly) = Nothing
        Private mAssemblyManager As AssemblyManager = Nothing
        ''' <summary>
        ''' Exported types carrying a CustomFunctionAttribute; ExportedTypes builds this list on its
        ''' first read and returns the same list afterwards.
        ''' </summary>
        Private mResult As List(Of Type) = Nothing
        ''' <summary>
        ''' Maps (id, version) to a short description; the comparer treats a missing or zero version
        ''' as 1.
        ''' </summary>
        Private mCustomFunctionIdsCache As New Dictionary(Of CustomFunctionIdentifier, String)(New CustomFunctionIdentifierComparer)
        Private mCustomFunctionAttributesCache As New Dictionary(Of Type, List(Of CustomFunctionAttribute))
        ''' <summary>
        ''' Short description to class, shared by calls for every TFunctionType.
        ''' </summary>
        Private mCustomFunctionTypesCache As New Dictionary(Of String, Type)

        Private Function GetCustomFunctionInternal(Of TFunctionType As IBaseCustomFunction)(ByVal aCustomFunctionShortDescription As String) As TFunctionType
            Dim lNormalizedShortDescription As String = NormalizeShortDescriptionInternal(Of TFunctionType)(aCustomFunctionShortDescription)
            If Not String.IsNullOrWhiteSpace(lNormalizedShortDescription) Then
                ' A miss triggers a scan for this TFunctionType before the lookup; an unknown
                ' description makes every call rescan.
                If Not mCustomFunctionTypesCache.ContainsKey(lNormalizedShortDescription) Then
                    TryPopulateCache(Of TFunctionType)()
                End If

                Dim lSearchedType As Type
                ' The type cache may hold a class added by a call for another TFunctionType, so
                ' the class is checked against the requested type before it is created.
                If mCustomFunctionTypesCache.TryGetValue(lNormalizedShortDescription, lSearchedType) _
                AndAlso GetType(TFunctionType).IsAssignableFrom(lSearchedType) Then
                    Return GetCustomFunctionInstance(Of TFunctionType)(lSearchedType)
                End If
            End If

            Return Nothing
        End Function

        Private Function NormalizeShortDescriptionInternal(Of TFunctionType As IBaseCustomFunction)(ByVal aCustomFunctionShortDescription As String) As String
            If Not String.IsNullOrEmpty(aCustomFunctionShortDescription) Then
                Dim lCustomFunctionIdentifier As New CustomFunctionIdentifier

                ' A plain number means version 1, e.g. "42" becomes id 42, version 1.
                If IsNumeric(aCustomFunctionShortDescription) Then
                    lCustomFunctionIdentifier.CustomFunctionId = Decimal.Parse(aCustomFunctionShortDescription)
                    lCustomFunctionIdentifier.CustomFunctionVersion = 1
                ElseIf aCustomFunctionShortDescription.StartsWith("!") Then
                    ' Only the exact form "!<id;version>" matches; e.g. "!<42;3>" gives id 42,
                    ' version 3.
                    Dim itemRegex As String = "^!<(?<id>\d+);(?<version>\d+)>$"
                    Dim regEx = New Regex(itemRegex)
                    Dim match = regEx.Match(aCustomFunctionShortDescription)
                    lCustomFunctionIdentifier.CustomFunctionId = Decimal.Parse(match.Groups("id").Value)
                    lCustomFunctionIdentifier.CustomFunctionVersion = Decimal.Parse(match.Groups("version").Value)
                Else
                    ' Any other text is taken to already be a short description.
                    Return aCustomFunctionShortDescription
                End If

                If Not mCustomFunctionIdsCache.ContainsKey(lCustomFunctionIdentifier) Then
                    TryPopulateCache(Of TFunctionType)()
                End If

                ' A known id returns its registered short description; an unknown id falls through
                ' and the input is returned unchanged.
                If mCustomFunctionIdsCache.ContainsKey(lCustomFunctionIdentifier) Then
                    Return mCustomFunctionIdsCache.Item(lCustomFunctionIdentifier)
                End If
            End If

            Return aCustomFunctionShortDescription
        End Function

        Private Function GetClassCustomFunctionAttributes(ByVal lSearchedType As Type) As IEnumerable(Of CustomFunctionAttribute)
            If mCustomFunctionAttributesCache.ContainsKey(lSearchedType) Then
                Return mCustomFunctionAttributesCache(lSearchedType)
            End If

            ' Only attributes declared on the class are read, and a class without any caches an
            ' empty list, so it is not read again.
            Dim lResult = lSearchedType.GetCustomAttributes.OfType(Of CustomFunctionAttribute).ToList
            mCustomFunctionAttributesCache.Add(lSearchedType, lResult)
            Return lResult
        End Function

        Private Function GetCustomFunctionInstance(Of TFunctionType)(ByVal lSearchedType As Type) As TFunctionType
            ' Advanced is tested first, so a class matching both base types gets the advanced API;
            ' a class matching neither needs a parameterless constructor.
            If GetType(Global.RnD.Model.AdvancedCustomFunction).IsAssignableFrom(lSearchedType) Then
                Return CType(Activator.CreateInstance(lSearchedType, mSession.CustomizationObjectFactory.AdvancedAPI), TFunctionType)
            ElseIf GetType(Global.RnD.Model.BasicCustomFunction).IsAssignableFrom(lSearchedType) Then
                Return CType(Activator.CreateInstance(lSearchedType, mSession.CustomizationObjectFactory.API), TFunctionType)
            Else
                Return CType(Activator.CreateInstance(lSearchedType), TFunctionType)
            End If
        End Function

        Friend ReadOnly Property ExportedTypes As IEnumerable(Of Type) Implements ICustomFunctionResolver.ExportedTypes
            Get
                ' Built once per resolver; later calls reuse the list even if
                ' GetCustomizationLibraries would now return other assemblies.
                If mResult Is Nothing Then
                    mResult = New List(Of Type)
                    For Each lAssembly As Assembly In GetCustomizationLibraries()
                        Try
                            ' Reading attributes from a library built against older types can
                            ' throw MissingMethodException, which is turned into a
                            ' BusinessException naming the assembly.
                            mResult.AddRange(lAssembly.ExportedTypes.Where(Function(x) x.GetCustomAttributes.OfType(Of CustomFunctionAttribute).Any))
                        Catch ex As MissingMethodException
                            Throw New BusinessException(String.Format("Obsolete customization library is being loaded '{0}'. Please update your customisation library to version '{1}'!", lAssembly.FullName, "9.1.0.0"))
                        End Try
                    Next
                End If

                Return mResult
            End Get
        End Property

        Friend ReadOnly Property AssemblyManager As AssemblyManager
            Get
                ' Created on first use with this resolver's session.
                If mAssemblyManager Is Nothing Then
                    mAssemblyManager = New AssemblyManager(mSession)
                End If
                Return mAssemblyManager
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only a manager that was actually created is disposed.
            If mAssemblyManager IsNot Nothing Then
                mAssemblyManager.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' The custom function of that short description (or id, "!&lt;id;version&gt;"), Nothing when none of type TFunctionType is known.
        ''' </summary>
        Public Function GetCustomFunction(Of TFunctionType As IBaseCustomFunction)(aCustomFunctionShortDescription As String) As TFunctionType Implements ICustomFunctionResolver.GetCustomFunction
            Return GetCustomFunctionInternal(Of TFunctionType)(aCustomFunctionShortDescription)
        End Function

        ''' <summary>
        ''' One instance of every exported custom function class of type TFunctionType.
        ''' </summary>
        Public Function GetCustomFunctions(Of TFunctionType As IBaseCustomFunction)() As List(Of TFunctionType) Implements ICustomFunctionResolver.GetCustomFunctions
            ' Abstract classes are skipped because they cannot be instantiated; each call creates
            ' new instances.
            Return ExportedTypes.Where(Function(x) GetType(TFunctionType).IsAssignableFrom(x) AndAlso Not x.IsAbstract) _
                                .Select(Function(x) GetCustomFunctionInstance(Of TFunctionType)(x)).ToList
        End Function

        Public Function NormalizeCustomFunctionShortDescription(Of TFunctionType As IBaseCustomFunction)(aShortDescription As String) As String Implements ICustomFunctionResolver.NormalizeCustomFunctionShortDescription
            Return NormalizeShortDescriptionInternal(Of TFunctionType)(aShortDescription)
        End Function

        ''' <summary>
        ''' Fills the caches from the exported classes of type TFunctionType: short description to class, and
        ''' (id, version) to short description for the functions registered by id.
        ''' </summary>
        Private Sub TryPopulateCache(Of TFunctionType As IBaseCustomFunction)()
            ' Every matching exported class is scanned, not only the one being searched for, so a
            ' single pass fills both caches.
            For Each lType In ExportedTypes.Where(Function(x) GetType(TFunctionType).IsAssignableFrom(x))
                For Each lAttribute In GetClassCustomFunctionAttributes(lType)
                    ' Attributes without a short description are skipped entirely, even when they
                    ' carry an id.
                    If String.IsNullOrWhiteSpace(lAttribute.CustomFunctionShortDescription) Then Continue For
                    ' The first class registered for a short description is kept, and later
                    ' duplicates are ignored.
                    If Not mCustomFunctionTypesCache.ContainsKey(lAttribute.CustomFunctionShortDescription) Then
                        mCustomFunctionTypesCache.Add(lAttribute.CustomFunctionShortDescription, lType)
                    End If
                    If lAttribute.CustomFunctionId.HasValue Then
                        ' A missing version is stored as 1, matching the default used for plain
                        ' numeric input.
                        Dim lIdentifier As New CustomFunctionIdentifier With {.CustomFunctionId = lAttribute.CustomFunctionId, .CustomFunctionVersion = If(lAttribute.CustomFunctionVersion, 1D)}
                        If Not mCustomFunctionIdsCache.ContainsKey(lIdentifier) Then
                            mCustomFunctionIdsCache.Add(lIdentifier, lAttribute.CustomFunctionShortDescription)
                        End If
                    End If
                Next
            Next
        End Sub

        Private Class CustomFunctionIdentifier
            Public Property CustomFunctionId As Decimal?
            Public Property CustomFunctionVersion As Decimal?
        End Class

        Private Class CustomFunctionIdentifierComparer
            Implements IEqualityComparer(Of CustomFunctionIdentifier)

            Public Overloads Function Equals(ByVal x As CustomFunctionIdentifier, ByVal y As CustomFunctionIdentifier) As Boolean Implements IEqualityComparer(Of CustomFunctionIdentifier).Equals
                ' Equal only when both ids are set and the same, with x's id nonzero; so an id of
                ' zero or Nothing never equals anything, not even itself.
                If x.CustomFunctionId.HasValue AndAlso x.CustomFunctionId.Value <> 0 _
                AndAlso y.CustomFunctionId.HasValue AndAlso x.CustomFunctionId.Value = y.CustomFunctionId.Value Then
                    ' A missing or zero version counts as 1 on both sides, e.g. version Nothing
                    ' equals version 1.
                    Dim lVersion As Decimal = 1
                    If x.CustomFunctionVersion.HasValue AndAlso x.CustomFunctionVersion.Value <> 0 Then
                        lVersion = x.CustomFunctionVersion.Value
                    End If

                    Dim lOtherVersion As Decimal = 1
                    If y.CustomFunctionVersion.HasValue AndAlso y.CustomFunctionVersion.Value <> 0 Then
                        lOtherVersion = y.CustomFunctionVersion.Value
                    End If

                    If lOtherVersion = lVersion Then
                        Return True
                    End If
                End If

                Return False
            End Function

            Public Overloads Function GetHashCode(ByVal obj As CustomFunctionIdentifier) As Integer Implements IEqualityComparer(Of CustomFunctionIdentifier).GetHashCode
                ' The hash comes from the culture-formatted text of id and version, e.g. "42, 3".
                Return String.Format(RnD.BusinessLayer.EF.Constants.CustomConstants.Culture, "{0}, {1}", obj.CustomFunctionId, obj.CustomFunctionVersion).GetHashCode()
            End Function
        End Class
    End Class
End Namespace
