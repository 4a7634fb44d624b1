' Synchronises the attribute rows of a formulation material with the attributes carried in a
' material DTO, adding, updating or removing rows through the session's Entity Framework context.
' SaveOrUpdate is the entry point: it builds a working list of the material's rows and pending
' added rows, matches each DTO attribute against that list, and calls Update or Save. Whatever
' stays unmatched is removed. Update calls SetWhatIfRequired before overwriting the value, so the
' audit check still sees the stored value.
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.FormulaWorkbench.EF.Factory
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports System.Data.Entity
Imports RnD.Model.EF.ExtensionMethods

Namespace Formulation

    Public Class FormulationMaterialAttributes
        Inherits FWBBusinessObject
        Implements IFormulationMaterialAttributes

#Region "Constructor"

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)

            ' The abbreviation comes from the enum member's description and is set once per
            ' instance here.
            ObjectTypeAbbreviation = ObjectType.FormulationAttribute.GetDescription()
        End Sub

#End Region

#Region "FWBBusinessObject implementation"

        Protected Overrides Property ObjectTypeAbbreviation As String

#End Region

#Region "IFormulationMaterialAttributes implementation"

        Public Sub SaveOrUpdate(aMaterialFromDb As RndvFmMat, aMaterialDTO As FormulationMaterialDTO) Implements IFormulationMaterialAttributes.SaveOrUpdate
            ' This is a copy of the navigation collection, so removing matched rows from it later
            ' leaves the collection itself untouched.
            Dim attributesDb = aMaterialFromDb.RndvFmMatAu.ToList()

            'For Cancel and reload (Cancel will Revert only original values, reload will mark Attributes deleted)
            Dim attrib = Me.Session.Context.ChangeTracker.Entries(Of RndvFmMatAu)().
                Where(Function(x) x.State = EntityState.Added AndAlso
                                  x.Entity.MAT = aMaterialFromDb.UNIQUE_ID AndAlso
                                  x.Entity.RQ = aMaterialFromDb.RQ AndAlso
                                  Not attributesDb.Contains(x.Entity)).
                Select(Function(x) x.Entity).ToList()
            ' Rows already in the Added state for this material and request but not yet in the
            ' collection, such as rows made by Save earlier, join the working list so they can be
            ' matched or deleted too.
            If (attrib IsNot Nothing AndAlso attrib.Any()) Then
                attributesDb.AddRange(attrib)
            End If

            If aMaterialDTO.Attributes IsNot Nothing Then
                For Each attributeDTO In aMaterialDTO.Attributes
                    ' The match key is material, request, attribute id, version and type. The
                    ' sequence is not part of it.
                    Dim attributeFromDb = attributesDb.FirstOrDefault(Function(x) x.MAT = attributeDTO.MaterialUniqueID AndAlso
                                                                                  x.RQ = attributeDTO.Request AndAlso
                                                                                  x.AU = attributeDTO.AttributeId AndAlso
                                                                                  x.AU_VERSION = attributeDTO.AttributeVersion AndAlso
                                                                                  x.TYPE = attributeDTO.Type)
                    ' A matched row is taken out of the working list, so a second DTO with the
                    ' same key finds nothing and goes to Save, adding another row.
                    If attributeFromDb IsNot Nothing Then
                        'Update existing attributes
                        Update(attributeFromDb, attributeDTO)

                        'Remove what's still left in the list (later to be deleted)
                        attributesDb.Remove(attributeFromDb)
                    Else
                        'Add new attributes
                        Save(attributeDTO)
                    End If
                Next
            End If

            'All attributes still left in 'attributesDb' need to be deleted
            For Each attributeFromDb In attributesDb
                ' Unmatched rows leave the collection. A row that was only pending as Added is
                ' also detached, so the context will not insert it.
                aMaterialFromDb.RndvFmMatAu.Remove(attributeFromDb)
                If attrib.Contains(attributeFromDb) Then Me.Session.Context.Entry(attributeFromDb).State = EntityState.Detached
            Next
        End Sub

#End Region

#Region "Create new Attribute"

        Public Sub Save(aAttributeDTO As FormulationAttributeDTO) Implements IFormulationMaterialAttributes.Save
            Dim attributeFromDb As New RndvFmMatAu With
            {
                .RQ = aAttributeDTO.Request,
                .MAT = aAttributeDTO.MaterialUniqueID,
                .AU = aAttributeDTO.AttributeId,
                .AU_VERSION = aAttributeDTO.AttributeVersion,
                .AUSEQ = aAttributeDTO.AttributeSequence,
                .TYPE = aAttributeDTO.Type
            }
            ' A non-null OriginalValue takes precedence over Value.
            If aAttributeDTO.OriginalValue IsNot Nothing Then
                attributeFromDb.VALUE = aAttributeDTO.OriginalValue
            Else
                attributeFromDb.VALUE = aAttributeDTO.Value
            End If

            'Audit
            attributeFromDb.LOG_HS = DefaultLogHs

            ' The new row goes straight into the context's set and is not added to the material's
            ' collection here.
            Me.Session.Context.RndvFmMatAu.AddFast(Me.Session.Context, attributeFromDb)
        End Sub

#End Region

#Region "Update Attribute"

        ''' <summary>
        ''' Compares the stored VALUE with the DTO's Value, not its OriginalValue. Only when they
        ''' differ does it mark the row as updated. If the attribute definition is found by id and
        ''' version, its short description goes into the audit text under ATTR_SHORT_DESC.
        ''' </summary>
        Private Sub SetWhatIfRequired(ByRef aAttributeFromDb As RndvFmMatAu, aAttributeDTO As FormulationAttributeDTO)
            If Not Object.Equals(aAttributeFromDb.VALUE, aAttributeDTO.Value) Then
                aAttributeFromDb.WHAT = What.Update.GetDescription()

                Dim attributeFromRepository = Me.Session.Context.RndvAu.
                    FindFast(Me.Session.Context, aAttributeFromDb.AU, aAttributeFromDb.AU_VERSION)

                If attributeFromRepository IsNot Nothing Then
                    Dim dictionary As New Dictionary(Of String, Object)
                    dictionary.Add("ATTR_SHORT_DESC", attributeFromRepository.SHORT_DESC)

                    'Audit
                    aAttributeFromDb.SetAuditWhatDescription(aAttributeFromDb.WHAT, Me.Session, Nothing, dictionary)
                End If
            End If
        End Sub

        Public Sub Update(aAttributeFromDb As RndvFmMatAu, aAttributeDTO As FormulationAttributeDTO) Implements IFormulationMaterialAttributes.Update
            ' This must run before VALUE is overwritten. For example, with stored "5", Value "7"
            ' and no OriginalValue, WHAT is set and VALUE becomes "7". With OriginalValue "5",
            ' WHAT is still set but VALUE stays "5".
            SetWhatIfRequired(aAttributeFromDb, aAttributeDTO)

            If aAttributeDTO.OriginalValue IsNot Nothing Then
                aAttributeFromDb.VALUE = aAttributeDTO.OriginalValue
            Else
                aAttributeFromDb.VALUE = aAttributeDTO.Value
            End If
        End Sub

#End Region

    End Class

End Namespace
