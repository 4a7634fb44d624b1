' Builds and maps RndvEnIiPsAu rows without keeping any state. CreateOperationalSpecAttribute
' makes a new row from the keys of a RndvEnIiPs set plus the AU, AU_VERSION and VALUE of a
' RndvIpIePsAu definition attribute. Map turns such a row into an AttributeDTO and uses fixed
' defaults wherever the row's RndvAu is Nothing.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace ModelAssemblers
  Public Class EnquiryParameterSpecSetAssembler
#Region " Ctor "
    Public Sub New()
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' AUSEQ is not set here; the row carries the set's EN, IC, ICNODE, IINODE and PR_SEQ keys.
    ''' </summary>
    Friend Function CreateOperationalSpecAttribute(ByVal lSpecSetDefintionAttribute As RndvIpIePsAu, ByVal lSpecSet As RndvEnIiPs) As RndvEnIiPsAu
      Dim lPropertiesToCopy = New RndvEnIiPsAu() With
        {.EN = lSpecSet.EN,
         .IC = lSpecSet.IC,
         .ICNODE = lSpecSet.ICNODE,
         .IINODE = lSpecSet.IINODE,
         .PR_SEQ = lSpecSet.PR_SEQ,
         .AU = lSpecSetDefintionAttribute.AU,
         .AU_VERSION = lSpecSetDefintionAttribute.AU_VERSION,
         .VALUE = lSpecSetDefintionAttribute.VALUE}
      Return lPropertiesToCopy
    End Function

#Region "Mapping to DTO"

    Friend Function Map(ByVal aSource As RndvEnIiPsAu) As AttributeDTO
      Dim lDest As New AttributeDTO
      ' AU and AU_VERSION become ID and ObjectVersion; EN, ICNODE, IC, IINODE and PR_SEQ fill the
      ' parent, secondary-parent and parameter fields.
      lDest.ID = aSource.AU
      lDest.ParentId = aSource.EN
      lDest.ParentNode = aSource.ICNODE
      lDest.SecondaryParentId = aSource.IC
      lDest.SecondaryParentSequence = aSource.IINODE
      lDest.ParameterNode = aSource.PR_SEQ
      lDest.ObjectVersion = aSource.AU_VERSION
      lDest.Value = aSource.VALUE
      lDest.Sequence = aSource.AUSEQ

      ' When RndvAu is Nothing, descriptions are empty, IsProtected is No, IsSingleValued is Yes,
      ' AllowsNewValues is No, IsStoredInDb is "0", ValueListType is None, RunMode is "H", Service
      ' and CfValue are Nothing, and AllowModify is No.
      lDest.Description = If(aSource.RndvAu Is Nothing, "", aSource.RndvAu.DESCRIPTION)
      lDest.ShortDescription = If(aSource.RndvAu Is Nothing, "", aSource.RndvAu.SHORT_DESC)
      lDest.IsProtected = If(aSource.RndvAu Is Nothing, ThreeState.No, aSource.RndvAu.IS_PROTECTED)
      lDest.IsSingleValued = If(aSource.RndvAu Is Nothing, NullableBool.Yes, aSource.RndvAu.SINGLE_VALUED)
      lDest.AllowsNewValues = If(aSource.RndvAu Is Nothing, NullableBool.No, aSource.RndvAu.NEW_VAL_ALLOWED)
      lDest.IsStoredInDb = If(aSource.RndvAu Is Nothing, "0", aSource.RndvAu.STORE_DB)
      lDest.ValueListType = If(aSource.RndvAu Is Nothing, ValueListType.None, aSource.RndvAu.VALUE_LIST_TP)
      lDest.RunMode = If(aSource.RndvAu Is Nothing, "H", aSource.RndvAu.RUN_MODE)
      lDest.Service = If(aSource.RndvAu Is Nothing, Nothing, aSource.RndvAu.SERVICE)
      lDest.CfValue = If(aSource.RndvAu Is Nothing, Nothing, aSource.RndvAu.CF_VALUE)
      lDest.AllowModify = If(aSource.RndvAu Is Nothing, AllowModify.No, aSource.RndvAu.ALLOW_MODIFY)
      Return lDest
    End Function
#End Region

#End Region

  End Class

End Namespace
