Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Model.EF.Attributes
Imports System.Data.SqlClient
Imports RnD.Common.History

Partial Public Class RndvSchEvIiHs
    Inherits BaseEntity


End Class
