' Builds and updates enquiry component entities of the EF model. The shared methods work from
' DTOs: one creates a new entity whose key comes from an info field and whose content comes from a
' component, and the other refreshes a few fields of an existing entity. The instance Map
' overloads copy a component and its attached AL and AU records from the Sp entity types onto new
' En entities, taking the component's key fields from a parent RndvEnIi.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Model.EF

Public Class EnquiryComponentAssembler
    ''' <summary>
    ''' Only quantity, parent identifier and order number are overwritten; the key and description
    ''' fields keep their values. The same destination object is returned, so the call can be
    ''' chained.
    ''' </summary>
    Public Shared Function MapEnquiryComponentProperties(aSource As ComponentFullDTO, aDestination As RndvEnIiComp)
        If aSource Is Nothing Then Throw New ArgumentNullException(NameOf(aSource))
        If aDestination Is Nothing Then Throw New ArgumentNullException(NameOf(aDestination))

        With aDestination
            .QUANTITY = aSource.Quantity
            .PARENT_IDENTIFIER = aSource.ParentIdentifier
            .ORDER_NUMBER = aSource.OrderNumber
        End With

        Return aDestination
    End Function
    Public Shared Function CreateEnquiryComponent(aInfoField As InfoFieldDTO, aComponent As ComponentFullDTO) As RndvEnIiComp
        Dim rv As RndvEnIiComp
        Dim newComponent As New RndvEnIiComp()

        With newComponent
            ' Invariant culture makes these numeric conversions independent of the machine's
            ' regional settings, so a string such as "2.5" converts to 2.5 on any machine.
            .EN = Convert.ToDecimal(aInfoField.ParentId, System.Globalization.CultureInfo.InvariantCulture)
            .IC = Convert.ToDecimal(aInfoField.InfoCard, System.Globalization.CultureInfo.InvariantCulture)
            .ICNODE = Convert.ToDecimal(aInfoField.InfoCardNodeNumber, System.Globalization.CultureInfo.InvariantCulture)
            .IINODE = Convert.ToDecimal(aInfoField.InfoFieldNodeNumber, System.Globalization.CultureInfo.InvariantCulture)
            .CP = Convert.ToDecimal(aComponent.ID, System.Globalization.CultureInfo.InvariantCulture)
            .CP_VERSION = Convert.ToDecimal(aComponent.ObjectVersion, System.Globalization.CultureInfo.InvariantCulture)
            .SHORT_DESC = aComponent.ShortDescription
            .DESCRIPTION = aComponent.Description
            .QUANTITY = aComponent.Quantity
            .UNIQUE_ID = aComponent.Identifier
            .PARENT_IDENTIFIER = aComponent.ParentIdentifier
            .ORDER_NUMBER = aComponent.OrderNumber

            rv = newComponent
        End With

        Return rv
    End Function
    ''' <summary>
    ''' Key columns EN, IC, ICNODE and IINODE come from the enquiry info field and the rest from the
    ''' Sp component; UNIQUE_ID and PARENT_IDENTIFIER are not set here, unlike in
    ''' CreateEnquiryComponent.
    ''' </summary>
    Friend Function Map(aRndvSpIiComp As RndvSpIiComp, aRndvEnIi As RndvEnIi) As RndvEnIiComp
        Return New RndvEnIiComp() With {.EN = aRndvEnIi.EN, .IC = aRndvEnIi.IC, .ICNODE = aRndvEnIi.ICNODE, .IINODE = aRndvEnIi.IINODE, .CP = aRndvSpIiComp.CP, .CP_VERSION = aRndvSpIiComp.CP_VERSION, .SHORT_DESC = aRndvSpIiComp.SHORT_DESC, .DESCRIPTION = aRndvSpIiComp.DESCRIPTION, .QUANTITY = aRndvSpIiComp.QUANTITY, .ORDER_NUMBER = aRndvSpIiComp.ORDER_NUMBER, .LOG_HS = aRndvSpIiComp.LOG_HS}
    End Function

    ''' <summary>
    ''' Only AL and IS_DIRECT are copied; no parent key is set on the new record.
    ''' </summary>
    Friend Function Map(aRndvSpIiCompAl As RndvSpIiCompAl) As RndvEnIiCompAl
        Return New RndvEnIiCompAl() With {.AL = aRndvSpIiCompAl.AL, .IS_DIRECT = aRndvSpIiCompAl.IS_DIRECT}
    End Function

    ''' <summary>
    ''' Copies the AU reference, its version, the sequence AUSEQ and the value; no parent key is set
    ''' on the new record.
    ''' </summary>
    Friend Function Map(aRndvSpIiCompAu As RndvSpIiCompAu) As RndvEnIiCompAu
        Return New RndvEnIiCompAu() With {.AU = aRndvSpIiCompAu.AU, .AU_VERSION = aRndvSpIiCompAu.AU_VERSION, .AUSEQ = aRndvSpIiCompAu.AUSEQ, .VALUE = aRndvSpIiCompAu.VALUE}
    End Function

End Class
