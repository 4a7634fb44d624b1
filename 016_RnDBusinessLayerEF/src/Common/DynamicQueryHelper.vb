Imports System.Xml.Serialization
Imports KellermanSoftware.CompareNetObjects
Imports LorriVio.Logger
Imports RnD.AntlrFormulaParser
Imports RnD.BusinessLayer.EF.DynamicQueryBuilders
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.WorkFlow
Imports RnD.BusinessLayer.Interfaces.CustomTypes
Imports RnD.BusinessLayer.Interfaces.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.HeaderGrid
Imports RnD.BusinessLayer.Resources
Imports RnD.Common
Imports RnD.Common.Enumerables
Imports RnD.Customizations.Interfaces
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Model.EF
Imports RnD.SubstitutionSyntax
Imports RnD.SubstitutionSyntax.Interfaces
Imports LorriVio.SolverWrapper.Common
Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Data.Entity.Core.Objects
Imports System.Data.Entity.Validation
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports RnD.BusinessLayer.EF.Common.Proxies
Imports RnD.Common.Helpers

Namespace Common
Partial Public Class DynamicQueryHelper

#Region "Fields"
    ''' <summary>
    ''' Private constants are visible in every Partial part of DynamicQueryHelper, so a rename must
    ''' be checked across all its files.
    ''' </summary>
    Private Const EntityName As String = "EntityObject"
    ''' <summary>
    ''' Friend, so other types in this assembly can read it too; changing the value also changes
    ''' what they see.
    ''' </summary>
    Friend Const NavigationAlias As String = "NavigationAlias"
    Private Const WorkspaceName As String = "Workspace"
    Private Const ComputedAlias As String = "ComputedAlias"
    Private Const SecondLevelComputedAlias As String = "SecondLevelComputedAlias"
    Private Const Executor As String = "Executor"
    Private Const PlannedExecutor As String = "PlannedExecutor"

    ''' <summary>
    ''' Shared ReadOnly, so it can only be assigned in a Shared constructor or initializer.
    ''' </summary>
    Private Shared ReadOnly RnDConnectionNameSpace As String

    ''' <summary>
    ''' Shared and Public, so setting it changes the value for every instance and every caller.
    ''' </summary>
    Public Shared TaskSearchWithUpperCaseValueFlag As Boolean


    ''' <summary>
    ''' Shared by every instance; each entry has one more string than an EntityMapping entry.
    ''' </summary>
    Private Shared EntityMappingWithAdditionalProperty As List(Of Tuple(Of String, String, String, String, String))

    Private Shared EntityMapping As List(Of Tuple(Of String, String, String, String))

    Private Shared mDistinctEntities As List(Of String)

    Private Shared mDistinctEntitiesGraph As Integer(,)

    Private Shared ReadOnly Log As ILog

    Private mWhereUsedParameterQueryHelper As WhereUsedParameterQueryHelper
    Private mWhereUsedComponentQueryHelper As WhereUsedComponentQueryHelper

    ''' <summary>
    ''' ReadOnly, so it is set only during construction and stays fixed for the instance's lifetime.
    ''' </summary>
    Private ReadOnly mSession As ISession(Of RnDConnection)

#End Region

End Class
End Namespace
