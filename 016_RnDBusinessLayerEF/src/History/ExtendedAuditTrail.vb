' Builds per-property audit rows for Entity Framework entities that are being updated, next to a
' standard audit record the caller already holds. For a modified entry, the property names the
' change tracker flags as modified are filtered: names ending "_COMPUTED" or starting "HASH_" are
' skipped when the session language id is 1, and so are properties marked IgnoreTrack. Old and
' current values are then turned into display text, and one row of the type named by the auditable
' entity's HistoryDetailsAttribute is created for each property whose text changed.
' StandardAuditIsNeeded applies a similar filter to decide whether a modified entry needs auditing
' at all. Each row copies the sequence values of the standard record and the primary keys of the
' audited entity or of its parent.
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Infrastructure
Imports System.Globalization
Imports System.Reflection
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.History
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF.MetaData

Namespace History

    ''' <summary>
    ''' Uses the session's Context both for the change tracker's ObjectStateManager and for the
    ''' lookup sets that turn codes into descriptions.
    ''' </summary>
    Public Class ExtendedAuditTrail
        Inherits BusinessObject

        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        <License()>
        Public Function GetExtendedAuditTrail(aDbEntityEntry As DbEntityEntry, aHistoryInstance As IStandardAuditEntity) As List(Of IExtendedAuditEntity)
            ' Only updates yield detail rows; added, deleted and other states return Nothing
            ' rather than an empty list, so callers must check for Nothing.
            If aDbEntityEntry.State = EntityState.Modified Then
                Return GetUpdateHistoryTrail(aDbEntityEntry, aHistoryInstance)
            End If
            Return Nothing
        End Function

        Public Function StandardAuditIsNeeded(aDbEntityEntry As DbEntityEntry) As Boolean
            ' Any state other than Modified, such as Added or Deleted, always needs a standard
            ' audit.
            If Not aDbEntityEntry.State = EntityState.Modified Then
                Return True
            End If

            ' If no property is flagged modified, the loop never runs and the result is False.
            Dim lProperties = Session.Context.AsObjectContext().ObjectStateManager.GetObjectStateEntry(aDbEntityEntry.Entity).GetModifiedProperties()

            'Check whether there are modified properties in the db entity entry, which are not marked to be ignored for audit. If there is at least one, then standard audit is required
            For Each lProperty In lProperties
                ' Unlike GetUpdateHistoryTrail, this filter does not skip "HASH_" names, so a
                ' change to such a property alone still returns True unless it carries
                ' IgnoreTrack.
                If Session.LanguageId = 1 AndAlso lProperty.EndsWith("_COMPUTED") Then Continue For

                ' GetObjectType maps a proxy type to the mapped entity type so attributes declared
                ' on the entity class are found; NonPublic lets non-public mapped properties be
                ' found too.
                Dim lPropertyInfo = ObjectContext.GetObjectType(aDbEntityEntry.Entity.GetType).GetProperty(lProperty, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)

                ' The first tracked property decides: with language 1 and modified {NAME,
                ' NOTE_COMPUTED}, NAME makes the result True.
                If Not lPropertyInfo.GetCustomAttributes(GetType(IgnoreTrackAttribute), True).Any Then
                    Return True
                End If
            Next
            Return False
        End Function

        Private Function GetUpdateHistoryTrail(aDbEntityEntry As DbEntityEntry, aHistoryInstance As IStandardAuditEntity) As List(Of IExtendedAuditEntity)
            Dim lResult As New List(Of IExtendedAuditEntity)
            Dim lTargetEntity = TryCast(aDbEntityEntry.Entity, IHasAuditableEntity).AuditableEntity

            ' The entity must expose an AuditableEntity; a Nothing value is reported as a
            ' BusinessException built from the translated EntityNotAuditable message.
            If lTargetEntity Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("EntityNotAuditable"), (aDbEntityEntry.Entity).ToString()))

            ' With no HistoryDetailsAttribute there is no extended audit and Nothing is returned;
            ' SingleOrDefault throws if more than one is declared.
            Dim lAuditAttribute = lTargetEntity.GetType().GetCustomAttributes().OfType(Of HistoryDetailsAttribute).SingleOrDefault
            If lAuditAttribute Is Nothing Then
                Return Nothing
            End If

            ' Stores the detail table's type name in the standard record so it points to where the
            ' detail rows live.
            aHistoryInstance.DETAILS = lAuditAttribute.HistoryTableType.Name

            Dim lObjectStateEntry = Session.Context.AsObjectContext().ObjectStateManager.GetObjectStateEntry(aDbEntityEntry.Entity)
            Dim lModifiedProperties = lObjectStateEntry.GetModifiedProperties()

            For Each lProperty In lModifiedProperties
                If Session.LanguageId = 1 AndAlso (lProperty.EndsWith("_COMPUTED") OrElse lProperty.StartsWith("HASH_")) Then Continue For
                Dim lEntityType = ObjectContext.GetObjectType(aDbEntityEntry.Entity.GetType)
                Dim lPropertyInfo = lEntityType.GetProperty(lProperty, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)

                If Not lPropertyInfo.GetCustomAttributes(GetType(IgnoreTrackAttribute), True).Any Then
                    Dim lCurrentValue = DirectCast(lObjectStateEntry.CurrentValues, DbUpdatableDataRecord).GetValue(DirectCast(lObjectStateEntry.CurrentValues, DbUpdatableDataRecord).GetOrdinal(lProperty))
                    Dim lOriginalValue = lObjectStateEntry.OriginalValues.GetValue(lObjectStateEntry.OriginalValues.GetOrdinal(lProperty))

                    ' SS holds a decimal status code; both sides become the matching RndvSs
                    ' description, or a single space when none is found, and an original code of
                    ' 1000000 is shown as "System".
                    If lPropertyInfo.Name.Equals("SS") Then
                        Dim lcurrentvaluetext As Decimal = Decimal.Parse(lCurrentValue.ToString())
                        Dim loldvaluetext As Decimal = Decimal.Parse(lOriginalValue.ToString())

                        'new value
                        Dim lNewStatus As RndvSs = Session.Context.RndvSs.FindFast(Session.Context, lcurrentvaluetext)
                        lCurrentValue = If(lNewStatus IsNot Nothing, lNewStatus.DESCRIPTION, " ")

                        'old value
                        If loldvaluetext.Equals(1000000D) Then
                            lOriginalValue = "System"
                        Else
                            Dim lOldStatus As RndvSs = Session.Context.RndvSs.FindFast(Session.Context, loldvaluetext)
                            lOriginalValue = If(lOldStatus IsNot Nothing, lOldStatus.DESCRIPTION, " ")
                        End If

                    ElseIf lEntityType = New RndvSpIi().GetType() Or lEntityType = New RndvScIi().GetType() Or lEntityType = New RndvRqIi().GetType() _
                        Or lEntityType = New RndvWsIi().GetType() Or lEntityType = New RndvPlIi().GetType() Then
                        ' For the five document list-view entity types, both values pass through
                        ' ExtendedAuditTrailForDocumentListView, which rewrites list-box codes as
                        ' text.
                        lCurrentValue = ExtendedAuditTrailForDocumentListView(lEntityType, aDbEntityEntry, lCurrentValue)
                        lOriginalValue = ExtendedAuditTrailForDocumentListView(lEntityType, aDbEntityEntry, lOriginalValue)
                    End If
                    ' DateTimeOffset values use the round-trip "o" format so the offset is kept in
                    ' the comparison and in the stored text.
                    If TypeOf lCurrentValue Is DateTimeOffset Then
                        lCurrentValue = CType(lCurrentValue, DateTimeOffset).ToString("o", CustomConstants.Culture)
                    End If
                    If TypeOf lOriginalValue Is DateTimeOffset Then
                        lOriginalValue = CType(lOriginalValue, DateTimeOffset).ToString("o", CustomConstants.Culture)
                    End If
                    ' A row is written only when the texts differ, except that an empty original
                    ' with a whitespace-only new value is ignored: "" to " " is skipped, while "a"
                    ' to "a " is recorded.
                    If Not lOriginalValue.ToString().Equals(lCurrentValue.ToString()) AndAlso (Not lOriginalValue.ToString().Length = 0 OrElse Not lOriginalValue.ToString().Trim().Equals(lCurrentValue.ToString().Trim())) Then
                        Dim lExtendendAuditRecord As IExtendedAuditEntity = GetExtendedAuditEntry(lTargetEntity, lAuditAttribute)

                        If lExtendendAuditRecord Is Nothing Then
                            Return Nothing
                        Else
                            Dim lTargetInstance = aDbEntityEntry.Entity

                            ' For complex auditable entities the keys come from ParentEntity, so
                            ' detail rows attach to the parent's record.
                            If TypeOf lTargetEntity Is IComplexAuditableEntity Then
                                EntityMetaData.MapPrimaryKeys(CType(CType(lTargetEntity, IComplexAuditableEntity).ParentEntity, IEntity), CType(lExtendendAuditRecord, IEntity))
                            Else
                                EntityMetaData.MapPrimaryKeys(CType(lTargetEntity, IEntity), CType(lExtendendAuditRecord, IEntity))
                            End If


                            ' These link each detail row to the standard record passed in, so that
                            ' record's TR_SEQ and EV_SEQ must be set before this call.
                            lExtendendAuditRecord.TR_SEQ = aHistoryInstance.TR_SEQ
                            lExtendendAuditRecord.EV_SEQ = aHistoryInstance.EV_SEQ
                            lExtendendAuditRecord.PROPERTY = lProperty
                            lExtendendAuditRecord.OLD_VALUE = lOriginalValue.ToString()
                            lExtendendAuditRecord.NEW_VALUE = lCurrentValue.ToString()
                            ' Decimal values are formatted again with CustomConstants.Culture,
                            ' replacing the text ToString gave above.
                            If TypeOf (lCurrentValue) Is Decimal Then
                                Dim decimalvalue = Convert.ToDecimal(lCurrentValue, CultureInfo.InvariantCulture)
                                Dim stringvalue = decimalvalue.ToString(CustomConstants.Culture)
                                lExtendendAuditRecord.NEW_VALUE = stringvalue
                            End If
                            If TypeOf (lOriginalValue) Is Decimal Then
                                Dim decimalvalue = Convert.ToDecimal(lOriginalValue, CultureInfo.InvariantCulture)
                                Dim stringvalue = decimalvalue.ToString(CustomConstants.Culture)
                                lExtendendAuditRecord.OLD_VALUE = stringvalue
                            End If

                            lResult.Add(lExtendendAuditRecord)
                        End If
                    End If
                End If
            Next

            ' The list is empty when every modified property was filtered out or left unchanged.
            Return lResult
        End Function

        ''' <summary>
        ''' Resolves list-box values written as "code#text;code#text" by looking up each code in
        ''' RndvDc and putting its DC_VALUE in place of the code, then joining with commas. If code
        ''' 5 maps to "X" and code 7 is not found, "5#a;;7#b" becomes "X#a,7#b". Parts without
        ''' exactly one '#' are dropped, and if none remain the input text is returned unchanged.
        ''' </summary>
        Private Function ExtendedAuditTrailForDocumentListView(aType As Type, aDbEntityEntry As DbEntityEntry, aCurrentValue As Object) As String
            Dim lObject As Object = Nothing
            Dim lCurrentValueList As List(Of String) = New List(Of String)

            ' For any other type lObject stays Nothing and the input text is returned as is.
            If aType = New RndvSpIi().GetType() Then
                lObject = CType(aDbEntityEntry.Entity, RndvSpIi)
            ElseIf aType = New RndvScIi().GetType() Then
                lObject = CType(aDbEntityEntry.Entity, RndvScIi)
            ElseIf aType = New RndvRqIi().GetType() Then
                lObject = CType(aDbEntityEntry.Entity, RndvRqIi)
            ElseIf aType = New RndvWsIi().GetType() Then
                lObject = CType(aDbEntityEntry.Entity, RndvWsIi)
            ElseIf aType = New RndvPlIi().GetType() Then
                lObject = CType(aDbEntityEntry.Entity, RndvPlIi)
            End If

            Dim lEvalResult = HistoryManager.EvaluationResult.Success
            ' The display type is read by property name; only ListBox values are rewritten, and
            ' other display types fall through to the plain text.
            Dim lDisplayType = HistoryManager.GetValueByPropertyName(lObject, "DSP_TP", lEvalResult)
            If IsNothing(lObject) = False Then
                Select Case lDisplayType.ToString()
                    Case DisplayType.ListBox.ToString()
                        Dim lCurrentValues = aCurrentValue.ToString().Split(New Char() {";"c})
                        For Each lCurrentValue In lCurrentValues
                            If Not lCurrentValue = "" Then
                                Dim lSplittedCurrentValue = lCurrentValue.Split(New Char() {"#"c})
                                If lSplittedCurrentValue.Count = 2 Then
                                    ' Decimal.Parse throws a FormatException when the code part is
                                    ' not numeric.
                                    Dim lItem1 = Session.Context.RndvDc.FindFast(Session.Context, Decimal.Parse(lSplittedCurrentValue(0)), 1)
                                    If lItem1 IsNot Nothing Then
                                        lCurrentValueList.Add(lItem1.DC_VALUE & "#" & lSplittedCurrentValue(1))
                                    Else
                                        lCurrentValueList.Add(lCurrentValue)
                                    End If
                                End If
                            End If
                        Next
                End Select
            End If
            If lCurrentValueList.Any Then
                Return String.Join(",", lCurrentValueList)
            End If
            Return aCurrentValue.ToString()
        End Function

        ''' <summary>
        ''' Creates the detail row through the parameterless constructor of HistoryTableType; the
        ''' cast throws if that type does not implement IExtendedAuditEntity.
        ''' </summary>
        Private Function GetExtendedAuditEntry(aEntity As IAuditable, aExtendedAuditAttribute As HistoryDetailsAttribute) As IExtendedAuditEntity
            If aExtendedAuditAttribute Is Nothing Then Return Nothing
            Return DirectCast(Activator.CreateInstance(aExtendedAuditAttribute.HistoryTableType), IExtendedAuditEntity)
        End Function

    End Class

End Namespace
