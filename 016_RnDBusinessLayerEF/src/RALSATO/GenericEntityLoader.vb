' Loads entities of a model type chosen at run time by its name, as a query over the session's
' Entity Framework context. GetTypeByName resolves the name, and the caller decides whether the
' results are change-tracked.
Option Explicit On
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.RALSATO
Imports RnD.Common
Imports RnD.Model.EF

Namespace RALSATO

    Public Class GenericEntityLoader
        Inherits BusinessObject
        Implements IEntityLoader

        Public Sub New(aSession As ISession(Of RnDConnection))

            MyBase.New(aSession)

        End Sub

        Public Function GetEntities(aTypeName As String, Optional aReadOnly As Boolean = True) As IQueryable(Of IEntity) Implements IEntityLoader.GetEntities

            Dim lType = GetTypeByName(aTypeName)
            Dim lQuery As IQueryable(Of IEntity)

            ' AsNoTracking keeps the loaded entities out of the context's change tracker. Pass
            ' False when entities will be changed and saved.
            If aReadOnly Then
                lQuery = Session.Context.Set(lType).AsNoTracking().AsQueryable()
            Else
                lQuery = Session.Context.Set(lType).AsQueryable()
            End If

            Return lQuery


        End Function

        Private Function GetTypeByName(typeName As String) As Type
            ' Builds an assembly-qualified name. For example, "Order" becomes "RnD.Model.EF.Order,
            ' RnD.Model.EF". Type.GetType returns Nothing when no such type exists.
            Return Type.GetType("RnD.Model.EF." + typeName + ", RnD.Model.EF")
        End Function

    End Class

End Namespace
