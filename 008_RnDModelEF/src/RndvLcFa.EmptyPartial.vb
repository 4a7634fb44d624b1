Imports System.ComponentModel.DataAnnotations.Schema

Partial Public Class RndvLcFa


End Class
