Imports Antlr4.Runtime.Misc
Imports Newtonsoft.Json
Imports RnD.AntlrFormulaParser.Common
Imports RnD.BusinessLayer.EF.AccessRight
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.TaskDefinition
Imports RnD.BusinessLayer.Interfaces.Request
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Security
Imports LorriVio.Logger
Imports RnD.Common.Exceptions
Imports System.Data.Entity
Imports RnD.SubstitutionSyntax
Imports System.Xml.Serialization

Namespace Request

	Partial Friend Class Request : Inherits BusinessObject : Implements IRequest

		#Region "Methods"

#Region "GetHeader(s)"

#End Region

#Region "GetRecord(s)"

		#End Region

		#End Region

	End Class

End Namespace
