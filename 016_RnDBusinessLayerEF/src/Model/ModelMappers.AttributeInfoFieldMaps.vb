' Configures single AutoMapper destination members: each method takes the options object
' AutoMapper hands to a member configuration and points it at one source column. Two methods fill
' AttributeDTO strings from RndvScPaAu by reaching through its related RndvAu record. The rest
' copy a RndvWsIi column into the InfoFieldDTO member whose type appears in the signature. The
' methods share no state and can be applied in any order, and each affects only the member it is
' given.
Imports System.CodeDom
Imports RnD.Common.Enums
Imports AutoMapper
Imports RnD.Model.EF
Imports System.Data.Entity
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Linq.Expressions
Imports System.Web.Http.OData.Formatter
Imports RnD.Model
Imports LorriVio.Logger
Imports System.ServiceModel
Imports RnD.MultiTimezone.NodaTime.Services
Imports System.Transactions
Imports RnD.BusinessLayer.Interfaces.Core

Namespace Model

   Partial Public Class ModelMappers

      Partial Friend NotInheritable Class AttributeInfoFieldMaps

         ''' <summary>
         ''' Yields Nothing when the source row has no linked RndvAu, so an attribute without that
         ''' record maps to an empty SERVICE value instead of failing on the missing navigation.
         ''' </summary>
         Friend Sub MapServiceValue(aOpt As IMemberConfigurationExpression(Of RndvScPaAu, AttributeDTO, String))
            aOpt.MapFrom(Function(aSrc) If(aSrc.RndvAu Is Nothing, Nothing, aSrc.RndvAu.SERVICE))
         End Sub

         ''' <summary>
         ''' Uses the same null guard as MapServiceValue, but reads CF_VALUE from the linked RndvAu
         ''' record.
         ''' </summary>
         Friend Sub MapCfValue(aOpt As IMemberConfigurationExpression(Of RndvScPaAu, AttributeDTO, String))
            aOpt.MapFrom(Function(aSrc) If(aSrc.RndvAu Is Nothing, Nothing, aSrc.RndvAu.CF_VALUE))
         End Sub

         ''' <summary>
         ''' The Decimal? destination lets a null IC reach the DTO as Nothing rather than zero; the
         ''' same holds for the other nullable Decimal maps below.
         ''' </summary>
         Friend Sub MapIc(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal?))
            aOpt.MapFrom(Function(aSrc) aSrc.IC)
         End Sub

         Friend Sub MapIcNode(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal?))
            aOpt.MapFrom(Function(aSrc) aSrc.ICNODE)
         End Sub

         Friend Sub MapIi(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal?))
            aOpt.MapFrom(Function(aSrc) aSrc.II)
         End Sub

         ''' <summary>
         ''' IE_VERSION is copied as-is; no lookup or version resolution happens during mapping.
         ''' </summary>
         Friend Sub MapIeVersion(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal?))
            aOpt.MapFrom(Function(aSrc) aSrc.IE_VERSION)
         End Sub

         Friend Sub MapIiValue(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, String))
            aOpt.MapFrom(Function(aSrc) aSrc.IIVALUE)
         End Sub

         Friend Sub MapPosX(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal))
            aOpt.MapFrom(Function(aSrc) aSrc.POS_X)
         End Sub

         Friend Sub MapPosY(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal))
            aOpt.MapFrom(Function(aSrc) aSrc.POS_Y)
         End Sub

         Friend Sub MapIsProtected(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, ThreeState))
            aOpt.MapFrom(Function(aSrc) aSrc.IS_PROTECTED)
         End Sub

         Friend Sub MapMandatory(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, ThreeState))
            aOpt.MapFrom(Function(aSrc) aSrc.MANDATORY)
         End Sub

         Friend Sub MapHidden(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, ThreeState))
            aOpt.MapFrom(Function(aSrc) aSrc.HIDDEN)
         End Sub

         Friend Sub MapDspTitle(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, String))
            aOpt.MapFrom(Function(aSrc) aSrc.DSP_TITLE)
         End Sub

         Friend Sub MapDspLen(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal))
            aOpt.MapFrom(Function(aSrc) aSrc.DSP_LEN)
         End Sub

         ''' <summary>
         ''' The source column is named DSP_TP, not DSP_TYPE; its value goes to whichever
         ''' DisplayType-typed member this option is configured for.
         ''' </summary>
         Friend Sub MapDspType(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, DisplayType))
            aOpt.MapFrom(Function(aSrc) aSrc.DSP_TP)
         End Sub

         Friend Sub MapDspRows(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal))
            aOpt.MapFrom(Function(aSrc) aSrc.DSP_ROWS)
         End Sub

         Friend Sub MapIiClass(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, String))
            aOpt.MapFrom(Function(aSrc) aSrc.II_CLASS)
         End Sub

         Friend Sub MapLogHs(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, NullableBool))
            aOpt.MapFrom(Function(aSrc) aSrc.LOG_HS)
         End Sub

         Friend Sub MapAllowModify(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, AllowModify))
            aOpt.MapFrom(Function(aSrc) aSrc.ALLOW_MODIFY)
         End Sub

         ''' <summary>
         ''' The Global.RnD.Common.Enums qualification picks this AccessRight enum even if another
         ''' imported namespace also defines an AccessRight type.
         ''' </summary>
         Friend Sub MapAccessRight(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Global.RnD.Common.Enums.AccessRight))
            aOpt.MapFrom(Function(aSrc) aSrc.AR)
         End Sub

         Friend Sub MapActive(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, NullableBool))
            aOpt.MapFrom(Function(aSrc) aSrc.ACTIVE)
         End Sub

         Friend Sub MapLc(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal?))
            aOpt.MapFrom(Function(aSrc) aSrc.LC)
         End Sub

         Friend Sub MapLcVersion(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal?))
            aOpt.MapFrom(Function(aSrc) aSrc.LC_VERSION)
         End Sub

         Friend Sub MapSs(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal?))
            aOpt.MapFrom(Function(aSrc) aSrc.SS)
         End Sub

         ''' <summary>
         ''' IINODE is mapped by its own method, separately from II, in the same way that MapIcNode
         ''' is kept apart from MapIc.
         ''' </summary>
         Friend Sub MapIiNode(aOpt As IMemberConfigurationExpression(Of RndvWsIi, InfoFieldDTO, Decimal?))
            aOpt.MapFrom(Function(aSrc) aSrc.IINODE)
         End Sub

      End Class

   End Class
End Namespace
