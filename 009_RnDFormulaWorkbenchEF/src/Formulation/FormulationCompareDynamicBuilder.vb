' Builds and runs Entity SQL text that lists the materials of several formulation requests side by
' side with one chosen value per material, so the requests can be compared. BuildDynamicQuery is
' the entry point: it filters the material view by request ids, splits the value field on
' underscores to pick a row of EntityMapping, and for non-material comparisons left-joins a detail
' view filtered on the ids carried in those tokens. The column-name fields are used both by
' BuildSelectClause and by MapResult, so the SELECT list and the record reader use the same names.
' MapResult turns each returned record into a flat FormulationMaterialComparisonDTO.
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports System.Data.Common
Imports System.Globalization
Imports System.Text

Namespace Formulation

    Public Class FormulationCompareDynamicBuilder
        Inherits BusinessObject

        ''' <summary>
        ''' Created on first use with this object's Session; only the current-price branch of
        ''' BuildDynamicQuery reads it, to look up the BOM header of each request.
        ''' </summary>
        Private mFormulationBomHeader As RnD.BusinessLayer.Interfaces.FWB.Formulation.IFormulationBomHeader

        Private ReadOnly Property FormulationBomHeader As RnD.BusinessLayer.Interfaces.FWB.Formulation.IFormulationBomHeader
            Get
                If (mFormulationBomHeader Is Nothing) Then
                    mFormulationBomHeader = New FormulationBomHeader(Session)
                End If

                Return mFormulationBomHeader
            End Get
        End Property

        Public Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Column names of the material view, used both to write the SELECT list and to read the
        ''' resulting records by name, so a rename here changes both sides together.
        ''' </summary>
        Dim Request As String = "RQ"
        Dim MaterialUniqueId As String = "UNIQUE_ID"
        Dim MaterialParent As String = "PARENT"
        Dim MaterialLevel As String = "LEVEL"
        Dim MaterialOrder As String = "ORDER"
        Dim MaterialValue As String = "MATERIAL_VALUE"
        Dim MaterialDescription As String = "DESCRIPTION"

        'each tuple: Comparison type / Field name/ Property name / Entity
        Private Shared EntityMapping As New List(Of Tuple(Of String, String, String, String)) From {
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Material), "MATERIAL_VALUE", "MaterialValue", GetType(RnD.Model.EF.RndvFmMat).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Material), "DESCRIPTION", "Description", GetType(RnD.Model.EF.RndvFmMat).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Material), "UNIT", "Unit", GetType(RnD.Model.EF.RndvFmMat).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Material), "QUANTITY", "Quantity", GetType(RnD.Model.EF.RndvFmMat).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Material), "RELATIVE_QTY", "RelativeQuantity", GetType(RnD.Model.EF.RndvFmMat).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Material), "RESCALED_QTY", "RescaledQuantity", GetType(RnD.Model.EF.RndvFmMat).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Material), "ROLLEDUP_QTY", "RolledupQuantity", GetType(RnD.Model.EF.RndvFmMat).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Material), "SP_VERSION", "SpecificationVersion", GetType(RnD.Model.EF.RndvFmMat).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Material), "SP", "Specification", GetType(RnD.Model.EF.RndvFmMat).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.ProcessStep), "QUANTITY", "Quantity", GetType(RnD.Model.EF.RndvFmPs).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.ProcessStep), "CONTRIBUTED_QUANTITY", "ContributedQuantity", GetType(RnD.Model.EF.RndvFmPs).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.CalculatedProcessStep), "QUANTITY", "Quantity", GetType(RnD.Model.EF.RndvFmCPs).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.CalculatedProcessStep), "VALUE_S", "ValueS", GetType(RnD.Model.EF.RndvFmCPs).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Attribute), "VALUE", "Value", GetType(RnD.Model.EF.RndvFmMatAu).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.SubrecipeAttribute), "VALUE", "Value", GetType(RnD.Model.EF.RndvFmMatAu).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Component), "QUANTITY", "Quantity", GetType(RnD.Model.EF.RndvFmComp).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.RolledupComponent), "ROLLEDUP_QUANTITY", "RolledupQuantity", GetType(RnD.Model.EF.RndvFmRolledupComp).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.Price), "PRICE", "Price", GetType(RnD.Model.EF.RndvFmMatPrice).Name),
            New Tuple(Of String, String, String, String)(EnumExtensions.GetDescription(ComparisonType.ContributedPrice), "CONTRIBUTED_PRICE", "ContributedPrice", GetType(RnD.Model.EF.RndvFmMatPrice).Name)
        }

        ''' <summary>
        ''' Writes the seven fixed columns of alias r, then the chosen value column from the given
        ''' alias; for example ("QUANTITY", "s") gives "SELECT r.RQ, r.UNIQUE_ID, r.PARENT, r.LEVEL,
        ''' r.ORDER, r.MATERIAL_VALUE, r.DESCRIPTION, s.QUANTITY ".
        ''' </summary>
        Private Sub BuildSelectClause(ByRef aSelect As StringBuilder, aValueField As String, aNavigationPropertyEntity As String)
            ' When the value column is already one of the r columns, it is projected only once.
            Dim lValueColumn As String = String.Format(", {0}.{1}", aNavigationPropertyEntity, aValueField)
            If aNavigationPropertyEntity = "r" AndAlso (String.Equals(aValueField, MaterialValue, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(aValueField, MaterialDescription, StringComparison.OrdinalIgnoreCase)) Then
                lValueColumn = String.Empty
            End If
            aSelect.AppendFormat("SELECT r.{0}, r.{1}, r.{2}, r.{3}, r.{4}, r.{5}, r.{6}{7} ",
                                 Request, MaterialUniqueId, MaterialParent, MaterialLevel, MaterialOrder, MaterialValue, MaterialDescription, lValueColumn)
        End Sub

        ''' <summary>
        ''' Turns the request ids into one parenthesised OR chain; ids 5 and 8 give "WHERE (r.RQ = 5
        ''' OR r.RQ = 8)". Each element must hold a value, as param.Value throws on an empty
        ''' Decimal?. The text ends without a space, so callers start their extra conditions with
        ''' one.
        ''' </summary>
        Private Sub BuildMatWhereClause(ByRef aWhere As StringBuilder, aWhereParameters As List(Of Decimal?))
            Dim whereparameter As String = "("
            For Each param As Decimal? In aWhereParameters
                whereparameter = whereparameter & "r.RQ = " & param.Value.ToString & " OR "
            Next
            ' Drops the final " OR " (four characters). With an empty list the string is just "("
            ' and Substring gets a negative length, which throws ArgumentOutOfRangeException, so
            ' at least one id is required.
            whereparameter = whereparameter.Substring(0, whereparameter.Length - 4)
            whereparameter = whereparameter & ")"
            aWhere.AppendFormat("WHERE {0}", whereparameter)
        End Sub

        ''' <summary>
        ''' Map result of query
        ''' </summary>
        Private Sub MapResult(ByRef aResults As List(Of FormulationMaterialComparisonDTO), aValueField As String, aQueryResult As IQueryable(Of DbDataRecord))
            ' A Nothing queryable, left by the price branch when no LO was found, adds no rows.
            ' Enumerating the queryable is what sends the query to the database.
            If (aQueryResult IsNot Nothing) Then
                For Each record As DbDataRecord In aQueryResult
                    Dim rec As New FormulationMaterialComparisonDTO
                    ' Numeric columns are read through their text and parsed with the invariant
                    ' culture; a null in any of these five columns becomes an empty string and
                    ' makes Decimal.Parse throw.
                    rec.RequestId = Decimal.Parse(record(Request).ToString, CultureInfo.InvariantCulture)
                    rec.MaterialUniqueID = Decimal.Parse(record(MaterialUniqueId).ToString, CultureInfo.InvariantCulture)
                    rec.Parent = Decimal.Parse(record(MaterialParent).ToString, CultureInfo.InvariantCulture)
                    rec.Level = Decimal.Parse(record(MaterialLevel).ToString, CultureInfo.InvariantCulture)
                    rec.Order = Decimal.Parse(record(MaterialOrder).ToString, CultureInfo.InvariantCulture)
                    rec.MaterialValue = record(MaterialValue).ToString
                    rec.MaterialDescription = record(MaterialDescription).ToString
                    ' The value column is read by the bare field name, such as QUANTITY, which is
                    ' the name Entity SQL gives a projected s.QUANTITY; a null value becomes an
                    ' empty string.
                    rec.DisplayedValue = record(aValueField).ToString
                    ' Each DTO starts with an empty child list; no nesting is built here, Parent
                    ' and Level are only copied.
                    rec.Children = New List(Of FormulationMaterialComparisonDTO)
                    aResults.Add(rec)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Accepts only an optional leading sign, digits and a decimal point in the invariant
        ''' culture, so "12" and "-3.5" pass while "12a", "1,000", " 12" or Nothing throw
        ''' ArgumentException. The reformatted number, not the raw input, is what gets placed in the
        ''' query text.
        ''' </summary>
        Private Shared Function ToQueryNumber(aValue As Object) As String
            Dim lNumber As Decimal
            If Not Decimal.TryParse(CStr(aValue), NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, lNumber) Then
                Throw New ArgumentException("The value field holds an invalid identifier.")
            End If
            Return lNumber.ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Returns one DTO per matching material row across all given requests, with DisplayedValue
        ''' taken from the selected column. aValueField is Property_Id for process steps, calculated
        ''' steps and attributes, Property_PcType_Lo for prices with an optional fourth token 1 for
        ''' the current LO, and just the property name for materials. Comparison types without a
        ''' branch below, such as Component, yield an empty list.
        ''' </summary>
        Public Function BuildDynamicQuery(aListOfFormulations As List(Of Decimal?), aValueField As String, aComparisonType As ComparisonType) As List(Of FormulationMaterialComparisonDTO)

            Dim lSelect As New StringBuilder
            Dim lFrom As New StringBuilder
            Dim lWhere As New StringBuilder
            Dim lResultQueryable As IQueryable(Of DbDataRecord) = Nothing

            Dim lResults As New List(Of FormulationMaterialComparisonDTO)()

            ' Built first because every branch appends its own " AND ..." conditions to this
            ' clause.
            BuildMatWhereClause(lWhere, aListOfFormulations)

            ' "Quantity_12" splits into "Quantity" and "12"; RemoveEmptyEntries makes
            ' "Quantity__12" give the same two tokens.
            Dim lEntityTokens As String() = aValueField.Split(New Char() {"_"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim lEntityToken As String = lEntityTokens(0)
            Dim lEntityPROptions As Object = Nothing
            If lEntityTokens.Length > 1 Then
                lEntityPROptions = lEntityTokens(1)
            End If
            ' Matches the first token against the property name (Item3, ignoring case) and the
            ' comparison type's description against Item1; the branches read Item2 directly, so
            ' the token must name a property mapped for that type. "Quantity" with ProcessStep
            ' yields column QUANTITY.
            Dim lEntityMapping = EntityMapping.Find(Function(x) x.Item3.Equals(lEntityToken, StringComparison.OrdinalIgnoreCase) AndAlso x.Item1.Equals(EnumExtensions.GetDescription(aComparisonType)))

            Select Case aComparisonType
                Case ComparisonType.Material
                    ' Material values come straight from the entity in Item4 under alias r, with
                    ' no join; "Quantity" gives "... r.DESCRIPTION, r.QUANTITY FROM
                    ' RnDConnection.RndvFmMat AS r WHERE (...)".
                    BuildSelectClause(lSelect, lEntityMapping.Item2, "r")
                    lFrom.AppendFormat("FROM RnDConnection.{0} AS r ", lEntityMapping.Item4)

                    ' Append changes lSelect in place, so the finished text runs SELECT, FROM,
                    ' WHERE in that order.
                    Dim lCompleteQuery As String = lSelect.Append(lFrom).Append(lWhere).ToString
                    lResultQueryable = Session.Context.AsObjectContext.CreateQuery(Of DbDataRecord)(lCompleteQuery)
                    MapResult(lResults, lEntityMapping.Item2, lResultQueryable)
                Case ComparisonType.ProcessStep

                    Dim lPSJoining As New StringBuilder
                    BuildSelectClause(lSelect, lEntityMapping.Item2, "s")

                    lPSJoining.AppendFormat("LEFT JOIN RnDConnection.RndvFmPs AS s ON (s.RQ = r.RQ AND s.MAT = r.UNIQUE_ID) ")
                    lFrom.AppendFormat("FROM RnDConnection.RndvFmMat AS r ")

                    ' "Quantity_12" on requests 5 and 8 gives "WHERE (r.RQ = 5 OR r.RQ = 8) AND
                    ' s.PR = 12"; because this filter tests s, materials with no matching step row
                    ' are left out despite the LEFT JOIN.
                    lWhere.AppendFormat(" AND s.PR = {0}", ToQueryNumber(lEntityPROptions))

                    Dim lCompleteQuery As String = lSelect.Append(lFrom).Append(lPSJoining).Append(lWhere).ToString
                    lResultQueryable = Session.Context.AsObjectContext.CreateQuery(Of DbDataRecord)(lCompleteQuery)
                    MapResult(lResults, lEntityMapping.Item2, lResultQueryable)
                Case ComparisonType.Attribute, ComparisonType.SubrecipeAttribute

                    ' Plain and subrecipe attributes read the same RndvFmMatAu view; the numeric
                    ' attribute type placed in the TYPE filter is what separates them.
                    Dim lAttributeType As Integer = GetAttributeType(aComparisonType)
                    Dim lAttributeJoining As New StringBuilder

                    lAttributeJoining.AppendFormat("LEFT JOIN RnDConnection.RndvFmMatAu AS s ON (s.RQ = r.RQ AND s.MAT = r.UNIQUE_ID) ")
                    BuildSelectClause(lSelect, lEntityMapping.Item2, "s")

                    lFrom.AppendFormat("FROM RnDConnection.RndvFmMat AS r ")
                    ' The second token is the attribute id; "Value_40" adds " AND s.AU = 40 AND
                    ' s.TYPE = " followed by the attribute type's number.
                    lWhere.AppendFormat(" AND s.AU = {0} AND s.TYPE = {1}", ToQueryNumber(lEntityPROptions), lAttributeType)

                    Dim lCompleteQuery As String = lSelect.Append(lFrom).Append(lAttributeJoining).Append(lWhere).ToString
                    lResultQueryable = Session.Context.AsObjectContext.CreateQuery(Of DbDataRecord)(lCompleteQuery)
                    MapResult(lResults, lEntityMapping.Item2, lResultQueryable)
                Case ComparisonType.CalculatedProcessStep
                    Dim lCPSJoining As New StringBuilder
                    lCPSJoining.AppendFormat("LEFT JOIN RnDConnection.RndvFmCPs AS s ON (s.RQ = r.RQ AND s.MAT = r.UNIQUE_ID) ")
                    BuildSelectClause(lSelect, lEntityMapping.Item2, "s")

                    lFrom.AppendFormat("FROM RnDConnection.RndvFmMat AS r ")

                    ' Same shape as the process step branch, but against RndvFmCPs, again
                    ' filtering PR on the second token.
                    lWhere.AppendFormat(" AND s.PR = {0}", ToQueryNumber(lEntityPROptions))

                    Dim lCompleteQuery As String = lSelect.Append(lFrom).Append(lCPSJoining).Append(lWhere).ToString
                    lResultQueryable = Session.Context.AsObjectContext.CreateQuery(Of DbDataRecord)(lCompleteQuery)
                    MapResult(lResults, lEntityMapping.Item2, lResultQueryable)
                Case ComparisonType.Price, ComparisonType.ContributedPrice
                    Dim lPriceJoining As New StringBuilder
                    ' The price view links to materials through MAT_UNIQUE_ID rather than MAT.
                    lPriceJoining.AppendFormat("LEFT JOIN RnDConnection.RndvFmMatPrice AS s ON (s.RQ = r.RQ AND s.MAT_UNIQUE_ID = r.UNIQUE_ID) ")
                    BuildSelectClause(lSelect, lEntityMapping.Item2, "s")

                    lFrom.AppendFormat("FROM RnDConnection.RndvFmMat AS r ")

                    ' Token 1 fills the PC_TYPE_ID filter; tokens 2 and 3 carry the LO id and the
                    ' current flag.
                    lWhere.AppendFormat(" AND s.PC_TYPE_ID = {0}", ToQueryNumber(lEntityTokens(1)))

                    ' Current mode needs exactly four tokens with the last equal to 1:
                    ' "Price_3_7_1" is current and ignores the 7, while "Price_3_7" or
                    ' "Price_3_7_0" filter on LO 7. CInt throws if a fourth token is not numeric.
                    Dim lIsCurrentParameter As Boolean = (lEntityTokens.Count = 4) AndAlso CInt(lEntityTokens(3)) = 1 'value parsed by control price_PC_id_LO2_isfor_current-> this is the parameter in case of current
                    Dim lWhereParameters As Boolean = True

                    'In case of the current LO, we pass BOM Header IDs in the form of parameters list. In case of comparison with defined previouslly selected LOs
                    'We define each LO by ID
                    If lIsCurrentParameter Then
                        ' Collects the LO of each request's BOM header, such as "s.LO = 10 OR s.LO
                        ' = 11"; the IndexOf test only detects whether a first term exists so OR
                        ' goes between terms. Requests without a header are skipped, and a
                        ' repeated LO just repeats a term.
                        Dim lPriceAndLOsAssociation As StringBuilder = New StringBuilder()

                        For Each lItem As Decimal? In aListOfFormulations
                            Dim lBomHeaderEntity As RnD.Model.EF.RndvFmBomHeader = FormulationBomHeader.GetFormulationBomHeaderEntity(lItem.Value)
                            If (lBomHeaderEntity IsNot Nothing) Then
                                If (lPriceAndLOsAssociation.ToString.IndexOf("s.LO", StringComparison.Ordinal) >= 0) Then
                                    lPriceAndLOsAssociation.AppendFormat(" OR s.LO = {0}", lBomHeaderEntity.LO)
                                Else
                                    lPriceAndLOsAssociation.AppendFormat("s.LO = {0}", lBomHeaderEntity.LO)
                                End If
                            End If
                        Next

                        ' When no header was found there is no LO to filter on, so the query is
                        ' not run and the method returns no rows.
                        If Not String.IsNullOrEmpty(lPriceAndLOsAssociation.ToString) Then
                            lWhere.Append(" AND (").Append(lPriceAndLOsAssociation).Append(")")
                        Else
                            'no price displayed
                            lWhereParameters = False
                        End If
                    Else
                        ' Token 2 must exist here; "Price_3" alone fails on the index.
                        lWhere.AppendFormat(" AND s.LO = {0}", ToQueryNumber(lEntityTokens(2)))
                    End If

                    If lWhereParameters Then

                        Dim lCompleteQuery As String = lSelect.Append(lFrom).Append(lPriceJoining).Append(lWhere).ToString
                        lResultQueryable = Session.Context.AsObjectContext.CreateQuery(Of DbDataRecord)(lCompleteQuery)

                    End If
                    ' Runs in both outcomes; when the query was skipped lResultQueryable is still
                    ' Nothing and nothing is added.
                    MapResult(lResults, lEntityMapping.Item2, lResultQueryable)
            End Select

            Return lResults
        End Function

        ''' <summary>
        ''' Supplies the TYPE filter value for the attribute branch; any other comparison type falls
        ''' back to Attribute.
        ''' </summary>
        Private Function GetAttributeType(aComparisonType As ComparisonType) As FormulationAttributeType
            Select Case aComparisonType
                Case ComparisonType.Attribute
                    Return FormulationAttributeType.Attribute
                Case ComparisonType.SubrecipeAttribute
                    Return FormulationAttributeType.SubRecipeAttribute
                Case Else
                    Return FormulationAttributeType.Attribute
            End Select
        End Function

    End Class
End Namespace
