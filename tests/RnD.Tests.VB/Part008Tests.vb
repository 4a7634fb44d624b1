Imports System.Reflection
Imports RnD.Common.Enums
Imports RnD.Common.History
Imports RnD.Model.EF
Imports RnD.Model.EF.Attributes
Imports RnD.Model.EF.Enums
Imports Xunit

Public Class Part008Tests

    <Fact>
    Public Sub HistoryMappingsComeFromTheEntityAttributes()
        ' Each GetMapping returns a dictionary keyed by entity type: the history table type for
        ' RndvAl, and the parent entity type for RndvPcAu.
        Assert.Equal(GetType(RndvAlHs), HistoryTableAttribute.GetMapping()(GetType(RndvAl)))
        Assert.Equal(GetType(RndvPc), ParentEntityTypeAttribute.GetMapping()(GetType(RndvPcAu)))

        ' For RndvFmMatPrice, the parent's UNIQUE_ID column is linked to the child's MAT_UNIQUE_ID
        ' column.
        Dim lKeyMapping As HistoryKeyMappingAttribute = HistoryKeyMappingAttribute.GetMapping()(GetType(RndvFmMatPrice))
        Assert.Equal("UNIQUE_ID", lKeyMapping.ParentKey)
        Assert.Equal("MAT_UNIQUE_ID", lKeyMapping.ChildKey)
    End Sub

    <Fact>
    Public Sub EntityTextNamesItsTypeAndKeys()
        Dim lArea As New RndvAl With {.AL = 5D}

        ' The text is the type name, then each key as "Name: value". Decimal 5D prints as "5".
        Assert.Equal("RndvAl: AL: 5", lArea.ToString())
    End Sub

    <Fact>
    Public Sub DatabaseCodesConvertToTheCommonEnums()
        ' Database codes map to enums: "A" gives LinkedDocument and "1" gives True. An unknown
        ' code such as "x" gives Undefined rather than an exception. "N" converts to NoAccess and
        ' back again.
        Assert.Equal(DisplayType.LinkedDocument, EdmFunctions.ConvertDisplayType("A"))
        Assert.Equal(NullableBool.True, "1".ConvertNullableBool())
        Assert.Equal(NullableBool.Undefined, "x".ConvertNullableBool())
        Assert.Equal(AccessRight.NoAccess, "N".ConvertAccessRight())
        Assert.Equal("N", EdmFunctions.ConvertAccessRightToString(AccessRight.NoAccess))
    End Sub

    <Fact>
    Public Sub EveryObjectTypeIdNamesOneEntity()
        ' The business layer keys its object type table by these ids; a repeated id breaks it.
        Dim lIds = GetType(RnDConnection).Assembly.GetTypes().
            Select(Function(x) x.GetCustomAttribute(Of ObjectTypeAttribute)(False)).
            Where(Function(x) x IsNot Nothing).
            Select(Function(x) x.Id).ToList()

        ' Guards against a pass with nothing to compare when no type carries the attribute.
        Assert.NotEmpty(lIds)
        ' The counts are equal only when no id repeats. With inherit False, only attributes
        ' declared on each type itself are counted.
        Assert.Equal(lIds.Count, lIds.Distinct().Count())
    End Sub

    ''' <summary>Sets WHAT to aMarker and then to a later change, both through IAuditable, and reads it back.</summary>
    Private Shared Function WhatAfterALaterChange(aRow As IAuditable, aMarker As What) As String
        ' Both assignments go through the IAuditable setter, which decides whether the first value
        ' survives the second.
        aRow.WHAT = aMarker.GetDescription()
        aRow.WHAT = What.Update.GetDescription()
        Return aRow.WHAT
    End Function

    <Fact>
    Public Sub WhatKeepsADeletedOrCreatedMarkerWhenALaterChangeIsAssigned()
        ' In all five cases, the first marker is still the value after Update is assigned over it,
        ' for five different row types.
        Assert.Equal(What.VirtualEntityDeleted.GetDescription(), WhatAfterALaterChange(New RndvFmMatAu, What.VirtualEntityDeleted))
        Assert.Equal(What.ObjectCreated.GetDescription(), WhatAfterALaterChange(New RndvPtIpAu, What.ObjectCreated))
        Assert.Equal(What.Specifier.GetDescription(), WhatAfterALaterChange(New RndvRtAu, What.Specifier))
        Assert.Equal(What.Delete.GetDescription(), WhatAfterALaterChange(New RndvRtIpLang, What.Delete))
        Assert.Equal(What.RecordSaved.GetDescription(), WhatAfterALaterChange(New RndvSdAu, What.RecordSaved))
    End Sub

End Class
