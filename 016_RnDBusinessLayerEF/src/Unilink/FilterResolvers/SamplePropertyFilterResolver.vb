' Filters and orders the sample records linked to one parent record. The constructor stores the
' object context, the parent id and the property filters. FilterExpressions maps each filter name
' to a predicate that compares one DTO property with the filter's string value, parsing that value
' first when the property is numeric, a date or an enum. GetKeyOfOrderedResult reads the parent's
' linked sample ids in SEQ order and returns the key of the first one found in a result set.
' GetKeyOfObject builds a key of the same shape for a single DTO.
Imports System.Data.Entity.Core.Objects
Imports RnD.BusinessLayer.EF.Unilink.Utils
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace Unilink.FilterResolvers
  Public Class SamplePropertyFilterResolver
    Inherits ProperyFilterResolverBase(Of SampleFullDTO)
    ''' <summary>
    ''' One dictionary is shared by every instance; the FilterExpressions getter builds it on its
    ''' first call and reuses it after that.
    ''' </summary>
    Private Shared mFilterExpresion As Dictionary(Of String, Func(Of IEnumerable(Of SampleFullDTO), String, IEnumerable(Of SampleFullDTO)))
    Private mPropertyFilters As Dictionary(Of String, String)
    ''' <summary>
    ''' This is bound as parameter p0 of the ordering query, where it is matched against the RQ
    ''' column.
    ''' </summary>
    Private ReadOnly mParentId As Decimal
    Private ReadOnly mObjectContext As ObjectContext
    ''' <summary>
    ''' The context and parent id are only read by GetKeyOfOrderedResult, so a resolver that never
    ''' orders results needs no usable context.
    ''' </summary>
    Public Sub New(ByVal aObjectContext As ObjectContext, aPropertyFilters As Dictionary(Of String, String), ByVal aParentId As Decimal)
      Me.PropertyFilters = aPropertyFilters
      Me.mParentId = aParentId
      Me.mObjectContext = aObjectContext
    End Sub


    ''' <summary>
    ''' Returns the key of the earliest sample in the parent's SEQ order that also appears in
    ''' aResult. For example, if the query yields ids 7, 3, 9 and aResult holds ids 3 and 9, the
    ''' result is {"ID","3"}. It returns Nothing when none of the ids match, including when aResult
    ''' is empty or the parent has no linked rows.
    ''' </summary>
    Protected Overrides Function GetKeyOfOrderedResult(aResult As IEnumerable(Of SampleFullDTO)) As Dictionary(Of String, String)
      ' Entity SQL with SELECT VALUE returns the SC column as bare Decimal values rather than
      ' rows. The @p0 placeholder is filled by the ObjectParameter named "p0", which is given
      ' without the @.
      Dim lCmdText = $"SELECT VALUE entity.SC from RnDConnection.RndvRqSc AS entity WHERE entity.RQ = @p0 ORDER BY entity.SEQ"
      Dim lParams = New ObjectParameter() {
        New ObjectParameter("p0", mParentId)
      }
      ' ToList runs the query once, so the database is not queried again inside the loop.
      Dim lOrderedTestKeys As List(Of Decimal) = mObjectContext.CreateQuery(Of Decimal)(lCmdText, lParams).ToList()
      For Each lKey In lOrderedTestKeys
        ' Each id triggers a linear scan of aResult, so the cost grows with ids times results.
        ' Iterating in SEQ order means the first hit found is the earliest one.
        Dim lDto = aResult.FirstOrDefault(Function(x) x.ID.Value = lKey)
        If lDto IsNot Nothing Then Return New Dictionary(Of String, String) From {
          {"ID", lDto.ID.ToString()}
        }
      Next

      Return Nothing
    End Function

    ''' <summary>
    ''' Uses the same single "ID" entry and ToString formatting as GetKeyOfOrderedResult, so keys
    ''' from the two methods can be compared.
    ''' </summary>
    Protected Overrides Function GetKeyOfObject(aObject As SampleFullDTO) As Dictionary(Of String, String)
      Return New Dictionary(Of String, String) From {
          {"ID", aObject.ID.ToString()}
        }
    End Function

    ''' <summary>
    ''' Filter names do not always match DTO property names. For example, SampleTypeID reads
    ''' TemplateId, ShortDescription reads CodeMask, IsActive reads Active and LifeCycleID reads
    ''' LifeCycle.
    ''' </summary>
    Protected Overrides ReadOnly Property FilterExpressions As Dictionary(Of String, Func(Of IEnumerable(Of SampleFullDTO), String, IEnumerable(Of SampleFullDTO)))
      Get
        ' The dictionary is filled in a local variable and stored in the shared field only once
        ' every entry has been added.
        If mFilterExpresion Is Nothing Then
          Dim lFilterExpresion = New Dictionary(Of String, Func(Of IEnumerable(Of SampleFullDTO), String, IEnumerable(Of SampleFullDTO)))
          ' String filters compare the property directly with the raw filter value, without any
          ' parsing.
          lFilterExpresion.Add("SampleTypeShortDescription", Function(aSource, aFilterValue) aSource.Where(Function(x) x.TemplateShortDescription = aFilterValue))
          lFilterExpresion.Add("ShortDescription", Function(aSource, aFilterValue) aSource.Where(Function(x) x.CodeMask = aFilterValue))
          ' For numeric filters, AndAlso skips rows whose value is null before Decimal.Parse runs.
          ' Parse is called for each remaining row and throws on text that is not a number. Since
          ' decimals compare by value, "5" matches a stored 5.00.
          lFilterExpresion.Add("SampleTypeID", Function(aSource, aFilterValue) aSource.Where(Function(x) x.TemplateId.HasValue AndAlso x.TemplateId.Value = Decimal.Parse(aFilterValue)))
          lFilterExpresion.Add("SampleTypeVersion", Function(aSource, aFilterValue) aSource.Where(Function(x) x.TemplateVersion.HasValue AndAlso x.TemplateVersion.Value = Decimal.Parse(aFilterValue)))
          lFilterExpresion.Add("SampleContext", Function(aSource, aFilterValue) aSource.Where(Function(x) x.SampleContext.HasValue AndAlso x.SampleContext.Value = Decimal.Parse(aFilterValue)))
          lFilterExpresion.Add("ShelfLifeValue", Function(aSource, aFilterValue) aSource.Where(Function(x) x.ShelfLifeValue.HasValue AndAlso x.ShelfLifeValue.Value = Decimal.Parse(aFilterValue)))
          lFilterExpresion.Add("ShelfLifeUnit", Function(aSource, aFilterValue) aSource.Where(Function(x) x.ShelfLifeUnit = aFilterValue))
          ' DateTimeOffset equality compares UTC instants, so the same moment written with a
          ' different offset still matches. Any difference in time, down to the tick, excludes the
          ' row.
          lFilterExpresion.Add("SamplingDate", Function(aSource, aFilterValue) aSource.Where(Function(x) x.SamplingDate.HasValue AndAlso x.SamplingDate.Value = DateTimeOffset.Parse(aFilterValue)))
          lFilterExpresion.Add("CreationDate", Function(aSource, aFilterValue) aSource.Where(Function(x) x.CreationDate.HasValue AndAlso x.CreationDate.Value = DateTimeOffset.Parse(aFilterValue)))
          lFilterExpresion.Add("CreatedBy", Function(aSource, aFilterValue) aSource.Where(Function(x) x.CreatedBy.HasValue AndAlso x.CreatedBy.Value = Decimal.Parse(aFilterValue)))
          lFilterExpresion.Add("Priority", Function(aSource, aFilterValue) aSource.Where(Function(x) x.Priority.HasValue AndAlso x.Priority.Value = Decimal.Parse(aFilterValue)))
          lFilterExpresion.Add("LabelFormat", Function(aSource, aFilterValue) aSource.Where(Function(x) x.LabelFormat = aFilterValue))
          lFilterExpresion.Add("DescriptionDocument", Function(aSource, aFilterValue) aSource.Where(Function(x) x.DescriptionDocument = aFilterValue))
          lFilterExpresion.Add("DescriptionDocumentVersion", Function(aSource, aFilterValue) aSource.Where(Function(x) x.DescriptionDocumentVersion.HasValue AndAlso x.DescriptionDocumentVersion.Value = Decimal.Parse(aFilterValue)))
          lFilterExpresion.Add("Study", Function(aSource, aFilterValue) aSource.Where(Function(x) x.Study.HasValue AndAlso x.Study.Value = Decimal.Parse(aFilterValue)))
          lFilterExpresion.Add("Date1", Function(aSource, aFilterValue) aSource.Where(Function(x) x.Date1.HasValue AndAlso x.Date1.Value = DateTimeOffset.Parse(aFilterValue)))
          lFilterExpresion.Add("Date2", Function(aSource, aFilterValue) aSource.Where(Function(x) x.Date2.HasValue AndAlso x.Date2.Value = DateTimeOffset.Parse(aFilterValue)))
          lFilterExpresion.Add("Date3", Function(aSource, aFilterValue) aSource.Where(Function(x) x.Date3.HasValue AndAlso x.Date3.Value = DateTimeOffset.Parse(aFilterValue)))
          lFilterExpresion.Add("Date4", Function(aSource, aFilterValue) aSource.Where(Function(x) x.Date4.HasValue AndAlso x.Date4.Value = DateTimeOffset.Parse(aFilterValue)))
          lFilterExpresion.Add("Date5", Function(aSource, aFilterValue) aSource.Where(Function(x) x.Date5.HasValue AndAlso x.Date5.Value = DateTimeOffset.Parse(aFilterValue)))
          ' Enum-typed properties are compared with the value EnumConverter produces from the
          ' filter string.
          lFilterExpresion.Add("AllowAnyParameterProfile", Function(aSource, aFilterValue) aSource.Where(Function(x) x.AllowAnyParameterProfile = EnumConverter(Of NullableBool)(aFilterValue)))
          lFilterExpresion.Add("ModifyReason", Function(aSource, aFilterValue) aSource.Where(Function(x) x.ModifyReason = aFilterValue))
          lFilterExpresion.Add("SampleClass", Function(aSource, aFilterValue) aSource.Where(Function(x) x.SampleClass = aFilterValue))
          lFilterExpresion.Add("LogHistory", Function(aSource, aFilterValue) aSource.Where(Function(x) x.LogHistory = EnumConverter(Of NullableBool)(aFilterValue)))
          lFilterExpresion.Add("AllowModify", Function(aSource, aFilterValue) aSource.Where(Function(x) x.AllowModify = EnumConverter(Of AllowModify)(aFilterValue)))
          lFilterExpresion.Add("IsActive", Function(aSource, aFilterValue) aSource.Where(Function(x) x.Active = EnumConverter(Of NullableBool)(aFilterValue)))
          lFilterExpresion.Add("LifeCycleID", Function(aSource, aFilterValue) aSource.Where(Function(x) x.LifeCycle.HasValue AndAlso x.LifeCycle.Value = Decimal.Parse(aFilterValue)))
          lFilterExpresion.Add("LifeCycleVersion", Function(aSource, aFilterValue) aSource.Where(Function(x) x.LifeCycleVersion.HasValue AndAlso x.LifeCycleVersion.Value = Decimal.Parse(aFilterValue)))
          lFilterExpresion.Add("Status", Function(aSource, aFilterValue) aSource.Where(Function(x) x.Status.HasValue AndAlso x.Status.Value = Decimal.Parse(aFilterValue)))
          lFilterExpresion.Add("AccessRight", Function(aSource, aFilterValue) aSource.Where(Function(x) x.AccessRight = EnumConverter(Of Global.RnD.Common.Enums.AccessRight)(aFilterValue)))
          lFilterExpresion.Add("ExecutionStartDate", Function(aSource, aFilterValue) aSource.Where(Function(x) x.ExecutionStartDate.HasValue AndAlso x.ExecutionStartDate.Value = DateTimeOffset.Parse(aFilterValue)))
          lFilterExpresion.Add("ExecutionEndDate", Function(aSource, aFilterValue) aSource.Where(Function(x) x.ExecutionEndDate.HasValue AndAlso x.ExecutionEndDate.Value = DateTimeOffset.Parse(aFilterValue)))
          lFilterExpresion.Add("Description", Function(aSource, aFilterValue) aSource.Where(Function(x) x.Description = aFilterValue))
          mFilterExpresion = lFilterExpresion
        End If
        ' Every call returns the same shared dictionary instance.
        Return mFilterExpresion
      End Get
    End Property


  End Class
End Namespace
