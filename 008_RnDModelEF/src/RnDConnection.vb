' Part of an Entity Framework DbContext subclass that holds an ObjectContext, a delegates
' container and a language creator as per-instance state.
Imports System.Data.Entity

Imports System.Data.Entity.Core
Imports System.Data.Entity.Core.Objects
Imports Z.EntityFramework.Extensions
Imports RnD.Common.Ninject
Imports LorriVio.AuditTrail.Logger
Imports BULogger = LorriVio.AuditTrail.Logger

Partial Public Class RnDConnection
    Inherits DbContext
#Region "DbSet"

#Region "Audittrail"

#End Region

#End Region

#Region "Variables"

    Private Const AccessRight_ViewUserProfileId As Integer = -4

    Private mObjectContext As ObjectContext

    ''' <summary>
    ''' Being ReadOnly, this can only be assigned in a constructor of this class.
    ''' </summary>
    Private ReadOnly mDelegatesContainer As Delegates.DelegatesContainer

    Private mLanguageCreator As DataLocalization.LanguageCreator

#End Region

#Region "SaveChanges"

#End Region

End Class
