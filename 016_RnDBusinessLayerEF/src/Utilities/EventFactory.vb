' Builds EventManager.EventData records that describe an event on a business object for the
' current session user. One Create overload takes an entity and derives its object type, primary
' keys, lifecycle, status and numeric ObjectId from it by reflection. The other overload takes
' those values explicitly and leaves lifecycle and status empty. Both overloads stamp the session
' user id, the machine's local time and the application tag "NG". Dispatching the returned data is
' left to the caller.
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF.Attributes
Imports System.Reflection
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.Model.EF.ExtensionMethods

Namespace Utilities
    Public Class EventFactory
        Inherits Base.SessionObject

        Public Sub New(aSession As Interfaces.ISession(Of RnD.Model.EF.RnDConnection))

            MyBase.New(aSession)

        End Sub

        Public Function Create(aEntity As IEntityWithLifecycle, aEventType As EventType, aEventManagerName As String, ParamArray aEventDetails() As CustomKeyValuePair(Of String, Object)) As EventManager.EventData

            Dim objAttributes As ObjectTypeAttribute = aEntity.GetObjectType()
            Dim objType As Type = aEntity.GetType()

            ' This description text drives the property lookup below.
            Dim objName As String = objAttributes.ObjectType.GetDescription()
            Dim objKeys As List(Of RnD.Common.Model.PrimaryKey) = aEntity.GetPrimaryKey()

            Dim eData As New EventManager.EventData

            With eData
                .ClientId = Session.User.UserId.ToString
                .UserName = Session.User.UserId
                ' DateTime.Now is the server's local time, not the client-time-zone clock used for
                ' contact images.
                .CreatedOn = DateTime.Now
                .Application = "NG"
                .DbApiName = String.Empty
                .EventManagerName = aEventManagerName
                .EventType = aEventType
                ' An empty ParamArray gives an empty list, not Nothing.
                .EventDetails = aEventDetails.ToList
                .ObjectType = objAttributes.ObjectType
                .ObjectIds = objKeys
                .ObjectLifeCycle = aEntity.LC
                .ObjectLifeCycleVersion = aEntity.LC_VERSION
                .ObjectStatus = aEntity.SS
                .ExecuteAt = DateTime.Now

                ' Looks for a property named after the last two characters of the description,
                ' upper-cased. For example, "abcd" looks up "CD". A description shorter than two
                ' characters makes Substring throw.
                Dim oField As PropertyInfo = objType.GetProperty(objName.Substring(objName.Length - 2, 2).ToUpper)
                ' Fallbacks apply only when that lookup fails. For "co" or "plt" it uses the first
                ' primary key's name, which throws if the key list is empty. For "sch" or "scht"
                ' it uses the whole description upper-cased.
                If oField Is Nothing And (objName = "co" OrElse objName = "plt") Then
                    oField = objType.GetProperty(objKeys(0).Name.ToUpper)
                ElseIf oField Is Nothing And (objName = "sch" Or objName = "scht") Then
                    oField = objType.GetProperty(objName.ToUpper)
                End If

                ' If no property is found, ObjectId keeps its default. A null value becomes 0; any
                ' other value is parsed from its text, so non-numeric text throws.
                If Not oField Is Nothing Then
                    Dim oValue As Object = oField.GetValue(aEntity)
                    .ObjectId = If(oValue Is Nothing, 0, Decimal.Parse(oValue.ToString))
                End If

            End With

            Return eData

        End Function


        ''' <summary>
        ''' The caller supplies the keys, type and id directly. EventManagerName is empty, and
        ''' ExecuteAt is not set here.
        ''' </summary>
        Public Function Create(aPrimaryKey As List(Of RnD.Common.Model.PrimaryKey), aObjectType As ObjectType, aObjectId As String, aEventType As EventType, ParamArray aEventDetails() As CustomKeyValuePair(Of String, Object)) As EventManager.EventData

            Dim eData As New EventManager.EventData
            With eData
                .ClientId = Session.User.UserId.ToString
                .UserName = Session.User.UserId
                .CreatedOn = DateTime.Now
                .Application = "NG"
                .DbApiName = String.Empty
                .EventManagerName = String.Empty
                .EventType = aEventType
                .EventDetails = aEventDetails.ToList
                .ObjectType = aObjectType
                .ObjectIds = aPrimaryKey
                ' Throws when aObjectId is Nothing or not numeric.
                .ObjectId = Decimal.Parse(aObjectId)
                .ObjectLifeCycle = Nothing
                .ObjectLifeCycleVersion = Nothing
                .ObjectStatus = Nothing

            End With

            Return eData

        End Function

    End Class
End Namespace
