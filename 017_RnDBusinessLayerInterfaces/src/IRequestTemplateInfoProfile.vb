' Fetches one info profile entry of a request template in full, keyed by template id, version,
' profile id and sequence.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Public Interface IRequestTemplateInfoProfile


    Function GetFull(aRequestTemplateId As decimal, aRequestTemplateVersion As Decimal, aInfoProfileId As Decimal, aSeq As Decimal) As RequestTemplateInfoProfileFullDTO


End Interface
