' Resolves one step of a substitution template against a row object. Evaluate records the database
' connection and hands the text before the first "[" to a subclass's EvaluateObject, which then
' calls the protected helpers here. The helpers read a template's bracket parts, a quoted short
' description and an optional integer index, through GetShortDescription and GetIndex. With these
' they pick attributes, info cards or info fields of the current object, or one row of a
' collection ordered by the subclass's OrderByChildList key. DatabaseContext is the shared state:
' attribute and info card lookups query it or pass it to providers from the substitution context
' factory, so Evaluate has to run before them. Missing matches and out-of-range indexes yield
' Nothing, and exceptions in property extraction, attribute lookups and info field lookups are
' logged and also give Nothing.
Imports System.Linq.Expressions
Imports PostSharp.Patterns.Contracts
Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace SubstitutionEvaluators.PropertyEvaluators
    Public MustInherit Class BasePropertyEvaluator
#Region "Fields "
        ''' <summary>
        ''' Shared logger; every subclass logs under the base class's type, since the type is fixed
        ''' here rather than taken from the running instance.
        ''' </summary>
        Protected Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(BasePropertyEvaluator))

        ''' <summary>
        ''' Splits templates into parts and tells whether a template contains a property access
        ''' operator; GetShortDescription, GetIndex and the info field lookup all go through it.
        ''' </summary>
        Private ReadOnly mSubstitutionEvaluatorHelper As New SubstitutionEvaluatorHelper
#End Region

#Region "Properties"
        ''' <summary>
        ''' Assigned by each Evaluate call and read by the attribute and info card lookups, which
        ''' therefore depend on Evaluate having run on this instance first.
        ''' </summary>
        Protected Property DatabaseContext As RnDConnection

        ''' <summary>
        ''' Collection names accepted by EvaluateCollectionIndex; only the keys are read in this
        ''' class, so a bare name such as Samples lets the whole collection pass through.
        ''' </summary>
        Public Property PropertyMap As New Dictionary(Of String, String) From {
            {"Requests", "Request"},
            {"Samples", "Sample"},
            {"ParameterGroups", "ParameterGroup"},
            {"Parameters", "Parameter"},
            {"Methods", "Method"}
        }
#End Region
#Region "Methods"

#Region "Public methods"

        ''' <summary>
        ''' Stores the connection for later helper calls, then dispatches on the text before the
        ''' first "[": for Samples[1].Name that is Samples, and a template without "[" is passed
        ''' whole. The full template goes along too, so the subclass can still read its brackets.
        ''' </summary>
        Public Function Evaluate(<Template> ByVal aTemplate As String, <Row> ByVal aContext As Object, <Required> ByVal aDatabaseContext As RnDConnection, ByVal aSubsContextFactory As ISubstitutionContextFactory) As Object
            DatabaseContext = aDatabaseContext

            Dim tTemplate As String = aTemplate.Split(New Char() {"["c}).First()

            Return EvaluateObject(aContext, tTemplate, aTemplate, aSubsContextFactory)
        End Function

        ''' <summary>
        ''' Implemented per context type; receives the row, the name before the first "[", the full
        ''' template and the factory, and returns the resolved value or Nothing.
        ''' </summary>
        Public MustOverride Function EvaluateObject(<Row> ByVal aContext As Object, <Template> ByVal aPropertyName As String, <Template> ByVal aTemplate As String, ByVal aSubsContextFactory As ISubstitutionContextFactory) As Object

#End Region

#Region "Protected Methods "
        ''' <summary>
        ''' Returns the quoted short description of the first template part, or Nothing when there
        ''' is none or the part splits into more than three pieces on "[". For a first part such as
        ''' Attribute["Color"][1] the pieces are Attribute, "Color"] and 1]; the quoted piece is
        ''' trimmed of "]" and then of quotes, giving Color. If several pieces carry quotes, the
        ''' last one wins.
        ''' </summary>
        Protected Function GetShortDescription(<Template> ByVal aTemplate As String) As String
            Dim tTemplateParts As String() = mSubstitutionEvaluatorHelper.GetSplittedPartsOfTemplate(aTemplate).First().Split(New Char() {"["c})
            Dim tPropertyName As String = tTemplateParts.First()

            Dim tDescription As String = Nothing
            ' Three pieces allow the name, one quoted description and one index; anything deeper
            ' is rejected.
            If (tTemplateParts.Count > 3) Then
                Return Nothing
            End If

            If (tTemplateParts.Count > 1) Then
                For Each tPart As String In tTemplateParts
                    If (tPart.Contains(ControlChars.Quote)) Then
                        tDescription = tPart.Trim(New Char() {"]"c}).Trim(New Char() {""""c})
                    End If
                Next
            End If

            Return tDescription
        End Function

        ''' <summary>
        ''' Returns the index that follows the quoted description: -1 when none is given, -2 when
        ''' the part is malformed, otherwise the parsed integer. For a first part
        ''' Attribute["Color"][1] the pieces after the name are "Color"] and 1]; the quoted one is
        ''' skipped and 1] trims to 1. With only one piece after the name, as in Attribute["Color"]
        ''' or X[2], the loop is skipped and -1 comes back, so an index counts only alongside a
        ''' description.
        ''' </summary>
        Protected Function GetIndex(<Template> ByVal aTemplate As String) As Integer
            Dim tTemplateParts As List(Of String) = mSubstitutionEvaluatorHelper.GetSplittedPartsOfTemplate(aTemplate).First().Split(New Char() {"["c}).ToList()
            Dim tPropertyName As String = tTemplateParts.First()

            Dim tIndex As Integer = -1

            ' Same depth limit as GetShortDescription; -2 makes every caller here return Nothing.
            If (tTemplateParts.Count > 3) Then
                Return -2
            End If

            tTemplateParts.RemoveAt(0)

            If (tTemplateParts.Count > 1) Then
                For Each tPart As String In tTemplateParts
                    ' AndAlso keeps quoted pieces away from TryParse; any other piece must be an
                    ' integer. A negative one such as -3 parses, but callers only act on -1 or
                    ' values of zero and up, so it gives Nothing.
                    If (Not tPart.Contains(ControlChars.Quote) AndAlso Not Integer.TryParse(tPart.Trim(New Char() {"]"c}), tIndex)) Then
                        Return -2
                    End If
                Next
            End If

            Return tIndex
        End Function

        ''' <summary>
        ''' Looks up an extraction function by property name in a dictionary passed untyped, which
        ''' must really be a Dictionary(Of String, Func(Of T, String, ISubstitutionContextFactory,
        ''' Object)) for the cast to succeed, and applies it to the object with the template and
        ''' factory. A null object or an unknown key gives Nothing.
        ''' </summary>
        Protected Function GetPropertyValue(Of T As IBaseDTO)(ByVal aObject As Object, ByVal aKey As String, ByVal aDictionary As Object, <Template> ByVal aTemplate As String, ByVal aSubsContextFactory As ISubstitutionContextFactory) As Object
            Dim tObjectFullDTO As T = CType(aObject, T)
            Dim tDictionary As Dictionary(Of String, Func(Of T, String, ISubstitutionContextFactory, Object)) = CType(aDictionary, Dictionary(Of String, Func(Of T, String, ISubstitutionContextFactory, Object)))

            If tObjectFullDTO Is Nothing Then
                Return Nothing
            ElseIf Not tDictionary.Keys.Contains(aKey) Then
                Return Nothing
            End If

            Dim tResult As Object
            Dim tExtractionFunc As Func(Of T, String, ISubstitutionContextFactory, Object) = tDictionary(aKey)
            ' Any exception from the extractor is logged with the key and the object's runtime
            ' type and becomes Nothing, so the caller sees no exception from here.
            Try
                tResult = tExtractionFunc.Invoke(tObjectFullDTO, aTemplate, aSubsContextFactory)
            Catch tException As Exception
                Log.Error($"Property with name '{aKey}' is not available in the context of '{tObjectFullDTO.GetType().Name}'. ")
                tResult = Nothing
            End Try

            Return tResult
        End Function

        ''' <summary>
        ''' Picks one row of a collection by the index in the template's first dotted segment, or
        ''' passes the whole collection through. For Samples[1].Name the segment is Samples[1], its
        ''' last "[" piece trims to 1, and the row at position 1 of the ordering is returned. A bare
        ''' Samples fails to parse and, being a PropertyMap key, returns the collection itself; an
        ''' out-of-range Samples[5] is not a key and gives Nothing.
        ''' </summary>
        Protected Function EvaluateCollectionIndex(Of T)(<Template> ByVal aTemplate As String, <Row> ByVal aContext As Object) As Object
            Dim tRows As IEnumerable(Of T) = CType(aContext, IEnumerable(Of T))
            Dim tTemplateContent As String = aTemplate.Split("."c).First()
            Dim tIndex As Integer = -1
            Dim tIsValid As Boolean = Integer.TryParse(tTemplateContent.Split("["c).Last().Trim("]"c), tIndex)

            'If we get any index in template like Requests[0] (index 0) or Method[2] (index 2) we should propagate the context (this is a listing substitution): 
            If (tIndex >= 0 AndAlso tIndex < tRows.Count) AndAlso (tIsValid) Then
                Try
                    ' OrderBy is deferred, so the subclass's key function only runs when the
                    ' element is read, which happens inside this Try.
                    Return tRows.OrderBy(Function(x) OrderByChildList(x))(tIndex)         'This method returns the item that is in the 'tIndex' position from the IEnumerable collection
                Catch tNotImplemented As NotImplementedException
                    ' A subclass that throws NotImplementedException from OrderByChildList gets
                    ' indexing in the collection's own order.
                    Return tRows(tIndex) 'Invoked code is not yet implemented, sorting by position is not defined for T types 
                End Try

            Else
                If (PropertyMap.ContainsKey(tTemplateContent)) Then
                    Return aContext
                Else
                    Return Nothing
                End If
            End If
        End Function

        ''' <summary>
        ''' Resolves an attribute value of the current object by quoted short description. With
        ''' attributes Color=red and Color=blue, no index gives red, index 1 gives blue and index 2
        ''' gives Nothing; the value is returned, not the attribute object.
        ''' </summary>
        Protected Function EvaluateCurrentExpressionAsAttribute(<Template> ByVal aTemplate As String, <Row> ByVal aContext As IHasAttributes, ByVal aSubsContextFactory As ISubstitutionContextFactory, ByVal aParentObjectType As ObjectType) As Object
            'config of [[Attribute[]]] substitution
            If aTemplate.Split(ControlChars.Quote).Count() < 2 Then
                ' Splitting on quotes gives fewer than two pieces only when the template has no
                ' quote, so no short description can be present.
                Return Nothing
            End If

            Dim tCurrentContext As IHasAttributes = aContext
            Dim tShortDescription As String = GetShortDescription(aTemplate)

            If (Not String.IsNullOrEmpty(tShortDescription)) Then
                Try
                    ' Attributes are fetched through the provider only when the context has none
                    ' with this short description. The result is added to the context object's list,
                    ' so later lookups on it reuse that list.
                    If aSubsContextFactory IsNot Nothing AndAlso Not tCurrentContext.Attributes.Any(Function(x) x.ShortDescription.Equals(tShortDescription)) Then ' load attributes 
                        ' The provider receives the DatabaseContext set by Evaluate and the parent
                        ' object type given by the caller.
                        tCurrentContext.Attributes = tCurrentContext.Attributes.Concat(aSubsContextFactory.GetAttributesProvider(DatabaseContext).GetAttributesByShortDescription(tCurrentContext, aParentObjectType, tShortDescription)).ToList()
                    End If

                    Dim tAttributeList As List(Of AttributeDTO) = tCurrentContext.Attributes.Where(Function(x) x.ShortDescription.Equals(tShortDescription)).ToList()

                    If tAttributeList IsNot Nothing AndAlso tAttributeList.Count > 0 Then
                        ' -1 means no index was given and selects the first match; -2 or any other
                        ' negative value falls to the last branch and gives Nothing.
                        Dim tIndex As Integer = GetIndex(aTemplate)

                        If tAttributeList.Count <= tIndex Then
                            Return Nothing
                        ElseIf tIndex >= 0 Then
                            Return tAttributeList(tIndex).Value
                        ElseIf tIndex = -1 Then                       'List of sd, not indexed
                            Return tAttributeList.First().Value
                        Else
                            Return Nothing
                        End If
                    Else
                        Return Nothing
                    End If

                Catch ex As Exception
                    ' Any failure inside, such as a provider error or an attribute with a null
                    ' ShortDescription, is logged with the description and context type and yields
                    ' Nothing.
                    Log.Error($"Attribute with short description '{tShortDescription}' is not available in the context of '{tCurrentContext.GetType().Name}'.")
                    Return Nothing
                End Try
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Resolves an info card of a request, sample, specification, scheduler event or plate by
        ''' quoted short description. T must be exactly one of those five types, compared with
        ''' GetType equality; any other T leaves the selection empty and returns Nothing. The card
        ''' object itself is returned. There is no Try block here, so query or provider errors reach
        ''' the caller.
        ''' </summary>
        Protected Function EvaluateCurrentExpressionAsInfoCards(Of T)(<Template> ByVal aTemplate As String, ByVal aContext As Object, ByVal aContextFactory As ISubstitutionContextFactory) As Object
            If aTemplate.Split(ControlChars.Quote).Count() < 2 Then
                Return Nothing
            End If

            Dim tShortDescription As String = GetShortDescription(aTemplate)

            Dim tSelectedInfoCards As New List(Of InfoCardFullDTO)

            ' The link view rows matching the description and the request ID name card IDs, which
            ' are matched against the cards already loaded on the context; a null InfoCards counts
            ' as empty. The context's ID must have a value, because .Value is read in the query.
            If GetType(T) = GetType(RequestFullDTO) Then
                Dim tRqFullCtx As RequestFullDTO = CType(aContext, RequestFullDTO)
                Dim tInfoCardsList As List(Of InfoCardFullDTO)
                If tRqFullCtx.InfoCards Is Nothing Then
                    tInfoCardsList = New List(Of InfoCardFullDTO)
                Else
                    tInfoCardsList = tRqFullCtx.InfoCards.ToList()
                End If

                If (Not String.IsNullOrEmpty(tShortDescription)) Then
                    ' Count runs the query once and the For Each runs it again; each link row adds
                    ' every loaded card with the same ID.
                    Dim tInfoCards As IQueryable(Of RndvRqIc) = DatabaseContext.RndvRqIc.Where(Function(x) x.IC_SHORT_DESC = tShortDescription AndAlso x.RQ = tRqFullCtx.ID.Value)
                    If tInfoCards IsNot Nothing AndAlso tInfoCards.Count > 0 Then
                        For Each tInfoCard As RndvRqIc In tInfoCards
                            tSelectedInfoCards.AddRange(tInfoCardsList.Where(Function(aInfoCard) aInfoCard.ID.Value = tInfoCard.IC))
                        Next
                    End If

                    'Fallback for updating infocards by shortdesc 
                    If aContextFactory IsNot Nothing Then
                        ' The provider also receives the cards selected so far, and its result is
                        ' appended; with no factory only cards already loaded on the context can
                        ' match.
                        tSelectedInfoCards.AddRange(aContextFactory.GetInfoCardProvider(DatabaseContext).GetInfoCardsByShortDescription(ObjectType.Request, tRqFullCtx.ID, Nothing, tShortDescription, tSelectedInfoCards))
                    End If
                End If
            End If

            ' Same steps for samples, keyed on the sample ID.
            If GetType(T) = GetType(SampleFullDTO) Then
                Dim sampleFullCtx As SampleFullDTO = CType(aContext, SampleFullDTO)
                Dim tInfoCardsList As List(Of InfoCardFullDTO)
                If sampleFullCtx.InfoCards Is Nothing Then
                    tInfoCardsList = New List(Of InfoCardFullDTO)
                Else
                    tInfoCardsList = sampleFullCtx.InfoCards.ToList()
                End If

                If (Not String.IsNullOrEmpty(tShortDescription)) Then
                    Dim tInfoCards As IQueryable(Of RndvScIc) = DatabaseContext.RndvScIc.Where(Function(x) x.IC_SHORT_DESC = tShortDescription AndAlso x.SC = sampleFullCtx.ID.Value)
                    If tInfoCards IsNot Nothing AndAlso tInfoCards.Count > 0 Then
                        For Each tInfoCard As RndvScIc In tInfoCards
                            tSelectedInfoCards.AddRange(tInfoCardsList.Where(Function(aInfoCard) aInfoCard.ID.Value = tInfoCard.IC))
                        Next
                    End If

                    'Fallback for updating infocards by shortdesc
                    If aContextFactory IsNot Nothing Then
                        tSelectedInfoCards.AddRange(aContextFactory.GetInfoCardProvider(DatabaseContext).GetInfoCardsByShortDescription(ObjectType.Sample, sampleFullCtx.ID, Nothing, tShortDescription, tSelectedInfoCards))
                    End If
                End If
            End If

            ' Specifications are matched on both ID and version, so the context must carry a
            ' Version value too; the version is also passed to the provider.
            If GetType(T) = GetType(SpecificationFullDTO) Then
                Dim spFullCtx As SpecificationFullDTO = CType(aContext, SpecificationFullDTO)
                Dim tInfoCardsList As List(Of InfoCardFullDTO)
                If spFullCtx.InfoCards Is Nothing Then
                    tInfoCardsList = New List(Of InfoCardFullDTO)
                Else
                    tInfoCardsList = spFullCtx.InfoCards.ToList()
                End If

                If (Not String.IsNullOrEmpty(tShortDescription)) Then
                    Dim tInfoCards As IQueryable(Of RndvSpIc) = DatabaseContext.RndvSpIc.Where(Function(x) x.IC_SHORT_DESC = tShortDescription AndAlso x.SP = spFullCtx.ID.Value AndAlso x.SP_VERSION = spFullCtx.Version.Value)
                    If tInfoCards IsNot Nothing AndAlso tInfoCards.Count > 0 Then
                        For Each tInfoCard As RndvSpIc In tInfoCards
                            tSelectedInfoCards.AddRange(tInfoCardsList.Where(Function(aInfoCard) aInfoCard.ID.Value = tInfoCard.IC))
                        Next
                    End If

                    'Fallback for updating infocards by shortdesc
                    If aContextFactory IsNot Nothing Then
                        tSelectedInfoCards.AddRange(aContextFactory.GetInfoCardProvider(DatabaseContext).GetInfoCardsByShortDescription(ObjectType.Specification, spFullCtx.ID, spFullCtx.Version, tShortDescription, tSelectedInfoCards))
                    End If
                End If
            End If

            ' Same steps for scheduler events, keyed on the event ID.
            If GetType(T) = GetType(SchedulerEventFullDTO) Then
                Dim tEvFullCtx As SchedulerEventFullDTO = CType(aContext, SchedulerEventFullDTO)
                Dim tInfoCardsList As List(Of InfoCardFullDTO)
                If tEvFullCtx.InfoCards Is Nothing Then
                    tInfoCardsList = New List(Of InfoCardFullDTO)
                Else
                    tInfoCardsList = tEvFullCtx.InfoCards.ToList()
                End If

                If (Not String.IsNullOrEmpty(tShortDescription)) Then
                    Dim tInfoCards As IQueryable(Of RndvSchEvIc) = DatabaseContext.RndvSchEvIc.Where(Function(x) x.IC_SHORT_DESC = tShortDescription AndAlso x.EV = tEvFullCtx.ID.Value)
                    If tInfoCards IsNot Nothing AndAlso tInfoCards.Count > 0 Then
                        For Each tInfoCard As RndvSchEvIc In tInfoCards
                            tSelectedInfoCards.AddRange(tInfoCardsList.Where(Function(aInfoCard) aInfoCard.ID.Value = tInfoCard.IC))
                        Next
                    End If

                    'Fallback for updating infocards by shortdesc
                    If aContextFactory IsNot Nothing Then
                        tSelectedInfoCards.AddRange(aContextFactory.GetInfoCardProvider(DatabaseContext).GetInfoCardsByShortDescription(ObjectType.SchedulerEvent, tEvFullCtx.ID, Nothing, tShortDescription, tSelectedInfoCards))
                    End If
                End If
            End If

            ' Same steps for plates, keyed on the plate ID.
            If GetType(T) = GetType(PlateFullDTO) Then
                Dim pltFullCtx As PlateFullDTO = CType(aContext, PlateFullDTO)
                Dim tInfoCardsList As List(Of InfoCardFullDTO)
                If pltFullCtx.InfoCards Is Nothing Then
                    tInfoCardsList = New List(Of InfoCardFullDTO)
                Else
                    tInfoCardsList = pltFullCtx.InfoCards.ToList()
                End If

                If (Not String.IsNullOrEmpty(tShortDescription)) Then
                    Dim tInfoCards As IQueryable(Of RndvPlIc) = DatabaseContext.RndvPlIc.Where(Function(x) x.IC_SHORT_DESC = tShortDescription AndAlso x.PL = pltFullCtx.ID.Value)
                    If tInfoCards IsNot Nothing AndAlso tInfoCards.Count > 0 Then
                        For Each tInfoCard As RndvPlIc In tInfoCards
                            tSelectedInfoCards.AddRange(tInfoCardsList.Where(Function(aInfoCard) aInfoCard.ID.Value = tInfoCard.IC))
                        Next
                    End If

                    'Fallback for updating infocards by shortdesc
                    If aContextFactory IsNot Nothing Then
                        tSelectedInfoCards.AddRange(aContextFactory.GetInfoCardProvider(DatabaseContext).GetInfoCardsByShortDescription(ObjectType.Plate, pltFullCtx.ID, Nothing, tShortDescription, tSelectedInfoCards))
                    End If
                End If
            End If

            ' The index in the template therefore counts positions in node order, not in the order
            ' the cards were found.
            tSelectedInfoCards = tSelectedInfoCards.OrderBy(Function(x) x.InfoCardNodeNumber).ToList()          'selected infocards ordered by node number

            If tSelectedInfoCards.Count > 0 Then
                ' For selected cards at node numbers 3 and 7, index 1 returns the card at node 7,
                ' while no index returns the one at node 3.
                Dim tIndex As Integer = GetIndex(aTemplate)

                If tSelectedInfoCards.Count <= tIndex Then
                    Return Nothing
                ElseIf tIndex >= 0 Then
                    Return tSelectedInfoCards(tIndex)
                ElseIf tIndex = -1 Then            'if info[["Info"]] -> we return first
                    Return tSelectedInfoCards.First()
                Else
                    Return Nothing
                End If
            Else        'no cards
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Resolves an info field from a given list by quoted short description. Whether the field
        ''' object or only its InfoFieldValue comes back depends on whether the template continues
        ''' with a property access, so a following step can read other members of the field.
        ''' </summary>
        Protected Function EvaluateCurrentExpressionAsInfoFields(<Template> ByVal aTemplate As String, ByVal aContext As List(Of InfoFieldFullDTO), ByVal aSubsContextFactory As ISubstitutionContextFactory) As Object
            If aTemplate.Split(ControlChars.Quote).Count() < 2 Then
                Return Nothing
            End If

            Dim tShortDescription As String = GetShortDescription(aTemplate)

            Dim tSelectedInfoFields As List(Of InfoFieldFullDTO) = aContext

            If (Not String.IsNullOrEmpty(tShortDescription)) Then
                Try
                    ' A null list or a null ShortDescription throws, and the exception is caught
                    ' below, logged and gives Nothing.
                    tSelectedInfoFields = tSelectedInfoFields.Where(Function(x) x.ShortDescription.Equals(tShortDescription)).ToList()
                    ' Sorting after filtering makes the index count positions among the matching
                    ' fields in node order.
                    tSelectedInfoFields = tSelectedInfoFields.OrderBy(Function(x) x.InfoFieldNodeNumber).ToList()
                    If tSelectedInfoFields IsNot Nothing AndAlso tSelectedInfoFields.Count > 0 Then
                        ' Same index rules as the attribute lookup: -1 picks the first match, and
                        ' -2 or other negatives give Nothing.
                        Dim tIndex As Integer = GetIndex(aTemplate)

                        If tSelectedInfoFields.Count <= tIndex Then
                            Return Nothing              ' we received index greater than the number of items
                        ElseIf tIndex >= 0 Then
                            If mSubstitutionEvaluatorHelper.IsTemplateContainsPropertyAccessOperator(aTemplate) Then                'we check if template is like info[[SD]].Value 
                                Return tSelectedInfoFields(tIndex)
                            Else
                                Return tSelectedInfoFields(tIndex).InfoFieldValue
                            End If
                        ElseIf tIndex = -1 Then            'if info[["SD"]].Value -> we return FullDTO; if info[["SD"]] -> we return infofield value
                            ' As in the indexed branch, the helper decides whether the template
                            ' has a property access operator.
                            If mSubstitutionEvaluatorHelper.IsTemplateContainsPropertyAccessOperator(aTemplate) Then
                                Return tSelectedInfoFields.First()
                            Else
                                Return tSelectedInfoFields.First().InfoFieldValue
                            End If

                        Else
                            Return Nothing
                        End If
                    Else        'no single infofield returned
                        Return Nothing
                    End If

                Catch ex As Exception
                    Log.Error($"Info field with short description '{tShortDescription}' is not available in the given context.")
                    Return Nothing
                End Try
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Flattens the info fields of all given cards into one list, the shape
        ''' EvaluateCurrentExpressionAsInfoFields takes; Nothing or an empty sequence gives an empty
        ''' list.
        ''' </summary>
        Protected Function GetInfoFields(ByVal aInfoCards As IEnumerable(Of InfoCardFullDTO)) As List(Of InfoFieldFullDTO)
            Dim tInfoFields As New List(Of InfoFieldFullDTO)

            If aInfoCards IsNot Nothing AndAlso aInfoCards.Count > 0 Then
                For Each tInfoCard As InfoCardFullDTO In aInfoCards
                    tInfoFields.AddRange(tInfoCard.InfoFields)
                Next
            End If

            ' OrderBy is stable, so fields with equal node numbers keep the order of their cards.
            tInfoFields = tInfoFields.OrderBy(Function(x) x.InfoFieldNodeNumber).ToList()          'selected infofields ordered by node number

            Return tInfoFields
        End Function
#End Region

#Region "Abstract methods"

        ''' <summary>
        ''' Sort key for EvaluateCollectionIndex; throwing NotImplementedException makes that method
        ''' index rows in their original order.
        ''' </summary>
        Public MustOverride Function OrderByChildList(ByVal aContext As Object) As Decimal
#End Region

#End Region
    End Class
End Namespace
