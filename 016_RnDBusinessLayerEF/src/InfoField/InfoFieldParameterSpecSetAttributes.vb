' Manages the attributes attached to a parameter within an info field spec set. Rows are keyed by
' IP, VERSION, IE, IE_SEQ and PR_SEQ, with AUSEQ ordering attributes under that key. The three
' audit overrides build the audit record for add, update and delete, naming the info field's short
' description. GetSequenceNumber hands out the next AUSEQ. GetFull and GetAttribute read attribute
' definitions from RndvAu and attach their formats and value lists. The value-list helper is
' created lazily and then reused by every call on the same instance.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace InfoField

    Partial Public Class InfoFieldParameterSpecSetAttributes
        Inherits Attribute.AttributeBase(Of RndvIpIePsAu, RndvIpIePs)
        Implements IInfoFieldParameterSpecSetAttributes

        Public Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Private mAttributeValueList As Attribute.AttributeValueList

        Private ReadOnly Property AttributeValueList As Attribute.AttributeValueList
            Get
                ' Built on first access with this instance's Session and reused afterwards, so
                ' classes that never touch value lists never construct one.
                If mAttributeValueList Is Nothing Then mAttributeValueList = New Attribute.AttributeValueList(Session)
                Return mAttributeValueList
            End Get
        End Property

        ''' <summary>
        ''' Returns the details of the UPDATED action for the AUDIT TRAIL
        ''' </summary>
        Protected Friend Overrides Function GetUpdatedState(aEntity As Object) As Attribute.AttributeAuditDetails

            ' If the entity is not an RndvIpIePsAu, Values is left unset and only What is filled
            ' in.
            Dim lAttributeAuditDetails = New Attribute.AttributeAuditDetails

            Dim lSpecSetAttribute = TryCast(aEntity, RndvIpIePsAu)

            If lSpecSetAttribute IsNot Nothing Then

                Dim lValues = New Dictionary(Of String, Object)

                ' The info field header is looked up by the attribute's IE and IE_VERSION so the
                ' audit entry can show the field's short description instead of its numeric id.
                Dim lInfoField = New InfoFieldDefinition.InfoFieldDefinition(Session).GetHeader(lSpecSetAttribute.IE, lSpecSetAttribute.IE_VERSION)

                lValues.Add("IE_SHORT_DESC", lInfoField.ShortDescription)

                lAttributeAuditDetails.Values = lValues

            End If

            lAttributeAuditDetails.What = What.INFOFIELDPARAMETERSPECSETATTRIBUTE_UPDATED.GetDescription()

            Return lAttributeAuditDetails

        End Function

        ''' <summary>
        ''' Returns the details of the ADDED action for the AUDIT TRAIL
        ''' </summary>
        Protected Friend Overrides Function GetAddedState(aEntityObject As Object) As Attribute.AttributeAuditDetails

            Dim lAttributeAuditDetails = New Attribute.AttributeAuditDetails

            ' Same steps as GetUpdatedState; only the What text differs.
            Dim lSpecSetAttribute = TryCast(aEntityObject, RndvIpIePsAu)

            If lSpecSetAttribute IsNot Nothing Then
                Dim lValues = New Dictionary(Of String, Object)

                Dim lInfoField = New InfoFieldDefinition.InfoFieldDefinition(Session).GetHeader(lSpecSetAttribute.IE, lSpecSetAttribute.IE_VERSION)

                lValues.Add("IE_SHORT_DESC", lInfoField.ShortDescription)

                lAttributeAuditDetails.Values = lValues
            End If

            lAttributeAuditDetails.What = What.INFOFIELDPARAMETERSPECSETATTRIBUTE_ADDED.GetDescription()

            Return lAttributeAuditDetails

        End Function

        ''' <summary>
        ''' Returns the details of the DELETED action for the AUDIT TRAIL
        ''' </summary>
        Protected Friend Overrides Function GetDeletedState(aEntity As Object) As Attribute.AttributeAuditDetails

            Dim lAttributeAuditDetails = New Attribute.AttributeAuditDetails

            ' Same steps as the other audit overrides; the What text marks a deletion.
            Dim lSpecSetAttribute = TryCast(aEntity, RndvIpIePsAu)

            If lSpecSetAttribute IsNot Nothing Then

                Dim lValues = New Dictionary(Of String, Object)

                Dim lInfoField = New InfoFieldDefinition.InfoFieldDefinition(Session).GetHeader(lSpecSetAttribute.IE, lSpecSetAttribute.IE_VERSION)

                lValues.Add("IE_SHORT_DESC", lInfoField.ShortDescription)

                lAttributeAuditDetails.Values = lValues

            End If

            lAttributeAuditDetails.What = What.INFOFIELDPARAMETERSPECSETATTRIBUTE_DELETED.GetDescription()

            Return lAttributeAuditDetails

        End Function

        Protected Overrides Function GetSequenceNumber(aParentInstance As RndvIpIePs) As Decimal

            ' Local holds entities the context is tracking, including added rows not yet saved, so
            ' a number already given out in the current unsaved batch is not handed out again.
            Dim lSequence = (From lUvipiepsau In Session.Context.RndvIpIePsAu.Local
                Where lUvipiepsau.IP = aParentInstance.IP _
                    AndAlso lUvipiepsau.VERSION = aParentInstance.VERSION _
                    AndAlso lUvipiepsau.IE = aParentInstance.IE _
                    AndAlso lUvipiepsau.IE_SEQ = aParentInstance.IE_SEQ _
                    AndAlso lUvipiepsau.PR_SEQ = aParentInstance.PR_SEQ).ToList

            ' Stored rows are added next. A row that is both tracked and stored appears twice,
            ' which does not change the Max. Example: unsaved AUSEQ 3 plus stored 1 and 2 gives a
            ' maximum of 3, so the method returns 4.
            lSequence.AddRange(Session.Context.RndvIpIePsAu.Where(Function(aX) aX.IP = aParentInstance.IP _
                    AndAlso aX.VERSION = aParentInstance.VERSION _
                    AndAlso aX.IE = aParentInstance.IE _
                    AndAlso aX.IE_SEQ = aParentInstance.IE_SEQ _
                    AndAlso aX.PR_SEQ = aParentInstance.PR_SEQ).ToList)

            ' With no attributes under this parent, numbering starts at 1.
            If Not lSequence.Any Then Return 1

            Return lSequence.[Select](Function(aX) aX.AUSEQ).Max() + 1

        End Function

        Public Function GetFull(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal, aInfoFieldId As Decimal, aInfoFieldSequence As Decimal, aParameterSequence As Decimal) As IEnumerable(Of AttributeDTO) Implements IInfoFieldParameterSpecSetAttributes.GetFull

            ' Filters on all five key parts and orders by AUSEQ. The rows are mapped to DTOs and
            ' materialized so the loop below can set Format on them.
            Dim lSql = (From lUvipiepsau In Session.Context.RndvIpIePsAu
                Where lUvipiepsau.IP = aInfoProfileId _
                    AndAlso lUvipiepsau.VERSION = aInfoProfileVersion _
                    AndAlso lUvipiepsau.IE = aInfoFieldId _
                    AndAlso lUvipiepsau.IE_SEQ = aInfoFieldSequence _
                    AndAlso lUvipiepsau.PR_SEQ = aParameterSequence
                Order By lUvipiepsau.AUSEQ
                Select lUvipiepsau).Select(CustomMapper.RndvIpIePsAu_DtoCompiled).ToList

            For Each lUvipiepsau In lSql

                ' Resolves the active (or default) version of the attribute definition from the
                ' DTO's ID and ObjectVersion. Format is copied from that version and stays as
                ' mapped when no RndvAu row is found.
                Dim lActiveVersion = VersionValidator.TryGetActiveOrDefaultVersion(Of RndvAu)(lUvipiepsau.ID.Value, lUvipiepsau.ObjectVersion.Value, True)

                Dim lAttribute = Session.Context.RndvAu.
                    Where(Function(lAttr) lAttr.AU = lUvipiepsau.ID AndAlso lAttr.VERSION = lActiveVersion.Version).FirstOrDefault

                If lAttribute IsNot Nothing Then
                    lUvipiepsau.Format = lAttribute.FORMAT
                End If

            Next

            ' Value lists are filled on the same in-memory DTOs, and AsQueryable wraps that list,
            ' so the result is not queried again.
            FillValueList(lSql.AsQueryable)

            Return lSql.AsQueryable

        End Function

        Public Function MapToSpecSetAttributes(aInfoFieldId As Decimal, aInfoFieldVersion As Decimal, aParameterSequence As Decimal,
                                               lParameterAttributes As IEnumerable(Of AttributeDTO)) As IEnumerable(Of AttributeDTO) Implements IInfoFieldParameterSpecSetAttributes.MapToSpecSetAttributes

            '' we need to assign the SECONDARY PARENT as the Parameter
            For Each lAttribute In lParameterAttributes
                ' Each DTO passed in is changed in place and the same sequence is returned. The
                ' arguments become the secondary parent's id, version and sequence.
                lAttribute.SecondaryParentId = aInfoFieldId
                lAttribute.SecondaryParentVersion = aInfoFieldVersion
                lAttribute.SecondaryParentSequence = aParameterSequence
            Next
            Return lParameterAttributes
        End Function

        Public Function GetAttribute(aAu As Decimal, aVersion As Decimal, Optional aDownloadValueList As Boolean = True) As AttributeDTO Implements IInfoFieldParameterSpecSetAttributes.GetAttribute

            Dim lAttr As New AttributeDTO

            Dim lVersion = aVersion

            ' A version of -1 means the active version is used. For example, GetAttribute(12, -1)
            ' resolves the active version of attribute 12, while GetAttribute(12, 3) reads version
            ' 3 directly.
            If aVersion = -1 Then
                lVersion = VersionValidator.GetActiveVersion(Of RndvAu)(aAu, aVersion)
            End If

            Dim lAttribute = Session.Context.RndvAu.FindFast(Session.Context, aAu, lVersion)
            CustomMapper.Map(lAttribute, lAttr)

            ' Without the GMP licence, CommentRequired is forced to False whatever is stored.
            lAttr.CommentRequired = If(Session.Licenses.RnDSuiteGMP, lAttr.CommentRequired, NullableBool.False)

            ' Callers can pass False to skip loading the value list when only the definition is
            ' needed.
            If aDownloadValueList Then
                lAttr.ValueList = AttributeValueList.FillValueList(lAttribute, lAttr.ValueListType, Nothing, lAttribute.FORMAT, False, False)
            End If

            ' SqlValue carries the statement only for SQL-type value lists. For any other type it
            ' is Nothing.
            lAttr.SqlValue = If(lAttr.ValueListType = ValueListType.SQL, AttributeValueList.GetSqlStatement(lAttribute), Nothing)

            Return lAttr

        End Function

    End Class

End Namespace
