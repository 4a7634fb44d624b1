Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.MethodDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample
    ''' <summary>
    ''' It's used to handle the Value List Propagation in case of a change of a source cell a certain entity
    ''' It will used to update the local valeus for all the entities. 
    ''' </summary>
    ''' <remarks>At a ceratin moment it should use the events if we need to update the values immediatelly
    ''' otherwise it should be done trough DB triggers and used the Context Change handler</remarks>
    Friend Class ValueListPropagationHandler
        ''' <summary>
        ''' Key arrays queued by Handler, each passed whole to Find; entries stay after
        ''' PropagateValueList runs.
        ''' </summary>
        Private mIds As New List(Of Object())
        Private mDestinationEntity As IHasLocalizableValue
        Private mValueListSourceCell As RndvMtCell
        Private mSession As ISession(Of RnDConnection)
        Private mEntityType As Type

        ''' <summary>
        ''' Creates a Value List Propagation Handler
        ''' Used in this case for Method definition Value List
        ''' </summary>
        ''' <param name="aSession">The Session to reload the intities from DB if necessary</param>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            mSession = aSession
        End Sub

        ''' <summary>
        ''' Initialize the Value List handler
        ''' </summary>
        ''' <param name="aType">The Type of the Entities there the Value List should be propagated</param>
        ''' <param name="aMethodCell">A cell from a Method that defines that variable</param>
        ''' <remarks>The Variable can be butitched or toggled trough this Method Cell</remarks>
        Friend Sub Init(aType As Type, ByVal aMethodCell As Stubs.MethodCellStub, aFormat As Char)
            ' Only lowercase formats "c" and "l" set up propagation; for any other format both
            ' fields stay Nothing and PropagateValueList does nothing.
            If aFormat.Equals("c"c) OrElse aFormat.Equals("l"c) Then
                mEntityType = aType
                Dim logMethod As RndvScMe = mSession.Context.RndvScMe.FindFast(mSession.Context, aMethodCell.SampleId, aMethodCell.ParameterGroup, aMethodCell.ParameterGroupNode, aMethodCell.Parameter, aMethodCell.ParameterNode, aMethodCell.Method, aMethodCell.MethodNode)

                ' The method row must be loaded first, because the cell is looked up within its ME
                ' and MT_VERSION.
                mValueListSourceCell = mSession.Context.RndvMtCell.FindFast(mSession.Context, logMethod.ME, logMethod.MT_VERSION, aMethodCell.Cell)
            End If
        End Sub

        ''' <summary>
        ''' Sets the Destination Entity
        ''' </summary>
        ''' <param name="aEntity">The Entity to rela to a specific entity</param>
        ''' <remarks>The Destination can be for example a Method Parameter or a Variable</remarks>
        Friend Sub SetDestinationEntity(ByVal aEntity As IHasLocalizableValue)
            mDestinationEntity = aEntity
        End Sub

        ''' <summary>
        ''' Handles the Change of the Value list of a cell
        ''' </summary>
        ''' <param name="aIds">The Id of the Destination Entity (method parameter)</param>
        ''' <param name="aFlag">The modification Flags for the Cell</param>
        ''' <remarks>The Destination Entity has already been deleted from DB</remarks>
        Friend Sub Handler(aIds() As Object, ByVal aFlag As ModifyFlag, aType As Type)
            ' Deletions are queued for any type; propagation requests only when aType matches the
            ' type given to Init.
            If aFlag = ModifyFlag.Delete OrElse (aFlag = ModifyFlag.Update AndAlso mEntityType = aType) Then
                mIds.Add(aIds)
            End If
        End Sub

        ''' <summary>
        ''' Commits the added Propagation
        ''' </summary>
        ''' <param name="aValueListUpdater">Update the Local Values according to the source and form values</param>
        ''' <param name="aValueList">The Value List to propagate</param>
        ''' <remarks>The Update of the Local Values for different entities can be done only when the Parent Relation has been fully set dep on the entity and and the cell</remarks>
        Friend Sub PropagateValueList(ByVal aValueListUpdater As MethodCellValueList, ByVal aValueList As ValueList(Of ValueListBaseDTO))
            If mEntityType IsNot Nothing AndAlso mValueListSourceCell IsNot Nothing Then
                ' The value list type comes from the source cell's LOOK_UP_PTR_MTCELL and is
                ' resolved once for all destinations.
                Dim valueListType As ValueListType = aValueListUpdater.GetValueListType(mValueListSourceCell.LOOK_UP_PTR_MTCELL)
                ' An entity set by SetDestinationEntity takes precedence and the queued ids are
                ' ignored; the last argument is False here and True for entities loaded by id.
                If mDestinationEntity IsNot Nothing Then
                    aValueListUpdater.UpdateLocalizableValues(mDestinationEntity, mValueListSourceCell, aValueList, valueListType, False)
                Else
                    For Each id In mIds
                        ' Find returns a tracked entity or queries the database, and gives Nothing
                        ' for a missing key. The loop overwrites mDestinationEntity, so afterwards
                        ' it holds the last loaded entity and a later call takes the
                        ' single-destination branch.
                        mDestinationEntity = mSession.Context.Set(mEntityType).Find(id)
                        aValueListUpdater.UpdateLocalizableValues(mDestinationEntity, mValueListSourceCell, aValueList, valueListType, True)
                    Next
                End If
            End If
        End Sub
    End Class
End Namespace
