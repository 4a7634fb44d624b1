' Turns workflow info field records (RndvWfIi) into full DTOs, and copies an InfoFieldStub or an
' InfoFieldDTO back onto a record. The reading Map creates a new DTO each time and takes
' PostAction, ValidationCF and Format from the linked RndvIe. The two writing overloads fill the
' given record, or a new one when none is passed, and hand it back. Neither writing overload
' writes II_SHORT_DESC, COMMENT_REQUIRED or CALC_FORMULA, so those columns keep whatever the
' record already held.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Model.EF

Namespace ModelAssemblers

    Public Class WorkflowInfoFieldAssembler

        ''' <summary>
        ''' Builds a full transfer object from a record. The record must not be Nothing, since its
        ''' fields are read without a check. Workflows have no versions, so ParentVersion stays unset.
        ''' </summary>
        Friend Function Map(aRndvWfIi As RndvWfIi) As InfoFieldFullDTO

            Dim lDto As InfoFieldFullDTO

            lDto = New InfoFieldFullDTO
            lDto.ParentId = aRndvWfIi.WF
            lDto.InfoCard = aRndvWfIi.IC
            lDto.InfoCardNodeNumber = aRndvWfIi.ICNODE
            lDto.ID = aRndvWfIi.II
            lDto.AccessRight = aRndvWfIi.AR
            lDto.ShortDescription = aRndvWfIi.II_SHORT_DESC
            lDto.InfoFieldNodeNumber = aRndvWfIi.IINODE
            lDto.ObjectVersion = aRndvWfIi.IE_VERSION
            lDto.InfoFieldValue = aRndvWfIi.IIVALUE
            lDto.InfoFieldValueF = aRndvWfIi.IIVALUEF
            lDto.PositionX = aRndvWfIi.POS_X
            lDto.PositionY = aRndvWfIi.POS_Y
            lDto.IsProtected = aRndvWfIi.IS_PROTECTED
            lDto.IsMandatory = aRndvWfIi.MANDATORY
            lDto.IsHidden = aRndvWfIi.HIDDEN
            lDto.DisplayTitle = aRndvWfIi.DSP_TITLE
            lDto.DisplayLength = aRndvWfIi.DSP_LEN
            lDto.DisplayType = aRndvWfIi.DSP_TP
            lDto.DisplayRows = aRndvWfIi.DSP_ROWS
            lDto.InfoFieldClass = aRndvWfIi.II_CLASS
            lDto.LogHistory = aRndvWfIi.LOG_HS
            lDto.Active = aRndvWfIi.ACTIVE
            lDto.LifeCycle = aRndvWfIi.LC
            lDto.LifecycleVersion = aRndvWfIi.LC_VERSION
            lDto.Status = aRndvWfIi.SS
            lDto.CommentRequired = aRndvWfIi.COMMENT_REQUIRED
            ' When the RndvIe row is not loaded, PostAction, ValidationCF and Format below all
            ' stay Nothing; the other fields come from the record's own columns.
            lDto.PostAction = If(aRndvWfIi.RndvIe Is Nothing, Nothing, aRndvWfIi.RndvIe.POSTACTION_CF)
            lDto.ValidationCF = If(aRndvWfIi.RndvIe Is Nothing, Nothing, aRndvWfIi.RndvIe.VALID_CF)
            lDto.AllowModify = aRndvWfIi.ALLOW_MODIFY
            lDto.CalculationFormula = aRndvWfIi.CALC_FORMULA
            lDto.Identifier = aRndvWfIi.IDENTIFIER
            lDto.Format = If(aRndvWfIi.RndvIe Is Nothing, Nothing, aRndvWfIi.RndvIe.FORMAT)
            lDto.RadioButtonGroup = aRndvWfIi.RADIO_BUTTON_GROUP
            ' Assigning to the function name sets the return value, which is the DTO built above.
            Map = lDto

        End Function

        ''' <summary>
        ''' Writes the stub onto the record, replacing the key columns as well, so passing an
        ''' existing record re-keys it. No return type is declared, so callers get the record back
        ''' as Object.
        ''' </summary>
        Public Function Map(aSource As InfoFieldStub, ByVal aDestination As RndvWfIi)

            If (aSource Is Nothing) Then
                Throw New ArgumentNullException("aSource")
            End If

            ' aDestination is passed ByVal, so a record created here reaches the caller only
            ' through the return value.
            If (aDestination Is Nothing) Then
                aDestination = New RndvWfIi
            End If

            aDestination.WF = aSource.ParentId
            aDestination.IC = aSource.InfoCard
            aDestination.ICNODE = aSource.InfoCardNodeNumber
            ' The stub's Id and Version feed II and IE_VERSION. This overload also writes LOG_HS
            ' and ALLOW_MODIFY but leaves RADIO_BUTTON_GROUP untouched.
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
        ''' Same as the stub overload but from a DTO. Here LOG_HS and ALLOW_MODIFY are left as they
        ''' are, and RADIO_BUTTON_GROUP is written.
        ''' </summary>
        Public Function Map(aSource As InfoFieldDTO, ByVal aDestination As RndvWfIi)

            If (aSource Is Nothing) Then
                Throw New ArgumentNullException("aSource")
            End If

            If (aDestination Is Nothing) Then
                aDestination = New RndvWfIi
            End If

            ' The five key fields are read through .Value, so each one must hold a value.
            ' ParentId, InfoCard, InfoCardNodeNumber, ID and InfoFieldNodeNumber all have to be
            ' set before this call.
            aDestination.WF = aSource.ParentId.Value
            aDestination.IC = aSource.InfoCard.Value
            aDestination.ICNODE = aSource.InfoCardNodeNumber.Value
            aDestination.II = aSource.ID.Value
            aDestination.IINODE = aSource.InfoFieldNodeNumber.Value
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
            aDestination.LC_VERSION = aSource.LifecycleVersion
            aDestination.SS = aSource.Status
            aDestination.IDENTIFIER = aSource.Identifier
            aDestination.AR = aSource.AccessRight
            aDestination.RADIO_BUTTON_GROUP = aSource.RadioButtonGroup
            ' As in the stub overload, the result is typed Object and is the record that was
            ' passed in, or the newly created one.
            Map = aDestination

        End Function

    End Class

End Namespace
