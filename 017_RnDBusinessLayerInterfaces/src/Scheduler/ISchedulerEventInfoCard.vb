' Declares two interfaces for the info cards of a scheduler event. The first reads and saves the
' access rights of one info card, addressed by event id, card id and card node. The second reads
' all info cards of an event as an IQueryable.
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Scheduler

    Public Interface ISchedulerEventInfoCardAccessRights

        Function GetHeaders(aEventId As [Decimal]?, aInfoCardId As [Decimal]?, aInfoCardNode As [Decimal]?) As IEnumerable(Of AccessRightDTO)


        ''' <summary>Saves the access rights: the new list against the old one.</summary>
        Sub Update(aNewAccessRightDtos As List(Of AccessRightDTO), aOldAccessRightDtos As List(Of AccessRightDTO), aParentEntity As Global.RnD.Model.EF.RndvSpIc)

    End Interface

    Public Interface ISchedulerEventInfoCards

        Function [GetAll](aEventId As [Decimal]?) As IQueryable(Of InfoCardFullDTO)

    End Interface


End Namespace
