' Instance mappers between RndvEnIi rows and the business layer's info field objects: a row
' becomes a new InfoFieldFullDTO, and a stub or an InfoFieldDTO is written onto a row. The writers
' create a row when given none and return the row they filled. The assembler keeps no state, so
' one instance can serve any number of calls.
Imports System.Globalization
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Model.EF

Namespace ModelAssemblers
Public Class EnquiryInfoFieldAssembler

    ''' <summary>
    ''' Copies every stored column, including the four keys. PostAction and ValidationCF come from
    ''' the linked field definition through ?., so a row whose RndvIe is Nothing yields Nothing for
    ''' them instead of failing.
    ''' </summary>
    Friend Function Map(aRndvEnIi As RndvEnIi) As BusinessLayer.Interfaces.Model.InfoFieldFullDTO


        Dim lDTO As New BusinessLayer.Interfaces.Model.InfoFieldFullDTO


        lDTO.ParentId = aRndvEnIi.EN
        lDTO.InfoCard = aRndvEnIi.IC
        lDTO.InfoCardNodeNumber = aRndvEnIi.ICNODE
        lDTO.ID = aRndvEnIi.II
        lDTO.AccessRight = aRndvEnIi.AR
        lDTO.ShortDescription = aRndvEnIi.II_SHORT_DESC
        lDTO.InfoFieldNodeNumber = aRndvEnIi.IINODE
        ' ObjectVersion carries IE_VERSION, the field definition version the row was created with.
        lDTO.ObjectVersion = aRndvEnIi.IE_VERSION
        lDTO.InfoFieldValue = aRndvEnIi.IIVALUE
        lDTO.InfoFieldValueF = aRndvEnIi.IIVALUEF
        lDTO.PositionX = aRndvEnIi.POS_X
        lDTO.PositionY = aRndvEnIi.POS_Y
        lDTO.IsProtected = aRndvEnIi.IS_PROTECTED
        lDTO.IsMandatory = aRndvEnIi.MANDATORY
        lDTO.IsHidden = aRndvEnIi.HIDDEN
        lDTO.DisplayTitle = aRndvEnIi.DSP_TITLE
        lDTO.DisplayLength = aRndvEnIi.DSP_LEN
        lDTO.DisplayType = aRndvEnIi.DSP_TP
        lDTO.DisplayRows = aRndvEnIi.DSP_ROWS
        lDTO.InfoFieldClass = aRndvEnIi.II_CLASS
        lDTO.LogHistory = aRndvEnIi.LOG_HS
        lDTO.Active = aRndvEnIi.ACTIVE
        lDTO.LifeCycle = aRndvEnIi.LC
        lDTO.LifeCycleVersion = aRndvEnIi.LC_VERSION
        lDTO.Status = aRndvEnIi.SS
        lDTO.CommentRequired = aRndvEnIi.COMMENT_REQUIRED
        lDTO.PostAction = aRndvEnIi.RndvIe?.POSTACTION_CF
        lDTO.StatusAllowModify = aRndvEnIi.ALLOW_MODIFY
        lDTO.ValidationCF = aRndvEnIi.RndvIe?.VALID_CF
        lDTO.CalculationFormula = aRndvEnIi.CALC_FORMULA
        lDTO.Identifier = aRndvEnIi.IDENTIFIER
        Return lDTO

    End Function

    ''' <summary>
    ''' A Nothing source raises ArgumentNullException. A Nothing destination is replaced by a new
    ''' row, but because the parameter is ByVal the caller's variable stays Nothing and only the
    ''' return value carries the new row. Keys are copied too, so when mapping onto an existing row
    ''' the stub must carry that row's own keys.
    ''' </summary>
    Public Function Map(aSource As InfoFieldStub, aDestination As RndvEnIi)
        If aSource Is Nothing Then Throw New ArgumentNullException("aSource")

        If aDestination Is Nothing Then aDestination = New RndvEnIi()

        aDestination.EN = aSource.ParentId
        aDestination.IC = aSource.InfoCard
        aDestination.ICNODE = aSource.InfoCardNodeNumber
        aDestination.II = aSource.Id
        aDestination.IINODE = aSource.InfoFieldNodeNumber
        aDestination.IE_VERSION = aSource.Version
        ' Value and formatted value are copied for every display type.
        aDestination.IIVALUE = aSource.InfoFieldValue
        aDestination.IIVALUEF = aSource.InfoFieldValueF
        aDestination.POS_X = aSource.PositionX
        aDestination.POS_Y = aSource.PositionY
        aDestination.IS_PROTECTED = aSource.IsProtected
        aDestination.MANDATORY = aSource.IsMandatory
        aDestination.HIDDEN = aSource.IsHidden
        aDestination.DSP_TITLE = aSource.DisplayTitle
        aDestination.DSP_LEN = aSource.DisplayLength
        aDestination.DSP_TP = aSource.DisplayType
        aDestination.DSP_ROWS = aSource.DisplayRows
        aDestination.II_CLASS = aSource.InfoFieldClass
        aDestination.LOG_HS = aSource.LogHistory
        aDestination.ALLOW_MODIFY = aSource.AllowModify
        aDestination.ACTIVE = aSource.IsActive
        aDestination.LC = aSource.LifeCycle
        aDestination.LC_VERSION = aSource.LifeCycleVersion
        aDestination.SS = aSource.Status
        aDestination.IDENTIFIER = aSource.Identifier
        aDestination.AR = aSource.AccessRight
        Return aDestination
    End Function

    ''' <summary>
    ''' Follows the same null rules as the stub overload. Keys go through Convert.ToDecimal with the
    ''' invariant culture. IIVALUEF, LOG_HS and ALLOW_MODIFY are not written, so an existing row
    ''' keeps its own values for them and a new row keeps its defaults.
    ''' </summary>
    Public Function Map(aSource As RnD.BusinessLayer.Interfaces.Model.InfoFieldDTO, aDestination As RndvEnIi)
        If aSource Is Nothing Then Throw New ArgumentNullException("aSource")

        If aDestination Is Nothing Then aDestination = New RndvEnIi
        aDestination.EN = Convert.ToDecimal(aSource.ParentId, CultureInfo.InvariantCulture)
        aDestination.IC = Convert.ToDecimal(aSource.InfoCard, CultureInfo.InvariantCulture)
        aDestination.ICNODE = Convert.ToDecimal(aSource.InfoCardNodeNumber, CultureInfo.InvariantCulture)
        aDestination.II = Convert.ToDecimal(aSource.ID, CultureInfo.InvariantCulture)
        aDestination.IINODE = Convert.ToDecimal(aSource.InfoFieldNodeNumber, CultureInfo.InvariantCulture)
        aDestination.IE_VERSION = aSource.ObjectVersion
        aDestination.IIVALUE = aSource.InfoFieldValue
        aDestination.POS_X = aSource.PositionX
        aDestination.POS_Y = aSource.PositionY
        aDestination.IS_PROTECTED = aSource.IsProtected
        aDestination.MANDATORY = aSource.IsMandatory
        aDestination.HIDDEN = aSource.IsHidden
        aDestination.DSP_TITLE = aSource.DisplayTitle
        aDestination.DSP_LEN = aSource.DisplayLength
        aDestination.DSP_TP = aSource.DisplayType
        aDestination.DSP_ROWS = aSource.DisplayRows
        aDestination.II_CLASS = aSource.InfoFieldClass
        aDestination.ACTIVE = aSource.Active
        aDestination.LC = aSource.LifeCycle
        aDestination.LC_VERSION = aSource.LifeCycleVersion
        aDestination.SS = aSource.Status
        aDestination.IDENTIFIER = aSource.Identifier
        aDestination.AR = aSource.AccessRight
        Return aDestination
    End Function

End Class
End Namespace
