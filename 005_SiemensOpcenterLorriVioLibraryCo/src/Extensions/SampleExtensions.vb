' Extension helpers for samples: they gather info fields, maintain sample attribute rows
' (RndvScAu) in an RnDConnection context, search a sample's methods, and drop a sample from an
' internal cache. The attribute helpers combine rows queried from the database with rows in the
' set's Local collection, so rows added earlier in the same context but not yet saved are
' included. None of these methods save the context, so the caller must persist the changes.
' ClearFromCache reaches through a chain of non-public fields and quietly does nothing if any step
' fails.
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF
Imports System.Runtime.CompilerServices
Imports System.Runtime.Remoting.Messaging
Imports RnD.API
Imports RnD.Model

Namespace Extensions
    Public Module SampleExtensions

        Public Function GetInfoFields(aSample As ISample) As List(Of IInfoField)

            ' Flattens the fields of every info card into one new list; a null card collection or
            ' null field list is skipped, so the result is empty rather than Nothing.
            Dim lInfoFields As New List(Of IInfoField)
            If aSample.InfoCards IsNot Nothing Then
                For Each lInfoCard As IInfoCard In aSample.InfoCards
                    If lInfoCard.InfoFields IsNot Nothing Then
                        lInfoFields.AddRange(lInfoCard.InfoFields)
                    End If
                Next
            End If
            Return lInfoFields
        End Function

        <Extension()>
        Public Sub AddAttribute(aSample As ISample, aAttributeDefinition As RndvAu, aValue As String, aDatabaseContext As RnDConnection)
            ' The database query cannot see rows added but not yet saved, so the Local rows are
            ' appended too; a saved row that is already loaded then appears twice, which does not
            ' change the maximum.
            Dim lScAuForAttribute = aDatabaseContext.RndvScAu.Where(Function(aScAu) aScAu.SC = aSample.ID).ToList()
            lScAuForAttribute.AddRange(aDatabaseContext.RndvScAu.Local.Where(Function(aScAu) aScAu.SC = aSample.ID).ToList())
            ' The next sequence is the highest existing AUSEQ for this sample plus one, across all
            ' attributes: with sequences 1 and 3 the new row gets 4, and with none it gets 1.
            Dim lSeq As Decimal = If(lScAuForAttribute.Any, lScAuForAttribute.Max(Function(x) x.AUSEQ), 0) + 1
            Dim lScAu As New RndvScAu With {
                .SC = aSample.ID,
                .AUSEQ = lSeq,
                .AU = aAttributeDefinition.AU,
                .AU_VERSION = aAttributeDefinition.VERSION,
                .VALUE = aValue
            }
            ' Add only stages the row in the context; it reaches the database when the caller
            ' saves.
            aDatabaseContext.RndvScAu.Add(lScAu)
        End Sub

        <Extension()>
        Public Sub SetAttributeValue(aSample As ISample, aAu As IAttribute, aValue As String, aDatabaseContext As RnDConnection)
            ' FirstOrDefault on the set queries the database, so a row that exists only in Local
            ' is not found here. In that case, or when no row matches the attribute, version,
            ' sequence and sample, the call silently changes nothing.
            Dim lScAu = aDatabaseContext.RndvScAu.FirstOrDefault(Function(a) a.AU = aAu.ID AndAlso
                                                           a.AU_VERSION = aAu.AttributeVersion AndAlso
                                                           a.AUSEQ = aAu.Sequence AndAlso
                                                           a.SC = aSample.ID)
            If lScAu IsNot Nothing Then
                lScAu.VALUE = aValue
            End If
        End Sub

        <Extension()>
        Public Sub RemoveAttributes(aSample As ISample, aAttributeDefinition As RndvAu, aDatabaseContext As RnDConnection)
            ' This query is deferred; it runs when Any and RemoveRange enumerate it.
            Dim lScAuForAttribute = aDatabaseContext.RndvScAu.Where(Function(aScAu) aScAu.SC = aSample.ID AndAlso
                                                                          aScAu.AU = aAttributeDefinition.AU)
            Dim lScAuForAttributeLocal = aDatabaseContext.RndvScAu.Local.Where(Function(aScAu) aScAu.SC = aSample.ID AndAlso
                                                                          aScAu.AU = aAttributeDefinition.AU).ToList()

            If lScAuForAttribute.Any Then
                aDatabaseContext.RndvScAu.RemoveRange(lScAuForAttribute)
            End If

            ' Rows in Local are removed as well, which also covers rows added in this context but
            ' not yet saved.
            For Each x In lScAuForAttributeLocal
                aDatabaseContext.RndvScAu.Local.Remove(x)
            Next
        End Sub

        ''' <summary>
        ''' Gets the stored and the not yet saved values of the specified attribute for the sample
        ''' </summary>
        ''' <param name="aSample">Sample</param>
        ''' <param name="aAttributeDefinition">Attribute definition</param>
        ''' <param name="aDatabaseContext">Database context</param>
        ''' <returns>List of sample attribute values</returns>
        <Extension()>
        Public Function GetAttributes(aSample As ISample, aAttributeDefinition As RndvAu, aDatabaseContext As RnDConnection) As List(Of RndvScAu)
            Dim lScAus As New List(Of RndvScAu)
            ' The list created on the line above is replaced at once by the database results.
            lScAus = aDatabaseContext.RndvScAu.Where(Function(x) x.SC = aSample.ID AndAlso
                                                                      x.AU = aAttributeDefinition.AU).ToList
            Dim lLocalScAus = aDatabaseContext.RndvScAu.Local.Where(Function(x) x.SC = aSample.ID AndAlso
                                                                            x.AU = aAttributeDefinition.AU).ToList
            ' Except drops local rows that are already in the queried list, so tracked rows are
            ' not duplicated. For example, saved rows A and B plus an unsaved row C give A, B, C.
            lScAus.AddRange(lLocalScAus.Except(lScAus).ToList())
            Return lScAus
        End Function

        <Extension()>
        Public Function AnyMethod(aSample As ISample, aCriteria As Func(Of IMethod, Boolean)) As Boolean
            ' Walks groups, then parameters, then methods. It returns True at the first method
            ' that meets the criteria, skips null or empty levels, and returns False when nothing
            ' matches.
            If aSample.ParameterGroups IsNot Nothing AndAlso aSample.ParameterGroups.Count > 0 Then
                For Each lPg As IParameterGroup In aSample.ParameterGroups
                    If lPg.Parameters IsNot Nothing AndAlso lPg.Parameters.Count > 0 Then
                        For Each lParam As IParameter In lPg.Parameters
                            If lParam.Methods IsNot Nothing AndAlso lParam.Methods.Count > 0 Then
                                If lParam.Methods.Any(aCriteria) Then Return True
                            End If
                        Next
                    End If
                Next
            End If
            Return False
        End Function

        ''' <summary>
        ''' Gets value of attribute Testing Location indicating whether sample has been tested in situ (value "In Situ")
        ''' </summary>
        <Extension()>
        Public Function ScIsInSitu(aSampleId As Decimal, aApi As IAPI, aDatabaseContext As RnDConnection) As Boolean
            Dim isInSitu As Boolean = False
            Dim lTestLocationAu = aApi.GetAttribute("TestingLocation")
            ' Local is checked first, so a value set but not yet saved takes precedence over the
            ' stored one.
            Dim lScAu = aDatabaseContext.RndvScAu.Local.Where(Function(aScAu) aScAu.SC = aSampleId AndAlso aScAu.AU = lTestLocationAu.ID).FirstOrDefault
            If lScAu Is Nothing Then
                lScAu = aDatabaseContext.RndvScAu.Where(Function(aScAu) aScAu.SC = aSampleId AndAlso aScAu.AU = lTestLocationAu.ID).FirstOrDefault
            End If
            If lScAu IsNot Nothing Then
                ' Any value other than exactly "In Situ", or a missing row, gives False.
                If lScAu.VALUE = "In Situ" Then isInSitu = True
            End If
            Return isInSitu
        End Function

        Private Function GetPrivateField(aTarget As Object, aFieldName As String) As Object
            Dim obj As Object = Nothing
            Dim field As Reflection.FieldInfo
            ' Adding these distinct BindingFlags bits combines them into one mask. Because
            ' DeclaredOnly is set, a field inherited from a base type is not found, and the method
            ' then returns Nothing.
            field = aTarget.GetType().GetField(aFieldName, Reflection.BindingFlags.NonPublic + Reflection.BindingFlags.Public + Reflection.BindingFlags.Static + Reflection.BindingFlags.DeclaredOnly + Reflection.BindingFlags.Instance)
            If field IsNot Nothing Then obj = field.GetValue(aTarget)
            Return obj
        End Function

        ''' <summary>
        ''' Clears the realization cache of the Sample object.
        ''' The ApplicationCache technically implements a Most-Recently-Accessed cache. However, we have a 
        ''' problem in that cached objects are connected to a session that just died after execution of rule.
        ''' Values from the cache could therefore be outdated when using it with the current session.
        ''' </summary>
        ''' <param name="aTarget">Sample whose realization cache should be cleared</param>
        ''' <param name="aApi">Current running API object</param>
        <Extension()>
        Public Sub ClearFromCache(aTarget As ISample, aApi As IAPI)
            Try
                ' Each step reads a non-public field of the object before it; if any field is
                ' missing, Nothing ends the chain with no effect.
                Dim lSession As Object = GetPrivateField(aApi.CustomizationSession, "mSession")
                If lSession IsNot Nothing Then
                    Dim lCache = GetPrivateField(lSession, "mCache")
                    If lCache IsNot Nothing Then
                        Dim lSampleCache = GetPrivateField(lCache, "_CustomisationSample")
                        If lSampleCache IsNot Nothing Then
                            ' If the field holds a different type, CType throws, and the empty
                            ' Catch below swallows the exception.
                            Dim lDictionary As Dictionary(Of Decimal, ISample) = CType(lSampleCache, Dictionary(Of Decimal, ISample))
                            ' Removing the entry keyed by the sample ID means a later cache lookup
                            ' cannot return the instance tied to the old session.
                            If lDictionary.ContainsKey(aTarget.ID) Then lDictionary.Remove(aTarget.ID)
                        End If
                    End If
                End If
            Catch ex As Exception
                'Intentionally left empty; just do nothing if we encounter reflection problems
            End Try
        End Sub

    End Module
End Namespace
