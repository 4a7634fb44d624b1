Partial Public Class ExtendedAPI
	Inherits RnD.API.AdvancedAPI
	Implements IExtendedAPI

End Class
