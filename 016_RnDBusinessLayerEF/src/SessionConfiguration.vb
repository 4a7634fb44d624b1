''' <summary>
''' Holds per-session settings for the business layer: two flags named for disabling the
''' allow-modify and access-right checks, both False by default, and two transition settings
''' defaulting to 5 retries and an interval value of 1000. Every value is a plain mutable property
''' with no validation, so any holder of the instance can change it.
''' </summary>
Public Class SessionConfiguration
	Implements Global.RnD.BusinessLayer.Interfaces.ISessionConfiguration

	Private mIsAllowModifyCheckDisabled As Boolean = False

	Private mIsAccessRightCheckDisabled As Boolean = False

	Public Property IsAllowModifyCheckDisabled As Boolean Implements Global.RnD.BusinessLayer.Interfaces.ISessionConfiguration.IsAllowModifyCheckDisabled
		Get
			Return mIsAllowModifyCheckDisabled
		End Get
		Set(aValue As Boolean)
			mIsAllowModifyCheckDisabled = aValue
		End Set
	End Property

	Public Property IsAccessRightCheckDisabled As Boolean Implements Global.RnD.BusinessLayer.Interfaces.ISessionConfiguration.IsAccessRightCheckDisabled
		Get
			Return mIsAccessRightCheckDisabled
		End Get
		Set(aValue As Boolean)
			mIsAccessRightCheckDisabled = aValue
		End Set
	End Property

	Public Property RetriesWhenInTransition As Decimal = 5 Implements Global.RnD.BusinessLayer.Interfaces.ISessionConfiguration.RetriesWhenInTransition

	Public Property IntervalWhenInTransition As Integer = 1000 Implements Global.RnD.BusinessLayer.Interfaces.ISessionConfiguration.IntervalWhenInTransition
End Class
