''' <summary>
''' Holds the server, database and credentials for one database connection. The two-argument
''' constructor turns integrated security on, while the four-argument one stores a user name and
''' password and turns it off. The flag cannot be changed afterwards.
''' </summary>
Public Class DatabaseConnection

	Private ReadOnly mIntegratedSecurity As Boolean

	Public Sub New(aServerName As String, aDataBaseName As String)

		Me.Database = aDataBaseName
		Me.ServerName = aServerName
		mIntegratedSecurity = True

	End Sub

	Public Sub New(aServerName As String, aDataBaseName As String, aUserName As String, aPassword As String)

		Me.Database = aDataBaseName
		Me.ServerName = aServerName
		Me.UserName = aUserName
		Me.Password = aPassword
		mIntegratedSecurity = False

	End Sub

    Private Sub New()

	End Sub

	Public Property Database As String

	Public Property ServerName As String

	Public ReadOnly Property IntegratedSecurity As Boolean
		Get
			Return mIntegratedSecurity
		End Get
	End Property

	Public Property UserName As String

	Public Property Password As String

End Class
