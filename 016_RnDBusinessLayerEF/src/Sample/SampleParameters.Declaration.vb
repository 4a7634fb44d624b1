Imports RnD.BusinessLayer.EF.Base
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Sample

Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model

Imports System.Runtime.CompilerServices


Namespace Sample

	Partial Public Class SampleParameters
		Inherits SavableBusinessObject(Of ParameterStubBase, ParameterStub, ParameterFullDTO)
		Implements ISampleParameters


	End Class

End Namespace
