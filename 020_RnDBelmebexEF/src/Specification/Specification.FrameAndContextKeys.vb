' Supports specification creation. GetValidatedFrame turns a frame value and context into the
' active frame row. SetPpKeyValues rewrites the creation DTO's five CONTEXT_KEY strings into a
' five-slot ContextKeys list. TryAddToCache registers the DTO in the session's specification cache
' under a key built from material, frame and context. SpecCanBeCreated reports that cache result,
' so creation is allowed only when SetValue returns True.
Option Strict On
Option Explicit On

Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Customizations.Interfaces
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.ContextKeys
Imports RnD.BusinessLayer.EF.Core
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Belmebex.Results
Imports RnD.BusinessLayer.EF.Belmebex.Parameters
Imports RnD.BusinessLayer.EF.Model.Material
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports System.Web.Http.OData.Query
Imports System.Net.Http
Imports System.Data.Entity
Imports System.Web
Imports RnD.BusinessLayer.EF.Frames.FrameContexts

Namespace Specification
  Partial Public Class Specification
    Inherits BusinessObject
    Implements ISpecification

#Region "Private Methods"

#Region "ImportHelper"

    ''' <summary>
    ''' Throws a BusinessException when the value is empty or when no active frame matches both
    ''' value and context. Otherwise the matched row only supplies FR and FR_VERSION, and the row
    ''' returned is fetched again with FindFast, using the version that VersionValidator reports as
    ''' active.
    ''' </summary>
    Private Function GetValidatedFrame(aFrameValue As String, aFrameContext As Decimal) As RndvFr
      If (String.IsNullOrEmpty(aFrameValue)) Then
        Throw New BusinessException(GetTranslatedException("FrameRequired"))
      End If

      Dim lRndvFrame = (From lRndvFr In Session.Context.RndvFr
                        Where lRndvFr.FR_VALUE = aFrameValue AndAlso lRndvFr.CONTEXT = aFrameContext AndAlso lRndvFr.ACTIVE = NullableBool.True
                        Select lRndvFr).FirstOrDefault()

      If (lRndvFrame Is Nothing) Then
        Throw New BusinessException(GetTranslatedException("FrameWithContextNotActive"))
      Else
        Dim lFrameVersion = lRndvFrame.FR_VERSION
        Dim lFrameRevision = lRndvFrame.FR
        Dim lActiveVersion = VersionValidator.GetActiveVersion(Of RndvFr)(lFrameRevision, lFrameVersion, aFrameContext)

        Return Session.Context.RndvFr.FindFast(Session.Context, lFrameRevision, lActiveVersion, aFrameContext)
      End If
    End Function

#End Region

    Private Sub SetPpKeyValues(aCreationObject As CreateSpecificationDTO)
      ' Context 0 blanks all five key strings, so every slot below is then written as an empty
      ' key.
      If aCreationObject.Context = 0 Then
        aCreationObject.CONTEXT_KEY1 = String.Empty
        aCreationObject.CONTEXT_KEY2 = String.Empty
        aCreationObject.CONTEXT_KEY3 = String.Empty
        aCreationObject.CONTEXT_KEY4 = String.Empty
        aCreationObject.CONTEXT_KEY5 = String.Empty
      End If

      ' Existing keys come first, then Nothing pads the list to five entries, so slots 0 to 4 can
      ' be assigned by position.
      Dim lContextKeyList = New List(Of ContextKeyDTO)(5)

      If aCreationObject.ContextKeys IsNot Nothing AndAlso aCreationObject.ContextKeys.Count > 0 Then
        lContextKeyList.AddRange(aCreationObject.ContextKeys)
        lContextKeyList.AddRange(Enumerable.Repeat(Of ContextKeyDTO)(Nothing, 5 - aCreationObject.ContextKeys.Count))
      Else
        lContextKeyList.AddRange(Enumerable.Repeat(Of ContextKeyDTO)(Nothing, 5))
      End If

      AddContextKeyValue(1, lContextKeyList, aCreationObject.CONTEXT_KEY1)
      AddContextKeyValue(2, lContextKeyList, aCreationObject.CONTEXT_KEY2)
      AddContextKeyValue(3, lContextKeyList, aCreationObject.CONTEXT_KEY3)
      AddContextKeyValue(4, lContextKeyList, aCreationObject.CONTEXT_KEY4)
      AddContextKeyValue(5, lContextKeyList, aCreationObject.CONTEXT_KEY5)

      aCreationObject.ContextKeys = lContextKeyList
    End Sub

    Private Sub AddContextKeyValue(aIndex As Integer, aContextKeysList As List(Of ContextKeyDTO), aContextKey As String)
      If Not String.IsNullOrWhiteSpace(aContextKey) Then
        ' An existing entry with this Sequence is updated wherever it sits in the list; otherwise
        ' slot aIndex-1 is replaced, whatever entry occupied it.
        Dim lUpdateSpceContextKey = aContextKeysList.FirstOrDefault(Function(aContextKeyDTO) aContextKeyDTO IsNot Nothing AndAlso aContextKeyDTO.Sequence = aIndex)

        If lUpdateSpceContextKey IsNot Nothing Then
          lUpdateSpceContextKey.Value = aContextKey
        Else
          aContextKeysList(aIndex - 1) = SetEmptyContextKey(aIndex, aContextKey)
        End If
      Else
        ' A blank key still yields an entry with an empty Value, so each index from 1 to 5 ends up
        ' with an entry.
        aContextKeysList(aIndex - 1) = SetEmptyContextKey(aIndex)
      End If
    End Sub

    ''' <summary>
    ''' Integer indexes widen to Decimal for Sequence, and omitting aValue gives an empty Value.
    ''' </summary>
    Private Function SetEmptyContextKey(aIndex As Decimal, Optional aValue As String = "") As ContextKeyDTO
      Return New ContextKeyDTO() With {.Sequence = aIndex, .Value = aValue}
    End Function

    Private Function SpecCanBeCreated(aCreationObject As CreateSpecificationDTO) As Boolean
      Return TryAddToCache(aCreationObject)
    End Function

    Private Function TryAddToCache(aCreationObject As CreateSpecificationDTO) As Boolean
      ' Material M1, frame F2 and context 5 give the key M1_F2_5.
      Dim lCacheKey = aCreationObject.MaterialValue & "_" & aCreationObject.FrameNumber & "_" & aCreationObject.Context

      Return Session.SpecificationCache.SetValue(lCacheKey, aCreationObject)
    End Function

#End Region

  End Class
End Namespace
