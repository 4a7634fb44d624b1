' Builds and updates the database records for info fields on a specification's info cards.
' DetermineInfoFieldEntity fills a record from the info field definition, its info profile entry
' and the owning info card stub. Profile settings win over definition settings when they are
' specified. When the record has no value, it gets a default from GetInfoFieldDefaultValueForSpec,
' which reads the parent specification, a folder or specification user attribute, or a fixed
' value, then formats it. UpdateInfoField loads a stored record, keeps only the reported
' differences, copies the stub back onto it and records the comment and kind of change.
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.EF.Session
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Belmebex.InfoCards
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.Common.Model
Imports RnD.Model.EF
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ValueList
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Belmebex.EF.ModelAssemblers
Imports KellermanSoftware.CompareNetObjects

Namespace Specification
Partial Public Class SpecificationInfoField
    Inherits InfoFieldBase(Of SpecificationInfoCardRecord, SpecificationInfoItemRecord, SpecificationInfoItemLayoutRecord)
    Implements ISpecificationInfoField

    ''' <summary>
    ''' Fills and returns the same record passed in. When aIsNewEntity is False, the existing
    ''' ALLOW_MODIFY is kept, a display title changed on the operational side is preserved, and
    ''' translations are determined at the end.
    ''' </summary>
    Public Function DetermineInfoFieldEntity(aInfoField As SpecificationInfoItemRecord, aInfoCardStub As InfoCardStub, aInfoFieldDefinition As RndvIe, aInfoPofileInfoField As RndvIpIe, aInfoFieldNodeNumber As Decimal, aInfoFieldDefinitionVersion As Decimal, Optional aIsNewEntity As Boolean = True) As SpecificationInfoItemRecord
        With aInfoFieldDefinition
            aInfoField.IINODE = aInfoFieldNodeNumber
            aInfoField.II_SHORT_DESC = .SHORT_DESC
            aInfoField.II = aInfoPofileInfoField.IE
            aInfoField.IE_VERSION = aInfoFieldDefinitionVersion
            aInfoField.SP = aInfoCardStub.ParentId
            aInfoField.SP_VERSION = aInfoCardStub.ParentVersion
            aInfoField.IC = aInfoCardStub.ID
            aInfoField.ICNODE = aInfoCardStub.NodeNumber
            aInfoField.POS_X = aInfoPofileInfoField.POS_X
            aInfoField.POS_Y = aInfoPofileInfoField.POS_Y
            ' Done instead of InfoFieldAssambler.Map(.)
            If aIsNewEntity Then aInfoField.ALLOW_MODIFY = AllowModify.Inherit
            aInfoField.ACTIVE = NullableBool.Yes
            ' A NotSpecified profile setting falls back to the definition. For example, a profile
            ' HIDDEN of NotSpecified takes the definition's HIDDEN, while any other profile value
            ' replaces it. MANDATORY and HIDDEN below follow the same rule.
            aInfoField.IS_PROTECTED = If(aInfoPofileInfoField.IS_PROTECTED = ThreeState.NotSpecified, .IS_PROTECTED, aInfoPofileInfoField.IS_PROTECTED)
            aInfoField.MANDATORY = If(aInfoPofileInfoField.MANDATORY = ThreeState.NotSpecified, .MANDATORY, aInfoPofileInfoField.MANDATORY)
            aInfoField.HIDDEN = If(aInfoPofileInfoField.HIDDEN = ThreeState.NotSpecified, .HIDDEN, aInfoPofileInfoField.HIDDEN)
            ' This check runs before DSP_TITLE is overwritten, because it is given the record's
            ' current title.
            Dim lWasDisplayTitleModifiedOnOperationalSide = WasDisplayTitleModifiedOnOperationalSide(aInfoField.DSP_TITLE,
                                                                                                          aInfoCardStub.ID,
                                                                                                          .IE,
                                                                                                          aInfoPofileInfoField.SEQ)
            ' New records always get a fresh title. Existing ones are retitled only if nobody
            ' changed the title operationally. The profile title wins when it is non-empty;
            ' otherwise the definition title is used.
            If aIsNewEntity OrElse Not lWasDisplayTitleModifiedOnOperationalSide Then
                aInfoField.DSP_TITLE = If(String.IsNullOrEmpty(aInfoPofileInfoField.DSP_TITLE), .DSP_TITLE, aInfoPofileInfoField.DSP_TITLE)
            End If
            aInfoField.COMMENT_REQUIRED = .COMMENT_REQUIRED
            ' Both display sizes are converted with the invariant culture, so the result does not
            ' depend on the server's locale settings.
            aInfoField.DSP_LEN = Convert.ToDecimal(aInfoPofileInfoField.DSP_LEN, CultureInfo.InvariantCulture)
            aInfoField.DSP_ROWS = Convert.ToDecimal(aInfoPofileInfoField.DSP_ROWS, CultureInfo.InvariantCulture)
            aInfoField.DSP_TP = .DSP_TP
            ' A default is computed only for an empty value, so values that are already stored
            ' survive a re-determination.
            If String.IsNullOrEmpty(aInfoField.IIVALUE) Then
                aInfoField.IIVALUE = GetInfoFieldDefaultValueForSpec(aInfoFieldDefinition, aInfoPofileInfoField, aInfoCardStub.ParentId, aInfoCardStub.ParentVersion)
            End If
            Dim lValue As Double
            ' IIVALUEF gets a numeric copy only when the text parses as a Double under the current
            ' culture. For non-numeric text such as "abc", it keeps whatever it held before.
            If Double.TryParse(aInfoField.IIVALUE, lValue) Then
                aInfoField.IIVALUEF = lValue
            End If
            aInfoField.CALC_FORMULA = aInfoPofileInfoField.CALC_FORMULA
            aInfoField.IDENTIFIER = aInfoPofileInfoField.IDENTIFIER
            aInfoField.RADIO_BUTTON_GROUP = aInfoPofileInfoField.RADIO_BUTTON_GROUP
            ' All three life cycle fields on the definition must be set, otherwise a translated
            ' BusinessException is raised before any version lookup.
            If Not .LC.HasValue OrElse Not .LC_VERSION.HasValue OrElse Not .SC_LC.HasValue Then Throw New BusinessException(GetTranslatedException("InfoFieldLifeCycle"))
            ' LC_VERSION becomes the highest VERSION in RndvLc for the definition's SC_LC. The
            ' result is cached per SC_LC id in the session cache, so the query runs once per id.
            ' First throws if that life cycle has no rows.
            aInfoField.LC_VERSION = DirectCast(Session, IBusinessLayerSession).Cache.LifeCycleVersionCache.GetOrAdd(.SC_LC.Value, Function(aId)
                                                                                                   Return Session.Context.RndvLc _
                                                                                                       .Where(Function(lSplc) lSplc.LC = .SC_LC) _
                                                                                                       .OrderByDescending(Function(lSplc) lSplc.VERSION) _
                                                                                                       .Select(Function(lSplc) lSplc.VERSION) _
                                                                                                       .First()
                                                                                               End Function)

            ' Translations are only refreshed for records that already exist.
            If Not aIsNewEntity Then DetermineInfoFieldTranslations(aInfoField, aInfoFieldDefinition, aInfoPofileInfoField)
        End With
        Return aInfoField
    End Function

    ''' <summary>
    ''' Get overruled IE given IpIe
    ''' </summary>
    ''' <param name="aIpIe">IpIe</param>
    ''' <param name="aVersion">Version</param>
    ''' <returns>IE</returns>
    Public Function GetOverruledInfoFieldDefinition(aIpIe As RndvIpIe, aVersion As Decimal) As RndvIe Implements ISpecificationInfoField.GetOverruledInfoFieldDefinition
        ' Resolution is left entirely to the base class.
        Return MyBase.GetOverruledInfoField(aIpIe, aVersion)
    End Function

    ''' <summary>
    ''' Chooses the default by DEF_VAL_TP and returns it formatted for the field's data type and
    ''' format. Unhandled attribute levels yield an empty string before formatting.
    ''' </summary>
    Protected Function GetInfoFieldDefaultValueForSpec(aInfoFieldDefinition As RndvIe, aInfoPofileInfoField As RndvIpIe, aParentId As Decimal, aParentVersion As Decimal) As String
        With aInfoFieldDefinition
            Dim lDefaultValue As String = String.Empty
            ' The parent specification is loaded up front. It is needed by the Standard and folder
            ' attribute branches.
            Dim lRndvSp = Session.Context.RndvSp.FindFast(Session.Context, aParentId, aParentVersion)
            Dim lInfoFieldDefinitionIdentityUser As Decimal
            If Not String.IsNullOrEmpty(aInfoFieldDefinition.IEVALUE) Then
                ' For attribute defaults, IEVALUE holds the attribute id. If it is empty or not a
                ' decimal, the id stays 0.
                Decimal.TryParse(aInfoFieldDefinition.IEVALUE, lInfoFieldDefinitionIdentityUser)
            End If
            Select Case aInfoFieldDefinition.DEF_VAL_TP
                Case DefaultValueType.Standard
                    ' Standard defaults read the specification property whose name is stored in
                    ' IEVALUE.
                    lDefaultValue = lRndvSp.GetValueByPropertyName(aInfoFieldDefinition.IEVALUE, False)
                Case DefaultValueType.Attribute
                    If aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.FolderUserAttribute.GetDescription() Then
                        ' Takes the lowest-AUSEQ value of the attribute on the specification's
                        ' folder at its folder version. A missing row or null value becomes an
                        ' empty string.
                        Dim lRndvFrAuValue = (From lUvfrau In Session.Context.RndvFrAu
                                              Where lUvfrau.FR = lRndvSp.FR _
                                                        AndAlso lUvfrau.FR_VERSION = lRndvSp.FR_VERSION _
                                                        AndAlso lUvfrau.AU = lInfoFieldDefinitionIdentityUser
                                              Order By lUvfrau.AUSEQ
                                              Select lUvfrau.VALUE
                                             ).FirstOrDefault()
                        lDefaultValue = If(String.IsNullOrEmpty(lRndvFrAuValue), String.Empty, lRndvFrAuValue)
                    ElseIf aInfoFieldDefinition.DEF_AU_LEVEL = ObjectType.SpecificationUserAttribute.GetDescription Then
                        ' Unlike the folder case, this matches on the specification id only, not
                        ' on its version, and again takes the lowest-AUSEQ value.
                        Dim lRndvSpAuValue = (From lUvspau In Session.Context.RndvSpAu
                                              Where lUvspau.SP = aParentId _
                                                        AndAlso lUvspau.AU = lInfoFieldDefinitionIdentityUser
                                              Order By lUvspau.AUSEQ
                                              Select lUvspau.VALUE
                                             ).FirstOrDefault()
                        lDefaultValue = If(String.IsNullOrEmpty(lRndvSpAuValue), String.Empty, lRndvSpAuValue)
                    End If
                Case DefaultValueType.Fixed
                    ' For fixed defaults, a non-empty profile IEVALUE overrides the definition's
                    ' IEVALUE.
                    Dim lValueToBeConverted = If(String.IsNullOrEmpty(aInfoPofileInfoField.IEVALUE), aInfoFieldDefinition.IEVALUE, aInfoPofileInfoField.IEVALUE)
                    If aInfoFieldDefinition.DATA_TP = DataType.DateType AndAlso Not String.IsNullOrEmpty(lValueToBeConverted) Then
                        ' Date fields evaluate the fixed text as an expression instead of copying
                        ' it. A non-empty DateTime default raises NotSupportedException.
                        lDefaultValue = OracleDateExpressionEvaluator.Evaluate(lValueToBeConverted)
                    ElseIf .DATA_TP = DataType.DateTime AndAlso Not String.IsNullOrEmpty(lValueToBeConverted) Then
                        Throw New NotSupportedException()
                    Else
                        lDefaultValue = lValueToBeConverted
                    End If
                Case Else
                    ' Any other default value type is rejected, so a definition must declare one
                    ' of the three kinds.
                    Throw New BusinessException(BusinessError.InfoFieldDefaultValueTypeNotSpecified)
            End Select

            Return FormatInfoFieldValue(aInfoFieldDefinition.DATA_TP, aInfoFieldDefinition.FORMAT, lDefaultValue)
        End With
    End Function


#Region "Update Info Field methods"

    Friend Overrides Function UpdateInfoField(aInfoFieldStub As InfoFieldStub, aComparisonResult As ComparisonResult) As InfoFieldDTO
        ' The record is located by parent id and version, info card, card node number and field
        ' node number. An unknown key raises ArgumentException.
        Dim lDbInfoField = Session.Context.RndvSpIi.FindFast(Session.Context, aInfoFieldStub.ParentId, aInfoFieldStub.ParentVersion, aInfoFieldStub.InfoCard, aInfoFieldStub.InfoCardNodeNumber, aInfoFieldStub.InfoFieldNodeNumber)
        If lDbInfoField Is Nothing Then Throw New ArgumentException(String.Format(CustomConstants.Culture, "Info Field which we want to update was not found!"))
        Dim lInfoField = SpecificationInfoFieldAssambler.Map(lDbInfoField)

        ' These are read before the mapping calls below, so the later steps use the comment, value
        ' list and lookup pointer as they arrived on the stub.
        Dim lComment = aInfoFieldStub.Comment
        Dim lValueList = aInfoFieldStub.ValueList
        Dim lLookUpPtrIe = aInfoFieldStub.LookUpPtrIe

        ' Narrows the comparison result to the differences relevant to this DTO before the stub is
        ' copied onto the database record.
        aComparisonResult.SetObjectDifferenceOnly(lInfoField)
        CustomMapper.Map(lInfoField, aInfoFieldStub)
        SpecificationInfoFieldAssambler.Map(aInfoFieldStub, lDbInfoField)

        lDbInfoField.WHY = lComment
        ' The change is logged as a link modification for linked-document fields and as a result
        ' modification otherwise.
        lDbInfoField.WHAT = If(lDbInfoField.DSP_TP = DisplayType.LinkedDocument, What.ModifyWorkableLinkResults.GetDescription(), What.ModifyWorkableResults.GetDescription())

        ' Copies the stub back into the DTO so the returned object reflects the update.
        CustomMapper.Map(aInfoFieldStub, lInfoField)
        ' The value list type is derived from the lookup pointer, and localizable values are then
        ' written to the stored record.
        InfoCardValueList.UpdateLocalizableValues(lDbInfoField, lDbInfoField.RndvIe, lValueList, InfoCardValueList.GetValueListType(lLookUpPtrIe), False)
        ' The returned DTO carries the caller's parent version rather than the one mapped from the
        ' stored record.
        lInfoField.ParentVersion = aInfoFieldStub.ParentVersion

        Return lInfoField
    End Function

#End Region

End Class
End Namespace
