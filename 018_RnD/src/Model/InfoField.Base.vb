' Finds the database entity behind this info field on first read of Entity. It builds a composite
' key from the parent's DTO and this field's DTO, then looks it up with FindFast in the shared
' Context. The entity type and the parent's interface decide which key is built, and the result is
' cached in mEntity. This part also declares the backing fields for the parent and for the nested
' wrappers that the main InfoField part builds and reuses.
Imports RnD.Common
Imports RnD.Common.Interfaces
Imports RnD.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.Belmebex
Imports RnD.Customizations.Interfaces
Imports RnD.Model.BaseTypes
Imports RnD.SpecificationEnums
Imports RnD.Common.Model
Imports System.Data.Entity
Imports RnD.Common.Utilities
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model

    Partial Friend Class InfoField(Of TInfoFieldEntityType As {Class, IEntity, IInfoFieldEntity, IHasLanguageEntity})
        Inherits CustomizationObjectWithChangeTracking(Of InfoFieldFullDTO, TInfoFieldEntityType)

        Friend Overrides ReadOnly Property Entity As TInfoFieldEntityType
            Get
                ' A lookup that finds nothing leaves mEntity as Nothing, so the next read of
                ' Entity tries again.
                If mEntity Is Nothing Then
                    ' For these two entity types the parent DTO is cast to InfoCardFullDTO, and
                    ' the key has four parts with no field ID. Any other parent DTO type throws
                    ' InvalidCastException here.
                    If GetType(TInfoFieldEntityType) Is GetType(RndvEnIi) OrElse GetType(TInfoFieldEntityType) Is GetType(RndvSchEvIi) Then
                        Dim lParentDTO = DirectCast(ParentInstance, IBaseCustomizationObject).InternalDTO

                        Dim lParentHeaderDTO = DirectCast(lParentDTO, InfoCardFullDTO)

                        mEntity = Context.Set(Of TInfoFieldEntityType).FindFast(Context, {lParentHeaderDTO.ID, InternalDTO.InfoCard, InternalDTO.InfoCardNodeNumber, InternalDTO.InfoFieldNodeNumber})

                    Else
                        ' For the other entity types the parent's interface picks the DTO cast.
                        ' Each key then has five parts: parent key, info card, card node number,
                        ' field ID and field node number.
                        If TypeOf ParentInstance Is IRequest Then
                            Dim lParentDTO = DirectCast(ParentInstance, IBaseCustomizationObject).InternalDTO

                            Dim lParentHeaderDTO = DirectCast(lParentDTO, RequestFullDTO)
                            mEntity = Context.Set(Of TInfoFieldEntityType).FindFast(Context, {lParentHeaderDTO.ID, InternalDTO.InfoCard, InternalDTO.InfoCardNodeNumber, InternalDTO.ID, InternalDTO.InfoFieldNodeNumber})

                        ElseIf TypeOf ParentInstance Is IInfoCard Then
                            Dim lParentDTO = DirectCast(ParentInstance, IBaseCustomizationObject).InternalDTO

                            Dim lParentHeaderDTO = DirectCast(lParentDTO, InfoCardFullDTO)
                            ' Unlike the other branches, an info-card parent contributes its
                            ' ParentID rather than its own ID as the first key value.
                            mEntity = Context.Set(Of TInfoFieldEntityType).FindFast(Context, {lParentHeaderDTO.ParentID, InternalDTO.InfoCard, InternalDTO.InfoCardNodeNumber, InternalDTO.ID, InternalDTO.InfoFieldNodeNumber})

                        ElseIf TypeOf ParentInstance Is ISample Then
                            Dim lParentDTO = DirectCast(ParentInstance, IBaseCustomizationObject).InternalDTO

                            Dim lParentHeaderDTO = DirectCast(lParentDTO, SampleFullDTO)
                            mEntity = Context.Set(Of TInfoFieldEntityType).FindFast(Context, {lParentHeaderDTO.ID, InternalDTO.InfoCard, InternalDTO.InfoCardNodeNumber, InternalDTO.ID, InternalDTO.InfoFieldNodeNumber})

                        ElseIf TypeOf ParentInstance Is IWorksheet Then
                            Dim lParentDTO = DirectCast(ParentInstance, IBaseCustomizationObject).InternalDTO

                            Dim lParentHeaderDTO = DirectCast(lParentDTO, WorksheetHeaderDTO)
                            mEntity = Context.Set(Of TInfoFieldEntityType).FindFast(Context, {lParentHeaderDTO.ID, InternalDTO.InfoCard, InternalDTO.InfoCardNodeNumber, InternalDTO.ID, InternalDTO.InfoFieldNodeNumber})

                        ElseIf TypeOf ParentInstance Is IWorkflow Then
                            Dim lParentDTO = DirectCast(ParentInstance, IBaseCustomizationObject).InternalDTO

                            Dim lParentHeaderDTO = DirectCast(lParentDTO, WorkflowHeaderDTO)
                            mEntity = Context.Set(Of TInfoFieldEntityType).FindFast(Context, {lParentHeaderDTO.ID, InternalDTO.InfoCard, InternalDTO.InfoCardNodeNumber, InternalDTO.ID, InternalDTO.InfoFieldNodeNumber})
                        End If

                    End If
                End If

                ' If the parent matches none of the listed interfaces, nothing is looked up and
                ' Nothing is returned.
                Return mEntity
            End Get
        End Property

        ''' <summary>
        ''' Set only by the constructor. RootId, Entity and the on-demand loaders all cast it to a
        ''' parent interface.
        ''' </summary>
        Private _mParentInstance As IStandardCustomizationObject

        Private mEntity As TInfoFieldEntityType = Nothing

        Private _BoM As IBillOfMaterial

        ''' <summary>
        ''' Cached nested wrappers. Each is built on first access by its property, and PropagateAPI
        ''' updates it later.
        ''' </summary>
        Private mBillOfMaterial As ISpecificationBillOfMaterial

        Private mComponentList As ISpecificationComponentList

        Private mPPSG As IParameterProfileSpecificationGrid

    End Class

End Namespace
