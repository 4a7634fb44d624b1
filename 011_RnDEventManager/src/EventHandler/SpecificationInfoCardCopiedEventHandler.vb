' Copies access-right rows from a source info card to the info card that the event refers to. The
' source is identified by the spec id, version, info card id and node number in the event details.
' Source rows and the target's existing rows are both loaded first. Each source row is then
' matched on its UP and US pair: a matching target row may be raised to Owner, and an unmatched
' pair gets a new target row. Existing target rows are never removed or lowered, and no
' SaveChanges is called here, so all changes stay pending in the context.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.EventHandler
Imports RnD.BusinessLayer.EF.Base
Imports LorriVio.Logger
Imports RnD.BusinessLayer.EF.EventManager
Imports System.Globalization
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Entities
Imports RnD.Common.Utilities
Imports RnD.Common.Enums
Imports RnD.EventManager.DomainModel

Namespace EventHandler
    Public Class SpecificationInfoCardCopiedEventHandler
        Inherits SessionObject
        Implements IEventHandler
        Private ReadOnly mEvent As EventData
        Private Shared ReadOnly sLogger As ILog = LogManager.GetLogger(GetType(EventManager.EventHandler.SpecificationInfoCardCopiedEventHandler))

        Public Sub New(ByVal aSession As BusinessLayer.EF.Interfaces.ISession(Of RnDConnection), ByVal aEvent As EventData)
            MyBase.New(aSession)
            mEvent = aEvent

            sLogger.Info("SpecificationInfoCardCopiedEventHandler instance created.")
        End Sub

        Public Sub Process() Implements IEventHandler.Process
            ' DirectCast throws if the factory returns anything other than a
            ' SpecificationInfoCard.
            Dim infoCardToCopy As RndvSpIc = DirectCast(New DomainObjectFactory(Session).Create(mEvent), SpecificationInfoCard).Entity
            ' All four keys must be present in the event details and hold numeric text; they are
            ' parsed with the invariant culture.
            Dim spec As Decimal = System.Convert.ToDecimal(mEvent.EventDetails.Find(Function(x) x.Key.Equals("SourceSpecId")).Value, CultureInfo.InvariantCulture)
            Dim specVersion As Decimal = System.Convert.ToDecimal(mEvent.EventDetails.Find(Function(x) x.Key.Equals("SourceSpecVersion")).Value, CultureInfo.InvariantCulture)
            Dim infoCardId As Decimal = System.Convert.ToDecimal(mEvent.EventDetails.Find(Function(x) x.Key.Equals("SourceInfoCardId")).Value, CultureInfo.InvariantCulture)
            Dim infoCardNodeNumber As Decimal = System.Convert.ToDecimal(mEvent.EventDetails.Find(Function(x) x.Key.Equals("SourceInfoCardNodeNumber")).Value, CultureInfo.InvariantCulture)

            Dim acToCopy As List(Of RndvSpIcAc) = Me.Session.Context.RndvSpIcAc.Where(Function(accessRights) accessRights.SP = spec AndAlso
                                                                                          accessRights.SP_VERSION = specVersion AndAlso
                                                                                          accessRights.IC = infoCardId AndAlso
                                                                                          accessRights.ICNODE = infoCardNodeNumber).ToList()
            ' These are the target's rows as loaded before the loop. Rows added inside the loop
            ' are not put into this list, so a second source row with the same UP and US adds
            ' another row instead of matching the first.
            Dim acToRemove As List(Of RndvSpIcAc) = Me.Session.Context.RndvSpIcAc.Where(Function(accessRights) accessRights.SP = infoCardToCopy.SP AndAlso
                                                                                            accessRights.SP_VERSION = infoCardToCopy.SP_VERSION AndAlso
                                                                                            accessRights.IC = infoCardToCopy.IC AndAlso
                                                                                            accessRights.ICNODE = infoCardToCopy.ICNODE).ToList()
            Dim currentAccessRight As RndvSpIcAc

            ' Update the rights
            For Each sourceAccessRight In acToCopy
                ' A target row corresponds to a source row when both UP and US are equal.
                currentAccessRight = acToRemove.Where(Function(x) x.UP = sourceAccessRight.UP AndAlso x.US = sourceAccessRight.US).FirstOrDefault()
                If Not currentAccessRight Is Nothing Then
                    ' Only an upgrade to Owner is copied. A target holding a non-Owner right
                    ' becomes Owner when the source is Owner. A target that is already Owner, or a
                    ' source that is not Owner, leaves the target unchanged.
                    If Not currentAccessRight.AccessRight = sourceAccessRight.AccessRight AndAlso sourceAccessRight.AccessRight = AccessRight.Owner Then
                        currentAccessRight.AccessRight = AccessRight.Owner
                    End If
                Else
                    ' The new row takes its key fields from the target info card and its UP, US
                    ' and right from the source row.
                    Session.Context.RndvSpIcAc.Add(New RndvSpIcAc With {
                    .SP = infoCardToCopy.SP,
                    .SP_VERSION = infoCardToCopy.SP_VERSION,
                    .IC = infoCardToCopy.IC,
                    .ICNODE = infoCardToCopy.ICNODE,
                    .UP = sourceAccessRight.UP,
                    .US = sourceAccessRight.US,
                    .AccessRight = sourceAccessRight.AccessRight
                })
                End If
            Next
        End Sub
    End Class
End Namespace
