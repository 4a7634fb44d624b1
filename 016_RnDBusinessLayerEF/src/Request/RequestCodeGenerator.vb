Imports System.Transactions
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Bases
Imports RnD.Common.Extensions
Imports RnD.Common.Interfaces
Imports RnD.CoreUtilities
Imports RnD.Model
Imports RnD.Model.EF

Namespace Request

	''' <summary>
	''' Provides a simple helper object in order to generate a unique code automatically.
	''' </summary>
	Public Class RequestCodeGenerator
		Inherits UniqueCodeGenerator
		Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(RequestCodeGenerator))

		Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
		End Sub

		''' <summary>
		''' Returns a Unique Code
		''' </summary>
		''' <param name="aContext">For the moment the context is not significant</param>
		''' <param name="aReferenceDate">Can be one of the following: EntryState Date, New Version date or label effective date. 
		'''Date where the first version of request was created.</param>
		<ExplicitTransactionScope>
		Public Overloads Function Generate(ByVal aContext As RequestFullDTO, ByVal aRndvRt As RequestTemplateRecord, ByVal aReferenceDate As DateTimeOffset?) As String
			Dim lUCode As String

			Dim lUniqueCodeMask As String = Nothing
			' When the template's code mask yields a code, that code is returned as it is and the
			' default mask is not used.
			If TryGetCodeMask(Of IRequest)(aRndvRt.RQ_UC, aContext, lUniqueCodeMask, aReferenceDate) Then
				lUCode = lUniqueCodeMask
			Else
				Log.InfoFormat("The predefined code mask: {0} has to be used.", UNIQUE_CODE_MASK_STRUCTURE)
				' The default mask takes the template's RT_CL in place of its {RtCl} placeholder,
				' so codes from the fallback still differ per template class.
				Dim lRqUniqueCodeMask = UNIQUE_CODE_MASK_STRUCTURE.Replace("{RtCl}", aRndvRt.RT_CL)
				lUCode = Generate(aContext, lRqUniqueCodeMask, aReferenceDate)
			End If

			Return lUCode
		End Function

	End Class

End Namespace
