' Copies a material's description and translations onto the active, modifiable SP records whose
' value equals the material's value. Process reads the material id from the event, loads the
' material, then updates each qualifying SP's description and WHAT field. For each such SP it also
' copies every material translation into the SP language row with the same SP, version and
' language. All changes are saved once at the end, and only when the material exists.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.EventManager
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.Common.Enums
Imports RnD.EventManager.Utils
Imports RnD.Model.EF
Namespace EventHandler

    Public Class NonELRIVELMaterialDescTranslUpdatedEventHandler
        Inherits BusinessObject
        Implements IEventHandler


#Region "Variables"

        Private mEvent As EventData

        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(NonELRIVELMaterialDescTranslUpdatedEventHandler))

#End Region

#Region "Constructors"

        Public Sub New(aSession As ISession(Of RnDConnection), aEvent As EventData)
            MyBase.New(aSession)
            Me.mEvent = aEvent
            sLogger.Info("NonELRIVELMaterialDescTranslUpdatedEventHandler instance created.")
        End Sub

#End Region

        Public Sub Process() Implements IEventHandler.Process
            sLogger.Info("NonELRIVELMaterialDescTranslUpdatedEventHandler: processing started.")
            ' The material id comes from the event detail keyed "MA". Its string form is converted
            ' with the current culture.
            Dim lMaterialId As Decimal = Convert.ToDecimal(mEvent.EventDetails.Find(Function(x) x.Key.Equals("MA")).Value.ToString())

            ' SingleOrDefault throws if several materials share the id. When none is found, both
            ' the update and the save are skipped.
            Dim lMaterial = Session.Context.RndvMaterial.SingleOrDefault(Function(x) x.MA.Equals(lMaterialId))
            If lMaterial IsNot Nothing Then
                Dim lListSp = Session.Context.RndvSp.Where(Function(x) x.SP_VALUE.Equals(lMaterial.MA_VALUE)).ToList
                For Each lItem In lListSp
                    ' SP rows that are inactive or not modifiable keep their description and
                    ' translations unchanged.
                    If lItem.ACTIVE = NullableBool.YES AndAlso lItem.ALLOW_MODIFY = AllowModify.YES Then
                        lItem.DESCRIPTION = lMaterial.DESCRIPTION
                        lItem.WHAT = What.Default.GetDescription
                        ' The translations depend only on the material, yet they are queried again
                        ' for each qualifying SP.
                        Dim lTranslations = Session.Context.RndvMaterialLang.Where(Function(s) s.MA.Equals(lMaterial.MA)).ToList
                        For Each lTrans In lTranslations
                            ' Only language rows that already exist for this SP and version are
                            ' updated. A translation without a matching row creates nothing.
                            Dim lSpLang = Session.Context.RndvSpLang.FirstOrDefault(Function(s) s.SP.Equals(lItem.SP) AndAlso
                                                                         s.SP_VERSION.Equals(lItem.SP_VERSION) AndAlso
                                                                         s.LANG_ID.Equals(lTrans.LANG_ID))
                            If lSpLang IsNot Nothing Then
                                lSpLang.DESCRIPTION = lTrans.DESCRIPTION
                            End If
                        Next
                    End If
                Next
                ' One save commits every change made in the loop. It runs even when no SP
                ' qualified.
                Session.Context.SaveChanges("NonELRIVELMaterialUpdated", False, False, Nothing)
            End If
            sLogger.Info("NonELRIVELMaterialDescTranslUpdatedEventHandler: processing finished.")
        End Sub

    End Class

End Namespace
