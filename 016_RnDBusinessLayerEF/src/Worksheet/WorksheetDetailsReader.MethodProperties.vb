' Loads method-level values for one page of a worksheet's rows and attaches them to the matching
' detail rows. It first builds a list of property names from the requested columns plus a fixed
' set of extras. It then reads properties for the current methods through MethodPropertyReader,
' sets FixedPosition on each row and adds competence information. Finally it reads reanalyzed
' methods through ReanalyzedMethodPropertyReader, reusing the same name list after moving some
' names out of it. Both phases find the target row by ROWNR through GetRow.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces

Namespace Worksheet
  Partial Friend Class WorksheetDetailsReader
    Inherits SessionObject

    ''' <summary>
    ''' Only worksheet rows with aSkipRows &lt; ROWNR &lt;= aLastRow are read; for example,
    ''' aSkipRows = 20 and aLastRow = 40 covers rows 21 to 40. Results are appended to each row's
    ''' MethodProperties, so rows should arrive without earlier method entries.
    ''' </summary>
    Private Sub FillSampleMethodProperties(aWorksheetDetailsRows As List(Of WorksheetDetailsData.WorksheetDetailsRow), _
                                           aAssignedSamples As List(Of Global.RnD.Model.EF.RndvWsSc), _
                                           aAssignedMethods As List(Of Global.RnD.Model.EF.RndvWsScMe), _
                                           aWorksheetId As Decimal, _
                                           aSkipRows As Integer, _
                                           aLastRow As Integer, _
                                           aMethodProperties As List(Of WorksheetDetailsColumnDefinition))
      Dim lPropertyNames As List(Of String) = (From x In aMethodProperties Select x.PropertyName).ToList()
      ' The value, format and editable properties are added only when at least one requested
      ' column is something else. If only those three were requested, they are already in the
      ' list. An empty column list adds none of them.
      If lPropertyNames.Any(Function(x) Not ((x = mMethodValueDoubleProperty OrElse x = mMethodFormatProperty OrElse x = mMethodResultEditablePropery))) Then
        lPropertyNames.Add(mMethodValueDoubleProperty)
        lPropertyNames.Add(mMethodFormatProperty)
        lPropertyNames.Add(mMethodResultEditablePropery)
      End If
      ' These names are always appended, so lPropertyNames can hold duplicates until the Distinct
      ' below.
      lPropertyNames.Add(mSampleShortDescription)
      lPropertyNames.Add(mMethodShortDescription)
      lPropertyNames.Add(mMethodDefinitionVersionProperty)
      lPropertyNames.Add(mMethodUsedEquipmentId)
      lPropertyNames.Add(mMethodUsedEquipmentVersion)
      lPropertyNames.Add(mMethodExecutionEndDate)
      lPropertyNames.Add(mStatusEntitySetName)

      ' The join uses the full eight-part key including REANALYSIS. The RndvScMe side unwraps its
      ' nullable REANALYSIS with .Value so both anonymous key types have matching member types and
      ' the join compiles.
      Dim lMethodKeys = (From wsscme In Session.Context.RndvWsScMe.Join(Session.Context.RndvScMe, _
                                                                Function(wsscme) New With {wsscme.SC, wsscme.PG, wsscme.PGNODE, wsscme.PA, wsscme.PANODE, wsscme.ME, wsscme.MENODE, wsscme.REANALYSIS}, _
                                                                Function(scme) New With {scme.SC, scme.PG, scme.PGNODE, scme.PA, scme.PANODE, scme.ME, scme.MENODE, .REANALYSIS = scme.REANALYSIS.Value}, _
                                                                Function(wsscme, scme) New With {.wsscme = wsscme, .scme = scme}) _
                         Where wsscme.wsscme.WS = aWorksheetId AndAlso wsscme.wsscme.ROWNR > aSkipRows AndAlso wsscme.wsscme.ROWNR <= aLastRow _
                         Select New DataReader.Data.MethodKeys With {.SampleId = wsscme.wsscme.SC, .ParameterGroupId = wsscme.wsscme.PG, .ParameterGroupNode = wsscme.wsscme.PGNODE, _
                                                                     .ParameterId = wsscme.wsscme.PA, .ParameterNode = wsscme.wsscme.PANODE, .MethodId = wsscme.wsscme.ME, .MethodNode = wsscme.wsscme.MENODE})

      If lMethodKeys.Any Then
        ' Duplicates are removed only in this branch. If there are no current methods, the
        ' reanalysis phase receives the list undeduplicated.
        lPropertyNames = (From lProperty In lPropertyNames Select lProperty Distinct).ToList

        ' The dictionary maps an entity set name to the properties read from it. The empty key
        ' means the method record itself, and the status set contributes its style and
        ' allow-modify flags.
        Dim lMethodProperties = MethodPropertyReader.ReadProperties(lMethodKeys, New Dictionary(Of String, List(Of String))() From {{"", lPropertyNames},
                                                                                                                                    {mStatusEntitySetName, New List(Of String)() From {mStatusStyleProperty,
                                                                                                                                                                                     mStatusAllowModifyProperty}}}, Nothing)

        ' FixedPosition is checked by sample, parameter and method only, ignoring group and node
        ' numbers. A row is True when any assigned method with that match is fixed and False
        ' otherwise. When nothing is assigned, the value comes from the configuration. Rows whose
        ' sample has no SC value are left unchanged.
        For Each lRow In aWorksheetDetailsRows
          Dim lSample = aAssignedSamples.FirstOrDefault(Function(y) y.SC = lRow.SampleId)
          If lSample.SC.HasValue Then
            Dim lMethods = From y In aAssignedMethods Where y.SC = lSample.SC AndAlso y.PA = lRow.ParameterId AndAlso y.ME = lRow.MethodId
            If lMethods.Any Then
              Dim lMethod = lMethods.FirstOrDefault(Function(x) x.FIXED_POSITION = NullableBool.True)
              lRow.FixedPosition = If(lMethod IsNot Nothing, NullableBool.True, NullableBool.False)
            Else
              lRow.FixedPosition = GetFixedPositionFromConfiguration(aWorksheetId, lRow, lSample)
            End If
          End If
        Next

        ' Each property record is matched to assigned methods on all seven key parts. The same
        ' record instance is then added to every row that method occupies, so a change to it shows
        ' in all of those rows.
        For Each lMethodProperty In lMethodProperties
          Dim lSampleId = lMethodProperty.Keys.SampleId
          Dim lParameterGroupId = lMethodProperty.Keys.ParameterGroupId
          Dim lParameterGroupNode = lMethodProperty.Keys.ParameterGroupNode
          Dim lParameterId = lMethodProperty.Keys.ParameterId
          Dim lParameterNode = lMethodProperty.Keys.ParameterNode
          Dim lMethodId = lMethodProperty.Keys.MethodId
          Dim lMethodNode = lMethodProperty.Keys.MethodNode
          For Each lAssignedMethod In aAssignedMethods.Where(Function(x) x.SC = lSampleId AndAlso x.PG = lParameterGroupId AndAlso x.PGNODE = lParameterGroupNode AndAlso _
                                                                          x.PA = lParameterId AndAlso x.PANODE = lParameterNode AndAlso x.ME = lMethodId AndAlso x.MENODE = lMethodNode)

            Dim lWorksheetdetailsRow = GetRow(lAssignedMethod.ROWNR, aWorksheetDetailsRows)
            Dim lMethodVersion As Object
            ' Competence is evaluated only when the method version was read. A Nothing version
            ' becomes a null Decimal?, and other values are converted with the invariant culture
            ' so the decimal separator does not depend on the user's locale.
            If lMethodProperty.Items.TryGetValue("MT_VERSION", lMethodVersion) Then
              Dim lVersion As Decimal? = If(lMethodVersion Is Nothing, CType(Nothing, Decimal?), Convert.ToDecimal(lMethodVersion, Globalization.CultureInfo.InvariantCulture))
              ' For ordinary requests the certificate is checked for the current user and training
              ' mode is off. For training requests the certificate is forced True, and training
              ' mode depends on whether the method has competences at all.
              If Not Competence.IsTrainingRequest(lMethodProperty.Keys.SampleId) Then
                lMethodProperty.CompetenceCertificate = Competence.CheckCertification(lMethodProperty.Keys.MethodId, lVersion, Session.User.UserId)
                lMethodProperty.TrainingMode = False
              Else
                lMethodProperty.TrainingMode = Competence.MethodHasCompetences(lMethodProperty.Keys.MethodId, lVersion)
                lMethodProperty.CompetenceCertificate = True  'Indicate that it is possible to write a result
              End If

            End If

            lWorksheetdetailsRow.MethodProperties.Add(lMethodProperty)
          Next
        Next
      End If

      'For reanalyzed methods we need to be able to show a status as reanalyzed in the grid
      Dim lReanalyzedMethodKeys = (From wsscme In Session.Context.RndvWsScMe.Join(Session.Context.RndvRScMe, _
                                                                          Function(wsscme) New With {wsscme.SC, wsscme.PG, wsscme.PGNODE, wsscme.PA, wsscme.PANODE, wsscme.ME, wsscme.MENODE, wsscme.REANALYSIS}, _
                                                                          Function(scme) New With {scme.SC, scme.PG, scme.PGNODE, scme.PA, scme.PANODE, scme.ME, scme.MENODE, scme.REANALYSIS}, _
                                                                          Function(wsscme, scme) New With {.wsscme = wsscme, .scme = scme}) _
                                  Where wsscme.wsscme.WS = aWorksheetId AndAlso wsscme.wsscme.ROWNR > aSkipRows AndAlso wsscme.wsscme.ROWNR <= aLastRow AndAlso wsscme.wsscme.REANALYSIS = wsscme.scme.REANALYSIS _
                                  Select New DataReader.Data.ReanalyzedMethodKeys With {.SampleId = wsscme.wsscme.SC, .ParameterGroupId = wsscme.wsscme.PG, .ParameterGroupNode = wsscme.wsscme.PGNODE, _
                                                                                        .ParameterId = wsscme.wsscme.PA, .ParameterNode = wsscme.wsscme.PANODE, .MethodId = wsscme.wsscme.ME, .MethodNode = wsscme.wsscme.MENODE, _
                                                                                        .Reanalysis = wsscme.wsscme.REANALYSIS})

      ' The name list is adjusted here before the reanalyzed read, so this phase depends on the
      ' state left by the current-method phase.
      If lReanalyzedMethodKeys.Any Then
        Dim lReanalyzedMethodPropertyNames As New List(Of String)
        ' When the string value is requested, it is read from the reanalyzed record itself. Both
        ' value properties are taken off the method list, so they are not read twice. The double
        ' value is removed only in this case.
        If lPropertyNames.Contains(mMethodValueStringProperty) Then
          lReanalyzedMethodPropertyNames.Add(mMethodValueStringProperty)
          lPropertyNames.Remove(mMethodValueDoubleProperty)
          lPropertyNames.Remove(mMethodValueStringProperty)
        End If
        'The status of a reanalyzed method is always a reanalyzed status
        lReanalyzedMethodPropertyNames.Add(String.Concat(mStatusEntitySetName, ".", mStatusDescriptionProperty))
        ' The status description is read from the reanalyzed record rather than from the method,
        ' which gives reanalyzed rows a reanalyzed status.
        lPropertyNames.Remove(String.Concat(mStatusEntitySetName, ".", mStatusDescriptionProperty))

        ' The remaining names in lPropertyNames, including the sample and method descriptions and
        ' the equipment fields, are read through the method entity set. The status set contributes
        ' only its style here.
        Dim lReanalyzedMethodProperties = ReanalyzedMethodPropertyReader.ReadProperties(lReanalyzedMethodKeys, New Dictionary(Of String, List(Of String))() From {{"", lReanalyzedMethodPropertyNames},
                                                                                                                                                                    {mStatusEntitySetName, New List(Of String)() From {mStatusStyleProperty}},
                                                                                                                                                                    {mMethodEntitySetName, lPropertyNames}}, Nothing)

        For Each lReanalyzedMethodProperty In lReanalyzedMethodProperties
          Dim lSampleId = lReanalyzedMethodProperty.Keys.SampleId
          Dim lParameterGroupId = lReanalyzedMethodProperty.Keys.ParameterGroupId
          Dim lParameterGroupNode = lReanalyzedMethodProperty.Keys.ParameterGroupNode
          Dim lParameterId = lReanalyzedMethodProperty.Keys.ParameterId
          Dim lParameterNode = lReanalyzedMethodProperty.Keys.ParameterNode
          Dim lMethodId = lReanalyzedMethodProperty.Keys.MethodId
          Dim lMethodNode = lReanalyzedMethodProperty.Keys.MethodNode
          ' Every reanalyzed record is marked as not modifiable before it is attached. No status
          ' allow-modify value is read for these records.
          lReanalyzedMethodProperty.Items.Add(mStatusAllowModifyProperty, AllowModify.No.GetDescription())
          For Each lAssignedMethod In aAssignedMethods.Where(Function(x) x.SC = lSampleId AndAlso x.PG = lParameterGroupId AndAlso x.PGNODE = lParameterGroupNode AndAlso _
                                                                          x.PA = lParameterId AndAlso x.PANODE = lParameterNode AndAlso x.ME = lMethodId AndAlso x.MENODE = lMethodNode)

            Dim lWorksheetdetailsRow = GetRow(lAssignedMethod.ROWNR, aWorksheetDetailsRows)
            ' The reanalyzed data is wrapped in a new MethodProperties that shares the same Items
            ' dictionary. No competence or training values are set on it, unlike the records from
            ' the first phase.
            lWorksheetdetailsRow.MethodProperties.Add(New DataReader.Data.MethodProperties With {.Items = lReanalyzedMethodProperty.Items, .Keys = lReanalyzedMethodProperty.Keys})

          Next
        Next
      End If
    End Sub


  End Class
End Namespace
