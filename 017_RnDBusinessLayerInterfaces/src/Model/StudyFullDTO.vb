' Extends the study header with the study's child collections, so one object carries a whole
' study.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports YAXLib

Namespace Model
    Public Class StudyFullDTO
        Inherits StudyHeaderDTO

        Public Property Attributes As IEnumerable(Of AttributeDTO)
        ''' <summary>
        ''' AccessRights is a List, unlike the IEnumerable collections here, so callers can add or
        ''' remove entries in place.
        ''' </summary>
        Public Overloads Property AccessRights As List(Of AccessRightDTO)
        Public Overloads Property CellSamples As IEnumerable(Of StudyCellSampleDTO)
        Public Overloads Property ConditionSets As IEnumerable(Of StudyConditionSetDTO)
        Public Overloads Property ConditionSetConditions As IEnumerable(Of StudyConditionSetConditionDTO)
        Public Overloads Property InfoCards As IEnumerable(Of StudyInfoCardDTO)
        Public Overloads Property InfoFields As IEnumerable(Of StudyInfoFieldDTO)
        Public Overloads Property Samples As IEnumerable(Of StudySampleDTO)
        Public Overloads Property TimePoints As IEnumerable(Of StudyTimePointDTO)

        ''' <summary>
        ''' YAXDontSerialize keeps TransactionId out of the XML that YAXLib writes, so the value is
        ''' not restored when an object is deserialized.
        ''' </summary>
        <YAXLib.YAXDontSerialize()> Public Overloads Property TransactionId As Long


    End Class
End Namespace
