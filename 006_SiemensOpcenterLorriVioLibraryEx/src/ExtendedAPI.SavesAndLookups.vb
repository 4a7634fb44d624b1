' Partial ExtendedAPI members that write values into rows tracked by the Entity Framework
' DatabaseContext, and that look up short descriptions of life cycles and statuses. Most methods
' search the context's Local cache first. If nothing is found there, they either query the
' database or silently do nothing. Saves only change tracked entities or add new ones to a set,
' and nothing here calls SaveChanges, so the changes persist only when the context is saved later.
' Info field saves try the business object from GetFirstInfoField before the data-layer row.
#Region "Imports"
Imports RnD.API
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Query
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model
Imports RnD.Model.EF
Imports LorriVio.Logger
Imports System.Data.Entity
Imports System.Data.Entity.Core.Objects
Imports RnD.BusinessLayer.Interfaces.Commands
#End Region

Partial Public Class ExtendedAPI
    Inherits AdvancedAPI
    Implements IExtendedAPI

#Region "Data Members"

#End Region

#Region "Each 'SaveXxx' ExtendedAPI call is in one region"

#Region "SaveMethodAttribute"

    ''' <summary>
    ''' Upserts the RndvScMeAu row keyed by the method's full node path (sample, group and node,
    ''' parameter and node, method and node) plus the attribute ID resolved from aAuShortDesc; every
    ''' one of those keys must have a value, since .Value is read on each.
    ''' </summary>
    Public Sub SaveMethodAttribute(aMe As IMethod, aAuShortDesc As String, aValue As String) Implements IExtendedAPI.SaveMethodAttribute
        Dim lAu = Me.GetAttribute(aAuShortDesc)
        ' Local holds rows already loaded or added in this context, so an attribute created by an
        ' earlier call in the same unit of work is found here, while the database query below
        ' would miss it.
        Dim lDbAu = (From lDbAu1 In DatabaseContext.RndvScMeAu.Local
                     Where lDbAu1.SC = aMe.Sample.Value AndAlso lDbAu1.PG = aMe.ParameterGroup.Value AndAlso lDbAu1.PGNODE = aMe.ParameterGroupNode.Value AndAlso lDbAu1.PA = aMe.Parameter.Value AndAlso lDbAu1.PANODE = aMe.ParameterNode.Value AndAlso lDbAu1.ME = aMe.Method.Value AndAlso lDbAu1.MENODE = aMe.MethodNode.Value AndAlso lDbAu1.AU = lAu.ID.Value).FirstOrDefault()
        If lDbAu Is Nothing Then
            ' The fallback compares the nullable keys directly and runs as SQL, so it only sees
            ' rows already saved.
            lDbAu = (From lDbAu2 In DatabaseContext.RndvScMeAu
                     Where lDbAu2.SC = aMe.Sample AndAlso lDbAu2.PG = aMe.ParameterGroup AndAlso lDbAu2.PGNODE = aMe.ParameterGroupNode AndAlso lDbAu2.PA = aMe.Parameter AndAlso lDbAu2.PANODE = aMe.ParameterNode AndAlso lDbAu2.ME = aMe.Method AndAlso lDbAu2.MENODE = aMe.MethodNode AndAlso lDbAu2.AU = lAu.ID).FirstOrDefault()
        End If
        If lDbAu Is Nothing Then
            Log.InfoFormat("Creating new atribute for pa {0}", aMe.ShortDescription)
            ' The new row takes the next sequence from GetNextScMeAuSequence. Once Add puts it
            ' into Local, a second call for the same method and attribute reaches the update
            ' branch instead of creating a duplicate.
            lDbAu = New RndvScMeAu With {.SC = aMe.Sample.Value,
                                         .PG = aMe.ParameterGroup.Value,
                                         .PGNODE = aMe.ParameterGroupNode.Value,
                                         .PA = aMe.Parameter.Value,
                                         .PANODE = aMe.ParameterNode.Value,
                                         .ME = aMe.Method.Value,
                                         .MENODE = aMe.MethodNode.Value,
                                         .AU = lAu.ID.Value,
                                         .AU_VERSION = lAu.AttributeVersion.Value,
                                         .AUSEQ = Me.GetNextScMeAuSequence(aMe),
                                         .VALUE = aValue,
                                         .WHAT = What.RNDMethodCreate.GetDescription}
            DatabaseContext.RndvScMeAu.Add(lDbAu)
        Else
            Log.Info("Attribute found. reusing that")
            ' An existing row keeps its version and sequence; only VALUE is replaced.
            lDbAu.VALUE = aValue
        End If
    End Sub

#End Region

#Region "SaveRqSamplingDate"

    Public Sub SaveRqSamplingDate(aRq As IRequest, aSamplingDate As Date) Implements IExtendedAPI.SaveRqSamplingDate
        ' Only a request already tracked in Local is changed; if it isn't loaded, the call does
        ' nothing.
        Dim lDbRq = (From lDbRq1 In DatabaseContext.RndvRq.Local
                     Where lDbRq1.RQ = aRq.ID.Value).FirstOrDefault()
        If lDbRq IsNot Nothing Then
            lDbRq.SAMPLING_DATE = aSamplingDate
        End If
    End Sub

#End Region

#Region "SaveRequestMaskValue"

    Public Sub SaveRqMaskValue(aRq As IRequest, aReferenceDate As Date, aUniqueCodeMask As String) Implements IExtendedAPI.SaveRqMaskValue
        Dim lDbRq = (From lDbRq1 In DatabaseContext.RndvRq.Local
                     Where lDbRq1.RQ = aRq.ID.Value).FirstOrDefault()
        ' A null or empty mask, or a mask that generates empty text, leaves RQ_VALUE as it was.
        Dim lRqValue As String = String.Empty
        If Not String.IsNullOrEmpty(aUniqueCodeMask) Then
            lRqValue = GenerateCodeMask(aUniqueCodeMask, aReferenceDate, Nothing, "rq", False)
        End If
        If lDbRq IsNot Nothing AndAlso Not String.IsNullOrEmpty(lRqValue) Then
            lDbRq.RQ_VALUE = lRqValue
        End If
    End Sub

#End Region

#Region "Save RqInfo field (RqIi)"

    Public Sub SaveInfoField(aRequest As IRequest, aIeShortDesc As String, aValue As String, Optional aProtect As ThreeState = ThreeState.NotSet, Optional aHide As ThreeState = ThreeState.NotSet) Implements IExtendedAPI.SaveInfoField
        ' A matching business-object info field takes priority. The data-layer row is used only
        ' when none is found, and if neither exists nothing is written.
        Dim lInfoField As IInfoField = GetFirstInfoField(aRequest, aIeShortDesc)
        If lInfoField IsNot Nothing Then
            lInfoField.InfoFieldValue = aValue
            ' NotSet leaves the current flag as it is. Any other value overwrites it.
            If aProtect <> ThreeState.NotSet Then lInfoField.IsProtected = aProtect
            If aHide <> ThreeState.NotSet Then lInfoField.IsHidden = aHide
        Else
            ' Local is an in-memory collection, so GetIE runs inside the filter once for each row
            ' whose RQ matches. When several nodes carry the same info field, the lowest IINODE is
            ' updated, e.g. nodes 1000 and 2000 give 1000.
            Dim lDbRqIi = (From lDbRqIi1 In DatabaseContext.RndvRqIi.Local
                           Where lDbRqIi1.RQ = aRequest.ID.Value AndAlso
                                 lDbRqIi1.II = Me.GetIE(aIeShortDesc).ID.Value).OrderBy(Function(lRqIi) lRqIi.IINODE).FirstOrDefault()
            If lDbRqIi IsNot Nothing Then
                Log.InfoFormat("updating ii {0} of rq {1} via data layer", aIeShortDesc, aRequest.ShortDescription)
                lDbRqIi.IIVALUE = aValue
                If aProtect <> ThreeState.NotSet Then lDbRqIi.IS_PROTECTED = aProtect
                If aHide <> ThreeState.NotSet Then lDbRqIi.HIDDEN = aHide
            End If
        End If
    End Sub

#End Region

#Region "Save ScInfo field (ScIi)"

    Public Sub SaveInfoField(aSample As ISample, aIeShortDesc As String, aValue As String, Optional aProtect As ThreeState = ThreeState.NotSet, Optional aHide As ThreeState = ThreeState.NotSet) Implements IExtendedAPI.SaveInfoField
        ' Same order as the request overload: business-object field first, then the lowest-IINODE
        ' RndvScIi row in Local, otherwise nothing.
        Dim lInfoField As IInfoField = GetFirstInfoField(aSample, aIeShortDesc)
        If lInfoField IsNot Nothing Then
            lInfoField.InfoFieldValue = aValue
            If aProtect <> ThreeState.NotSet Then lInfoField.IsProtected = aProtect
            If aHide <> ThreeState.NotSet Then lInfoField.IsHidden = aHide
        Else
            Dim lDbScIi = (From lDbScIi1 In DatabaseContext.RndvScIi.Local
                           Where lDbScIi1.SC = aSample.ID.Value AndAlso
                                 lDbScIi1.II = Me.GetIE(aIeShortDesc).ID.Value).OrderBy(Function(lScIi) lScIi.IINODE).FirstOrDefault()
            If lDbScIi IsNot Nothing Then
                Log.InfoFormat("updating ii {0} of sc {1} via data layer", aIeShortDesc, aSample.ShortDescription)
                lDbScIi.IIVALUE = aValue
                If aProtect <> ThreeState.NotSet Then lDbScIi.IS_PROTECTED = aProtect
                If aHide <> ThreeState.NotSet Then lDbScIi.HIDDEN = aHide
            End If
        End If
    End Sub

#End Region

#Region "FormatResult"

    Public Function FormatResult(aValue As Double?, aFormat As String) As String Implements IExtendedAPI.FormatResult
        ' The second formatter argument is passed as an empty string, and only the formatted
        ' StringValue is returned.
        Return mBusinessObjectFactory.ValueFormatter.FormatResult(aValue, String.Empty, aFormat).StringValue
    End Function

#End Region

#Region "GetLifeCycleShortDesc"

    Public Function GetLifeCycleShortDesc(aLifeCycleID As Decimal?) As String Implements IExtendedAPI.GetLifeCycleShortDesc
        ' An empty description found in Local is treated like a missing row and triggers the
        ' database query. The result is Nothing when neither source has the life cycle.
        Dim lRndvLcDesc = (From lDbRndvLc In DatabaseContext.RndvLc.Local
                           Where lDbRndvLc.LC = aLifeCycleID).Select(Function(lDbRndvLc) lDbRndvLc.LC_DESC).FirstOrDefault()
        If String.IsNullOrEmpty(lRndvLcDesc) Then
            Dim lDbRndvLc = (From lDbRndvLc1 In DatabaseContext.RndvLc
                             Where lDbRndvLc1.LC = aLifeCycleID
                             Select lDbRndvLc1).FirstOrDefault()
            If lDbRndvLc IsNot Nothing Then lRndvLcDesc = lDbRndvLc.LC_DESC
        End If
        Return lRndvLcDesc
    End Function

#End Region

#Region "GetStatusShortDesc"

    Public Function GetStatusShortDesc(aStatusID As Decimal?) As String Implements IExtendedAPI.GetStatusShortDesc
        Dim lRndvSsDesc = (From lDbRndvSs In DatabaseContext.RndvSs.Local
                           Where lDbRndvSs.SS = aStatusID).Select(Function(lDbRndvSs) lDbRndvSs.SS_DESC).FirstOrDefault()
        If String.IsNullOrEmpty(lRndvSsDesc) Then
            ' Find looks in the tracked entities first and then queries by primary key, returning
            ' Nothing when no status exists.
            Dim lDbRndvSs = DatabaseContext.RndvSs.Find(aStatusID)
            If lDbRndvSs IsNot Nothing Then lRndvSsDesc = lDbRndvSs.SS_DESC
        End If
        Return lRndvSsDesc
    End Function

#End Region

#Region "GetAssignedSampleWithRank"

    ''' <summary>
    ''' Returns the sample ID of the request's link row with the highest SEQ among tracked rows,
    ''' e.g. links with SEQ 1, 2 and 3 give the sample of SEQ 3; if the request has no tracked
    ''' links, the result is Nothing.
    ''' </summary>
    Private Function GetNewlyAssignedSampleId(aRequest As IRequest) As Decimal?
        Return (From lSc In DatabaseContext.RndvRqSc.Local
                Where lSc.RQ = aRequest.ID
                Select lSc).OrderByDescending(Function(lSc) lSc.SEQ).FirstOrDefault()?.SC
    End Function

#End Region

#End Region

End Class
