' Property bags that pair a dictionary of named values with a typed key object identifying the
' record the values belong to. Each bag class differs only in the key type it is given, except for
' one method bag that adds two flags. The reanalysis key types inherit from the method and
' method-cell keys and add a reanalysis number.
Imports System.Collections.Generic
Imports RnD.Model.EF

Namespace DataReader.Data

	Class SampleInfoFields
		Inherits DataPropertiesBase(Of SampleInfoFieldKeys)

	End Class
	''' <summary>
	''' Neither Items nor Keys is initialized here, so both stay Nothing until a caller assigns
	''' them.
	''' </summary>
	Public Class DataPropertiesBase(Of TKeys)
		Public Property Items As Dictionary(Of String, Object)
		Public Property Keys As TKeys
	End Class


	''' <summary>
	''' This repeats every MethodKeys field and adds CellId instead of inheriting from MethodKeys,
	''' so a MethodCellKeys cannot be used where a MethodKeys is expected.
	''' </summary>
	Public Class MethodCellKeys
		Public Property SampleId As Decimal
		Public Property ParameterGroupId As Decimal
		Public Property ParameterGroupNode As Decimal
		Public Property ParameterId As Decimal
		Public Property ParameterNode As Decimal
		Public Property MethodId As Decimal
		Public Property MethodNode As Decimal
		Public Property CellId As Decimal
	End Class

	Class MethodCellProperties
		Inherits DataPropertiesBase(Of MethodCellKeys)
	End Class

	Class MethodAttrs
		Inherits DataPropertiesBase(Of MethodKeys)
	End Class

	Public Class MethodKeys
		Public Property SampleId As Decimal
		Public Property ParameterGroupId As Decimal
		Public Property ParameterGroupNode As Decimal
		Public Property ParameterId As Decimal
		Public Property ParameterNode As Decimal
		Public Property MethodId As Decimal
		Public Property MethodNode As Decimal
	End Class

	Class MethodProperties
		Inherits DataPropertiesBase(Of MethodKeys)
		''' <summary>
		''' These are public fields, not properties, so anything that reflects over properties only
		''' will not see them.
		''' </summary>
		Public TrainingMode As Boolean
		Public CompetenceCertificate As Boolean
	End Class

	Public Class ReanalyzedMethodCellKeys
		Inherits MethodCellKeys
		Public Property Reanalysis As Decimal
	End Class

	Class ReanalyzedMethodCellProperties
		Inherits DataPropertiesBase(Of ReanalyzedMethodCellKeys)

	End Class

	Public Class ReanalyzedMethodKeys
		Inherits MethodKeys
		Public Property Reanalysis As Decimal
	End Class

	Class ReanalyzedMethodProperties
		Inherits DataPropertiesBase(Of ReanalyzedMethodKeys)

	End Class

	Class SampleAttrs
		Inherits DataPropertiesBase(Of SampleKeys)
	End Class
	Public Class SampleProperties
		Inherits DataPropertiesBase(Of SampleKeys)
	End Class

End Namespace
