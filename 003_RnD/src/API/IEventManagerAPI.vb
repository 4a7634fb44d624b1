Imports RnD.Common.Enums
Imports RnD.Model
Imports RnD.Model.Interfaces

Namespace API
    ''' <summary>
    ''' Status changes that must run the status change and jump-to handlers go through the
    ''' ICustomContext returned by GetCustomContext. UpdateStatus changes the status without running
    ''' them. The customization object is required, while the event data may be Nothing.
    ''' </summary>
    Public Interface IEventManagerAPI
        '''<summary>
        ''' The <code>ICustomContext</code> is used in the custom Logic of events. It handles the faulty behavior during the execution of the custom logic.
        ''' </summary>
        '''<param name="aCustomizationObject">A customization object. Cannot be null.</param>
        '''<param name="aEventData">The current event. Can be null.</param>
        '''<returns>An instance of ICustomContext.</returns>
        Function GetCustomContext(aCustomizationObject As ICustomizationObjectWithLifeCycle, aEventData As IEventData) As ICustomContext

        ''' <summary>
        ''' Updates the status of the customizationObject. WARNING: This function is outdated. Only kept for backwards compatibility. It will not execute the StatusChangeHandler, JumpToHandler and handle a status change with event.
        ''' To update a status of a customization object, please use the updateStatus function of the ICustomContext returned by the EventManager.GetCustomContext function.
        ''' </summary>
        ''' <param name="aCustomizationObject">A customization object. Cannot be null.</param>
        ''' <param name="aStatusTo">The Id of the Status to which the object should change.</param>
        ''' <param name="aStatusToDescription">The short description of the Status to which the object should change. CANNOT be null. Else, an error will be thrown.</param>
        ''' <param name="aIsActive">Define if the target status of the transition should also be active or not.</param>
        ''' <param name="aAllowModify">Define ReadOnly state of this object after completion of the current event. Note: this is for compatibility, please use targetstate instead.</param>
        ''' <remarks>This function is not editable. It will be removed from the code in the next version.</remarks>
        Sub UpdateStatus(aCustomizationObject As ICustomizationObjectWithLifeCycle, aStatusTo As Decimal, aStatusToDescription As String, aIsActive As NullableBool, aAllowModify As AllowModify)

    End Interface
End Namespace
