' Copies info-field data in both directions between the database record for a specification info
' item and the business-layer shapes. One overload reads a record into a full DTO, taking
' post-action, validation and format values from the linked RndvIe entry when it is present. Two
' overloads write a stub or a DTO onto a record. The write overloads reject a null source, create
' a fresh record when none is passed, and hand back the filled record, so callers adding a new row
' must use the return value. Each write overload copies its own subset of columns and leaves the
' rest of the destination unchanged.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Model.EF

Namespace ModelAssemblers

    Public Class SpecificationInfoFieldAssembler

        ''' <summary>
        ''' Builds a new DTO on every call and only reads the record. Nothing checks the record for
        ''' Nothing, so a null argument fails on the first property read.
        ''' </summary>
        Friend Function Map(aRndvSpIi As SpecificationInfoItemRecord) As InfoFieldFullDTO

            Dim lDto As InfoFieldFullDTO

            lDto = New InfoFieldFullDTO
            lDto.ParentId = aRndvSpIi.SP
            lDto.ParentVersion = aRndvSpIi.SP_VERSION
            lDto.InfoCard = aRndvSpIi.IC
            lDto.InfoCardNodeNumber = aRndvSpIi.ICNODE
            lDto.ID = aRndvSpIi.II
            lDto.AccessRight = aRndvSpIi.AR
            lDto.ShortDescription = aRndvSpIi.II_SHORT_DESC
            lDto.InfoFieldNodeNumber = aRndvSpIi.IINODE
            lDto.ObjectVersion = aRndvSpIi.IE_VERSION
            lDto.InfoFieldValue = aRndvSpIi.IIVALUE
            lDto.InfoFieldValueF = aRndvSpIi.IIVALUEF
            lDto.PositionX = aRndvSpIi.POS_X
            lDto.PositionY = aRndvSpIi.POS_Y
            lDto.IsProtected = aRndvSpIi.IS_PROTECTED
            lDto.IsMandatory = aRndvSpIi.MANDATORY
            lDto.IsHidden = aRndvSpIi.HIDDEN
            lDto.DisplayTitle = aRndvSpIi.DSP_TITLE
            lDto.DisplayLength = aRndvSpIi.DSP_LEN
            lDto.DisplayType = aRndvSpIi.DSP_TP
            lDto.DisplayRows = aRndvSpIi.DSP_ROWS
            lDto.InfoFieldClass = aRndvSpIi.II_CLASS
            lDto.LogHistory = aRndvSpIi.LOG_HS
            lDto.Active = aRndvSpIi.ACTIVE
            lDto.LifeCycle = aRndvSpIi.LC
            lDto.LifeCycleVersion = aRndvSpIi.LC_VERSION
            lDto.Status = aRndvSpIi.SS
            lDto.CommentRequired = aRndvSpIi.COMMENT_REQUIRED
            ' These three values come from the related RndvIe entity rather than from the record
            ' itself. When that navigation is not set, they stay Nothing instead of throwing.
            lDto.PostAction = If(aRndvSpIi.RndvIe Is Nothing, Nothing, aRndvSpIi.RndvIe.POSTACTION_CF)
            lDto.ValidationCF = If(aRndvSpIi.RndvIe Is Nothing, Nothing, aRndvSpIi.RndvIe.VALID_CF)
            lDto.StatusAllowModify = aRndvSpIi.ALLOW_MODIFY
            lDto.CalculationFormula = aRndvSpIi.CALC_FORMULA
            lDto.Identifier = aRndvSpIi.IDENTIFIER
            lDto.Format = If(aRndvSpIi.RndvIe Is Nothing, Nothing, aRndvSpIi.RndvIe.FORMAT)
            lDto.RadioButtonGroup = aRndvSpIi.RADIO_BUTTON_GROUP
            Map = lDto

        End Function

        ''' <summary>
        ''' Updates an existing record in place when one is given. Columns not assigned here, such
        ''' as RADIO_BUTTON_GROUP, CALC_FORMULA and COMMENT_REQUIRED, keep their current values.
        ''' </summary>
        Public Function Map(aSource As InfoFieldStub, ByVal aDestination As SpecificationInfoItemRecord)

            If (aSource Is Nothing) Then
                Throw New ArgumentNullException("aSource")
            End If

            ' aDestination is ByVal, so a record created here reaches the caller only through the
            ' return value, not through the argument.
            If (aDestination Is Nothing) Then
                aDestination = New SpecificationInfoItemRecord
            End If

            aDestination.SP = aSource.ParentId
            aDestination.SP_VERSION = aSource.ParentVersion
            aDestination.IC = aSource.InfoCard
            aDestination.ICNODE = aSource.InfoCardNodeNumber
            aDestination.II = aSource.Id
            aDestination.IINODE = aSource.InfoFieldNodeNumber
            aDestination.IE_VERSION = aSource.Version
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
            ' Of the two write overloads, only this one sets LOG_HS and ALLOW_MODIFY; the DTO
            ' overload below leaves those columns as they are.
            aDestination.ALLOW_MODIFY = aSource.AllowModify
            aDestination.ACTIVE = aSource.IsActive
            aDestination.LC = aSource.LifeCycle
            aDestination.LC_VERSION = aSource.LifeCycleVersion
            aDestination.SS = aSource.Status
            aDestination.IDENTIFIER = aSource.Identifier
            aDestination.AR = aSource.AccessRight
            Map = aDestination

        End Function

        ''' <summary>
        ''' Follows the same pattern as the stub overload, but it writes RADIO_BUTTON_GROUP and
        ''' skips LOG_HS and ALLOW_MODIFY.
        ''' </summary>
        Public Function Map(aSource As InfoFieldDTO, ByVal aDestination As SpecificationInfoItemRecord)

            If (aSource Is Nothing) Then
                Throw New ArgumentNullException("aSource")
            End If

            If (aDestination Is Nothing) Then
                aDestination = New SpecificationInfoItemRecord
            End If

            ' These six key and node fields are read with .Value, so each must hold a value before
            ' the call or the read fails. The remaining fields are copied as they stand.
            aDestination.SP = aSource.ParentId.Value
            aDestination.SP_VERSION = aSource.ParentVersion.Value
            aDestination.IC = aSource.InfoCard.Value
            aDestination.ICNODE = aSource.InfoCardNodeNumber.Value
            aDestination.II = aSource.ID.Value
            aDestination.IINODE = aSource.InfoFieldNodeNumber.Value
            ' ObjectVersion feeds IE_VERSION, the same column the read overload maps back to
            ' ObjectVersion, so a DTO keeps its version across a round trip.
            aDestination.IE_VERSION = aSource.ObjectVersion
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
            aDestination.ACTIVE = aSource.Active
            aDestination.LC = aSource.LifeCycle
            aDestination.LC_VERSION = aSource.LifeCycleVersion
            aDestination.SS = aSource.Status
            aDestination.IDENTIFIER = aSource.Identifier
            aDestination.AR = aSource.AccessRight
            aDestination.RADIO_BUTTON_GROUP = aSource.RadioButtonGroup
            Map = aDestination

        End Function

    End Class

End Namespace
