Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Sample.SampleState
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Structures
Imports RnD.BusinessLayer.EF.Base

Namespace Sample
Partial Public Class SampleMethodCellOutputPropagation
  Inherits BusinessObject
End Class
End Namespace
