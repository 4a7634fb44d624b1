' Supplies the default preference options for individual task screens, with one subclass of
' TaskPreferenceConfiguration per screen, each overriding GetPreferences. Each override builds a
' new TaskPreferenceConfigurationDTO and fills its PreferenceOptions list, in the order written,
' from base-class helpers. GetLayoutPreferenceOption pairs a preference name with a LayoutType,
' and GetTaskPreferenceOption pairs a name with a second string. The specification and
' select-dialog classes also use GetPreferenceCheckBoxPossibleValues and
' GetSelectDialogPreferenceOption. The classes declare no fields, and their constructors only pass
' providers on to the base class. GetPreferences in each class carries PostSharp's Log attribute,
' so calls to it pass through that logging aspect.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.Component

Namespace Task
  ''' <summary>
  '''   Default list preference configuration for workflow list
  ''' </summary>
  Public Class WorkflowListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    ''' <summary>
    ''' Three-provider overload that forwards only the layout, task and preference providers.
    ''' Through this path the base class receives no task preference provider and no user-task
    ''' preference provider, unlike the five-argument overload below.
    ''' </summary>
    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    ''' <summary>
    ''' Five-provider overload that hands every argument to the base constructor in the same order.
    ''' If the base signature changes, this call must keep the argument positions matching, because
    ''' all five are interface types and a swapped pair of like-typed providers would not always
    ''' fail to compile.
    ''' </summary>
    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Returns a single option that pairs the name "wflistLy" with LayoutType.WorkflowList.
    ''' WorkflowCreationPreferenceConfiguration lists this same name and layout type as its first
    ''' entry, so both classes offer the same layout option; change the two together if they are
    ''' meant to stay aligned.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      ' A new DTO and a new list are built on every call, so a caller that adds to or removes from
      ' the returned PreferenceOptions does not affect the next call.
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetLayoutPreferenceOption("wflistLy", LayoutType.WorkflowList)}
             }
    End Function

#End Region

  End Class

  ''' <summary>
  '''   Default preference configuration for workflow creation
  ''' </summary>
  Public Class WorkflowCreationPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Produces two options, in this order: the same "wflistLy" / LayoutType.WorkflowList layout
    ''' option as the workflow list configuration, then a task option built from the name "wflistTk"
    ''' and the string "wflist". The collection initializer keeps that order, so the layout option
    ''' is always at index 0 and the task option at index 1.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetLayoutPreferenceOption("wflistLy", LayoutType.WorkflowList),
                 GetTaskPreferenceOption("wflistTk", "wflist")
               }
             }
    End Function

#End Region

  End Class

  ''' <summary>
  '''   Default list preference configuration for document lists
  ''' </summary>
  Public Class DocumentListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Offers two distinct layout options that both draw on LayoutType.DocumentList, under the
    ''' names "dclistDcLy" and "dclistDcSeLy". Because each has its own name, removing or renaming
    ''' one leaves the other unchanged even though they share a layout type.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetLayoutPreferenceOption("dclistDcLy", LayoutType.DocumentList),
                 GetLayoutPreferenceOption("dclistDcSeLy", LayoutType.DocumentList)
               }
             }
    End Function

#End Region
  End Class

  ''' <summary>
  '''   Default list preference configuration for information profile
  ''' </summary>
  Public Class InfoProfileListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Builds a list with exactly one entry, the layout option named "iplistSeLy" for
    ''' LayoutType.InfoProfileList. Adding a further option means adding another helper call inside
    ''' the same initializer.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetLayoutPreferenceOption("iplistSeLy", LayoutType.InfoProfileList)
              }
             }
    End Function

#End Region


  End Class

  ''' <summary>
  '''   Default list preference configuration for frame list
  ''' </summary>
  Public Class FrameListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      ' "framelistSeLy" selects from LayoutType.FrameList. This is the only option for the
      ' frame list.
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetLayoutPreferenceOption("framelistSeLy", LayoutType.FrameList)
               }
             }
    End Function

#End Region

  End Class


  ''' <summary>
  '''   Default list preference configuration for chart list
  ''' </summary>
  Public Class ChartListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Like the frame list, the chart list exposes one layout option, "chlistChLy", tied to
    ''' LayoutType.ChartList, so the returned list always holds a single entry.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetLayoutPreferenceOption("chlistChLy", LayoutType.ChartList)
               }
             }
    End Function

#End Region

  End Class

  ''' <summary>
  '''   Default list preference configuration for equipment and inventory
  ''' </summary>
  Public Class EquipmentListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Covers two different layout types in one configuration: "eqlistEqLy" with
    ''' LayoutType.EquipmentList, followed by "eqlistIntLy" with
    ''' LayoutType.EquipmentInterventionList. Each name is bound to its own type, so swapping the
    ''' two LayoutType arguments would attach each name to the other list's layouts.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetLayoutPreferenceOption("eqlistEqLy", LayoutType.EquipmentList),
                 GetLayoutPreferenceOption("eqlistIntLy", LayoutType.EquipmentInterventionList)
               }
             }
    End Function

#End Region

  End Class


  ''' <summary>
  '''   Default preference configuration for specification creation
  ''' </summary>
  Public Class SpecificationCreationPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Follows the same layout-then-task pattern as WorkflowCreationPreferenceConfiguration. It
    ''' lists "speclistSeLy" with LayoutType.Specification first, then a task option built from
    ''' "speclistTk" and "speclist". SpecificationPreferenceConfiguration uses
    ''' LayoutType.Specification under a different name, so the two classes expose separate layout
    ''' options for the same type.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetLayoutPreferenceOption("speclistSeLy", LayoutType.Specification),
                 GetTaskPreferenceOption("speclistTk", "speclist")
               }
             }
    End Function

#End Region

  End Class

  ''' <summary>
  '''   Default preference configuration for specification
  ''' </summary>
  Public Class SpecificationPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Unlike the other classes, this one takes its option names from members of Preferences
    ''' through ToString rather than from string literals, so renaming speclistLy or
    ''' spectabAssiStates in that type changes the names used here. The first entry is a layout
    ''' option for LayoutType.Specification. The second comes from
    ''' GetPreferenceCheckBoxPossibleValues, which receives only a name and no LayoutType.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetLayoutPreferenceOption(Preferences.speclistLy.ToString, LayoutType.Specification),
                 GetPreferenceCheckBoxPossibleValues(Preferences.spectabAssiStates.ToString)
                             }
             }
    End Function

#End Region

  End Class

  ''' <summary>
  '''   Default preference configuration for select dialogs
  ''' </summary>
  Public Class SelectDialogPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    ''' <summary>
    ''' Only the three-provider overload exists for this class. Code that builds the other
    ''' configurations with five providers must use three arguments here, and the base class never
    ''' receives the task preference or user-task preference providers through this type.
    ''' </summary>
    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Both entries come from GetSelectDialogPreferenceOption, which takes a single name and no
    ''' LayoutType or task string. The names are read from Preferences.selectDialogResult and
    ''' Preferences.SelectDialogMultiS through ToString, in that order, so renaming either member
    ''' changes the option it produces.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetSelectDialogPreferenceOption(Preferences.selectDialogResult.ToString),
                 GetSelectDialogPreferenceOption(Preferences.SelectDialogMultiS.ToString)
               }
             }
    End Function

#End Region

  End Class


  ''' <summary>
  '''   Default list preference configuration for method
  ''' </summary>
  Public Class MethodListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      ' This class holds six layout options, and each preference name is bound to its own
      ' LayoutType. The sc- and pa-prefixed names sit here too, so dropping one from this list
      ' removes it from the method list options. "paReanalysisLy" maps to LayoutType.ParameterReanalysis,
      ' but "meReanalysisLy" maps to LayoutType.MethodReanalysis. Check that pairing before aligning the
      ' two.
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetLayoutPreferenceOption("melistMeLy", LayoutType.MethodList),
                 GetLayoutPreferenceOption("sclistPaLy", LayoutType.ParameterList),
                 GetLayoutPreferenceOption("sclistPaMeLy", LayoutType.ParameterMethodList),
                 GetLayoutPreferenceOption("sclistPgLy", LayoutType.ParameterGroupList),
                GetLayoutPreferenceOption("paReanalysisLy", LayoutType.ParameterReanalysis),
                GetLayoutPreferenceOption("meReanalysisLy", LayoutType.MethodReanalysis)
               }
             }
    End Function

#End Region
  End Class

  ''' <summary>
  '''   Default list preference configuration for material
  ''' </summary>
  Public Class MaterialListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Returns one layout option, "materiallistLy" with LayoutType.MaterialList. The names in this
    ''' file follow no single pattern, so each literal must match exactly what the base helper and
    ''' the rest of the program look up.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                 GetLayoutPreferenceOption("materiallistLy", LayoutType.MaterialList)
               }
             }
    End Function

#End Region

  End Class

  ''' <summary>
  '''   Default list preference configuration for Component
  ''' </summary>
  Public Class ComponentListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Binds "compListCompLy" to LayoutType.Component rather than to a member ending in List,
    ''' unlike most layout types used in this file. When adding a second component option, choose
    ''' its LayoutType by checking that enum instead of copying this line's pattern.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                GetLayoutPreferenceOption("compListCompLy", LayoutType.Component)
              }
             }
    End Function

#End Region

  End Class

  ''' <summary>
  '''   Default list preference configuration for Attribute Unit
  ''' </summary>
  Public Class AttributeListPreferenceConfiguration : Inherits TaskPreferenceConfiguration

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider)

    End Sub

    Public Sub New(aLayoutProvider As ILayoutProvider,
                   aTaskProvider As ITaskProvider,
                   aPreferenceProvider As IPreferenceProvider,
                   aTaskPreferenceProvider As ITaskPreferenceProvider,
                   aUserTaskPreferenceProvider As IUserTaskPreferenceProvider)
      MyBase.New(aLayoutProvider, aTaskProvider, aPreferenceProvider, aTaskPreferenceProvider, aUserTaskPreferenceProvider)
    End Sub

#Region "Protected Methods"

    ''' <summary>
    ''' Returns a single-entry list, as the material and component configurations do, with a new DTO
    ''' built on each call.
    ''' </summary>
    <Log()>
    Protected Overrides Function GetPreferences() As TaskPreferenceConfigurationDTO
      ' "aulistLy" selects from LayoutType.AttributeList, even though the class is named for
      ' attribute lists.
      Return New TaskPreferenceConfigurationDTO() With {
               .PreferenceOptions = New List(Of TaskPreferenceOptionDTO) From {
                GetLayoutPreferenceOption("aulistLy", LayoutType.AttributeList)
              }
             }
    End Function

#End Region

  End Class
End Namespace
