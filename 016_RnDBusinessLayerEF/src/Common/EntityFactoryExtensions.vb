' Resolves entity records from an RnDConnection by entity type, using fixed lookup tables that tie
' each supported type to the set on the context that holds it. Each table maps a key to a lambda
' that runs the query against whatever context is passed in, so one table serves every connection.
' Lookups by numeric IDs are keyed by Type, and the workspace and priceable lookups are keyed by
' the type's simple Name string. Every public lookup throws a BusinessException for an unknown
' key. A separate routine drops all pending changes tracked by the context.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Common

  Public Module EntityFactoryExtensions

#Region "Dictionaries"

    ''' <summary>
    ''' Keyed by Type, and each entry forwards the ID array unchanged to FindFast on its set. Two
    ''' keys differ from the set they read: SampleTypeRecord reads RndvSt and RequestTemplateRecord
    ''' reads RndvRt. A type missing here is rejected by GetConfigurationObject unless its direct
    ''' base type is listed.
    ''' </summary>
    Private ReadOnly sDbSetByNumericIDMap As New Dictionary(Of Type, Func(Of RnDConnection, Object(), RnD.Common.IEntity)) From {
      {GetType(RndvAu), Function(xContext, xIDs) xContext.RndvAu.FindFast(xContext, xIDs)},
      {GetType(RndvIp), Function(xContext, xIDs) xContext.RndvIp.FindFast(xContext, xIDs)},
      {GetType(RndvIe), Function(xContext, xIDs) xContext.RndvIe.FindFast(xContext, xIDs)},
      {GetType(RndvMt), Function(xContext, xIDs) xContext.RndvMt.FindFast(xContext, xIDs)},
      {GetType(RndvPp), Function(xContext, xIDs) xContext.RndvPp.FindFast(xContext, xIDs)},
      {GetType(RndvPr), Function(xContext, xIDs) xContext.RndvPr.FindFast(xContext, xIDs)},
      {GetType(RndvScht), Function(xContext, xIDs) xContext.RndvScht.FindFast(xContext, xIDs)},
      {GetType(SampleTypeRecord), Function(xContext, xIDs) xContext.RndvSt.FindFast(xContext, xIDs)},
      {GetType(RequestTemplateRecord), Function(xContext, xIDs) xContext.RndvRt.FindFast(xContext, xIDs)},
      {GetType(RndvWt), Function(xContext, xIDs) xContext.RndvWt.FindFast(xContext, xIDs)},
      {GetType(RndvPlt), Function(xContext, xIDs) xContext.RndvPlt.FindFast(xContext, xIDs)},
      {GetType(RndvCy), Function(xContext, xIDs) xContext.RndvCy.FindFast(xContext, xIDs)},
      {GetType(RndvEt), Function(xContext, xIDs) xContext.RndvEt.FindFast(xContext, xIDs)},
      {GetType(RndvWp), Function(xContext, xIDs) xContext.RndvWp.FindFast(xContext, xIDs)},
      {GetType(RndvFr), Function(xContext, xIDs) xContext.RndvFr.FindFast(xContext, xIDs)},
      {GetType(RndvLy), Function(xContext, xIDs) xContext.RndvLy.FindFast(xContext, xIDs)},
      {GetType(RndvTk), Function(xContext, xIDs) xContext.RndvTk.FindFast(xContext, xIDs)},
      {GetType(RndvComp), Function(xContext, xIDs) xContext.RndvComp.FindFast(xContext, xIDs)},
      {GetType(RndvLc), Function(xContext, xIDs) xContext.RndvLc.FindFast(xContext, xIDs)},
      {GetType(RndvWfTp), Function(xContext, xIDs) xContext.RndvWfTp.FindFast(xContext, xIDs)}
    }

    ''' <summary>
    ''' Keyed by GetType(...).Name, which is the simple name without a namespace, so callers must
    ''' pass exactly that string. SingleOrDefault returns Nothing when no row matches and throws
    ''' when more than one does. Most entries match on UNIQUE_ID, but RequestRecord matches RQ,
    ''' RndvWs matches WS and SampleSequenceRecord matches SC. Adding two types with the same simple
    ''' name would make the From initializer throw on the duplicate key when the module is first
    ''' used.
    ''' </summary>
    Private ReadOnly sWorkspaceAssignableDbSetByUniqueIdMap As New Dictionary(Of String, Func(Of RnDConnection, Decimal, RnD.Common.Interfaces.IAssignableToWorkspace)) From {
      {GetType(RndvAu).Name, Function(xContext, xUniqueId) xContext.RndvAu.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvMt).Name, Function(xContext, xUniqueId) xContext.RndvMt.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvPp).Name, Function(xContext, xUniqueId) xContext.RndvPp.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvPr).Name, Function(xContext, xUniqueId) xContext.RndvPr.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(SampleTypeRecord).Name, Function(xContext, xUniqueId) xContext.RndvSt.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RequestTemplateRecord).Name, Function(xContext, xUniqueId) xContext.RndvRt.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvEq).Name, Function(xContext, xUniqueId) xContext.RndvEq.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvIp).Name, Function(xContext, xUniqueId) xContext.RndvIp.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvCy).Name, Function(xContext, xUniqueId) xContext.RndvCy.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvIe).Name, Function(xContext, xUniqueId) xContext.RndvIe.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvWt).Name, Function(xContext, xUniqueId) xContext.RndvWt.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvFr).Name, Function(xContext, xUniqueId) xContext.RndvFr.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RequestRecord).Name, Function(xContext, xUniqueId) xContext.RndvRq.SingleOrDefault(Function(x) x.RQ = xUniqueId)},
      {GetType(RndvWs).Name, Function(xContext, xUniqueId) xContext.RndvWs.SingleOrDefault(Function(x) x.WS = xUniqueId)},
      {GetType(RndvTk).Name, Function(xContext, xUniqueId) xContext.RndvTk.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvLy).Name, Function(xContext, xUniqueId) xContext.RndvLy.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(SampleSequenceRecord).Name, Function(xContext, xUniqueId) xContext.RndvSc.SingleOrDefault(Function(x) x.SC = xUniqueId)},
      {GetType(RndvSp).Name, Function(xContext, xUniqueId) xContext.RndvSp.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvSpIc).Name, Function(xContext, xUniqueId) xContext.RndvSpIc.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvRqIc).Name, Function(xContext, xUniqueId) xContext.RndvRqIc.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvScIc).Name, Function(xContext, xUniqueId) xContext.RndvScIc.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvPlt).Name, Function(xContext, xUniqueId) xContext.RndvPlt.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvLoType).Name, Function(xContext, xUniqueId) xContext.RndvLoType.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvLo).Name, Function(xContext, xUniqueId) xContext.RndvLo.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvSs).Name, Function(xContext, xUniqueId) xContext.RndvSs.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvAl).Name, Function(xContext, xUniqueId) xContext.RndvAl.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvFn).Name, Function(xContext, xUniqueId) xContext.RndvFn.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvGr).Name, Function(xContext, xUniqueId) xContext.RndvGr.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvReg).Name, Function(xContext, xUniqueId) xContext.RndvReg.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvSyn).Name, Function(xContext, xUniqueId) xContext.RndvSyn.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvCm).Name, Function(xContext, xUniqueId) xContext.RndvCm.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvComp).Name, Function(xContext, xUniqueId) xContext.RndvComp.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvEt).Name, Function(xContext, xUniqueId) xContext.RndvEt.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvScht).Name, Function(xContext, xUniqueId) xContext.RndvScht.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvLcType).Name, Function(xContext, xUniqueId) xContext.RndvLcType.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvStype).Name, Function(xContext, xUniqueId) xContext.RndvStype.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvEqTp).Name, Function(xContext, xUniqueId) xContext.RndvEqTp.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvLc).Name, Function(xContext, xUniqueId) xContext.RndvLc.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)}
   }

    ''' <summary>
    ''' Same lookup pattern as the workspace table, limited to types whose rows implement
    ''' IHasDescriptions. RndvMaterial is matched on MA and RndvPcGo on ID rather than UNIQUE_ID.
    ''' </summary>
    Private ReadOnly sPriceableDbSetByUniqueIdMap As New Dictionary(Of String, Func(Of RnDConnection, Decimal, RnD.Common.Interfaces.IHasDescriptions)) From {
      {GetType(RndvMt).Name, Function(xContext, xUniqueId) xContext.RndvMt.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvPp).Name, Function(xContext, xUniqueId) xContext.RndvPp.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvPr).Name, Function(xContext, xUniqueId) xContext.RndvPr.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(SampleTypeRecord).Name, Function(xContext, xUniqueId) xContext.RndvSt.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvMaterial).Name, Function(xContext, xUniqueId) xContext.RndvMaterial.SingleOrDefault(Function(x) x.MA = xUniqueId)},
      {GetType(RequestTemplateRecord).Name, Function(xContext, xUniqueId) xContext.RndvRt.SingleOrDefault(Function(x) x.UNIQUE_ID = xUniqueId)},
      {GetType(RndvPcGo).Name, Function(xContext, xUniqueId) xContext.RndvPcGo.SingleOrDefault(Function(x) x.ID = xUniqueId)}
    }

    ''' <summary>
    ''' Turns a short description into the key GetPriceableItem expects. For the versioned sets,
    ''' rows with that SHORT_DESC are grouped by their own key column (MT, PP, PR, ST or RT). Within
    ''' a group, the first active row wins, and if no row is active the highest VERSION wins. For
    ''' example, versions 1 (inactive), 2 (active) and 3 (inactive) yield version 2, and if none
    ''' were active they would yield version 3. The UNIQUE_ID of the first group's pick is returned,
    ''' and no ordering is applied across groups. RndvMaterial needs an active row with a matching
    ''' MA_VALUE and returns MA. RndvPcGo matches DESCRIPTION or SHORT_DESC with no active check and
    ''' returns ID. No match gives Nothing.
    ''' </summary>
    Private ReadOnly sPriceableIdByShortDescriptionMap As New Dictionary(Of String, Func(Of RnDConnection, String, Decimal?)) From {
      {GetType(RndvMt).Name, Function(xContext, xShortDescription) xContext.RndvMt.Where(Function(x) x.SHORT_DESC = xShortDescription).GroupBy(Function(x) x.MT).Select(Function(x) If(x.Any(Function(y) y.ACTIVE = NullableBool.True), x.FirstOrDefault(Function(y) y.ACTIVE = NullableBool.True), x.OrderByDescending(Function(y) y.VERSION).FirstOrDefault()))?.FirstOrDefault()?.UNIQUE_ID},
      {GetType(RndvPp).Name, Function(xContext, xShortDescription) xContext.RndvPp.Where(Function(x) x.SHORT_DESC = xShortDescription).GroupBy(Function(x) x.PP).Select(Function(x) If(x.Any(Function(y) y.ACTIVE = NullableBool.True), x.FirstOrDefault(Function(y) y.ACTIVE = NullableBool.True), x.OrderByDescending(Function(y) y.VERSION).FirstOrDefault()))?.FirstOrDefault()?.UNIQUE_ID},
      {GetType(RndvPr).Name, Function(xContext, xShortDescription) xContext.RndvPr.Where(Function(x) x.SHORT_DESC = xShortDescription).GroupBy(Function(x) x.PR).Select(Function(x) If(x.Any(Function(y) y.ACTIVE = NullableBool.True), x.FirstOrDefault(Function(y) y.ACTIVE = NullableBool.True), x.OrderByDescending(Function(y) y.VERSION).FirstOrDefault()))?.FirstOrDefault()?.UNIQUE_ID},
      {GetType(SampleTypeRecord).Name, Function(xContext, xShortDescription) xContext.RndvSt.Where(Function(x) x.SHORT_DESC = xShortDescription).GroupBy(Function(x) x.ST).Select(Function(x) If(x.Any(Function(y) y.ACTIVE = NullableBool.True), x.FirstOrDefault(Function(y) y.ACTIVE = NullableBool.True), x.OrderByDescending(Function(y) y.VERSION).FirstOrDefault()))?.FirstOrDefault()?.UNIQUE_ID},
      {GetType(RndvMaterial).Name, Function(xContext, xShortDescription) xContext.RndvMaterial.FirstOrDefault(Function(x) x.MA_VALUE = xShortDescription AndAlso x.ACTIVE = NullableBool.True)?.MA},
      {GetType(RequestTemplateRecord).Name, Function(xContext, xShortDescription) xContext.RndvRt.Where(Function(x) x.SHORT_DESC = xShortDescription).GroupBy(Function(x) x.RT).Select(Function(x) If(x.Any(Function(y) y.ACTIVE = NullableBool.True), x.FirstOrDefault(Function(y) y.ACTIVE = NullableBool.True), x.OrderByDescending(Function(y) y.VERSION).FirstOrDefault()))?.FirstOrDefault()?.UNIQUE_ID},
      {GetType(RndvPcGo).Name, Function(xContext, xShortDescription) xContext.RndvPcGo.FirstOrDefault(Function(x) x.DESCRIPTION = xShortDescription OrElse x.SHORT_DESC = xShortDescription)?.ID}
    }

#End Region

    ''' <summary>
    ''' aType picks the table entry and T only types the result, so the two must agree. If the found
    ''' object is not a T, DirectCast throws an InvalidCastException, and a Nothing result passes
    ''' through as Nothing.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function GetConfigurationObject(Of T As IStatusChangingConfigurationEntity)(ByVal aContext As RnDConnection, ByVal aType As Type, ByVal ParamArray aIDs() As Object) As T
      ' The exact type is tried first.
      If (EntityFactoryExtensions.sDbSetByNumericIDMap.ContainsKey(aType)) Then
        Return DirectCast(EntityFactoryExtensions.sDbSetByNumericIDMap(aType).Invoke(aContext, aIDs), T)
      ElseIf EntityFactoryExtensions.sDbSetByNumericIDMap.ContainsKey(aType.BaseType) Then
        ' Only one level of inheritance is checked, so a subclass of a listed type resolves
        ' through its parent's entry, but a subclass of that subclass does not.
        Return DirectCast(EntityFactoryExtensions.sDbSetByNumericIDMap(aType.BaseType).Invoke(aContext, aIDs), T)
      Else
        ' Reached when neither aType nor its direct base type has an entry.
        Throw New BusinessException($"Type {aType.Name} is not supported by EntityFactoryExtensions.GetConfigurationObjectsByID.")
      End If
    End Function

    ''' <summary>
    ''' aType is a simple type name matching the keys of sWorkspaceAssignableDbSetByUniqueIdMap, and
    ''' aUniqueId is compared against the column that entry uses.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function GetWorkspaceAssignableItem(Of T As IAssignableToWorkspace)(ByVal aContext As RnDConnection, ByVal aType As String, ByVal aUniqueId As Decimal) As T
      If (EntityFactoryExtensions.sWorkspaceAssignableDbSetByUniqueIdMap.ContainsKey(aType)) Then
        ' A missing row returns Nothing. A row that is not a T makes DirectCast throw.
        Return DirectCast(EntityFactoryExtensions.sWorkspaceAssignableDbSetByUniqueIdMap(aType).Invoke(aContext, aUniqueId), T)
      Else
        Throw New BusinessException($"Type {aType} is not supported by EntityFactoryExtensions.GetConfigurationObjectsByID.")
      End If
    End Function

    ''' <summary>
    ''' Not marked as an extension, so the context is passed as an ordinary first argument. The key
    ''' is the string that GetPriceableItemId accepts, and an ID from that function can be fed
    ''' straight in here with the same type name.
    ''' </summary>
    Public Function GetPriceableItem(Of T As IHasDescriptions)(ByVal aContext As RnDConnection, ByVal aType As String, ByVal aUniqueId As Decimal) As T
      If (EntityFactoryExtensions.sPriceableDbSetByUniqueIdMap.ContainsKey(aType)) Then
        ' The lambda returns IHasDescriptions, and the cast narrows it to T, so T must match the
        ' type named by aType.
        Return DirectCast(EntityFactoryExtensions.sPriceableDbSetByUniqueIdMap(aType).Invoke(aContext, aUniqueId), T)
      Else
        Throw New BusinessException($"Type {aType} is not supported by EntityFactoryExtensions.GetPriceableItem.")
      End If
    End Function

    ''' <summary>
    ''' Returns Nothing when nothing matches and throws only for an unknown type name. Each call
    ''' runs one query against aContext.
    ''' </summary>
    Public Function GetPriceableItemId(ByVal aContext As RnDConnection, ByVal aType As String, ByVal aShortDescription As String) As Decimal?
      If (EntityFactoryExtensions.sPriceableIdByShortDescriptionMap.ContainsKey(aType)) Then
        Return EntityFactoryExtensions.sPriceableIdByShortDescriptionMap(aType).Invoke(aContext, aShortDescription)
      Else
        Throw New BusinessException($"Type {aType} is not supported by EntityFactoryExtensions.GetPriceableItemId.")
      End If
    End Function

    ''' <summary>
    ''' Discards every pending change in the context without calling SaveChanges, so afterwards the
    ''' context holds nothing to write. Entries that are Unchanged or Detached are left alone.
    ''' </summary>
    Public Sub RestoreAllEntities(ByVal aContext As RnDConnection)
      For Each item In aContext.ChangeTracker.Entries
        Select Case item.State
          Case Entity.EntityState.Added
            ' Detaching a new entity removes it from tracking, so it will not be inserted.
            item.State = Entity.EntityState.Detached
          Case Entity.EntityState.Deleted
            ' Reload reads the row back from the database and marks the entry Unchanged, which
            ' cancels the delete and restores the stored values.
            item.Reload()
          Case Entity.EntityState.Modified
            ' Only the tracked state changes here, and the entity's current property values stay
            ' as they are. The next SaveChanges will not send those edits to the database.
            item.State = Entity.EntityState.Unchanged
        End Select
      Next
    End Sub

  End Module

End Namespace
