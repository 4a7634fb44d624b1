' Converts two kinds of attribute records into lists of PPSGAttributeStub, with one Map overload
' per source type. Each overload turns every input item into a new stub and returns a new list.
' Neither keeps state, so the overloads can be called in any order.
Imports System.Collections.Generic
Imports System.Linq

Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF

Namespace ModelAssemblers
Public Class ParameterAttributeAssembler

    ''' <summary>
    ''' Copies AU, AU_VERSION, VALUE and AUSEQ one to one, and leaves VALUE_S and FORMAT at the
    ''' stub's defaults.
    ''' </summary>
    Friend Function Map(aAttributes As List(Of RndvIpIePsAu)) As List(Of PPSGAttributeStub)
        Return aAttributes.Select(Function(x) New PPSGAttributeStub() With
                                             {
                                                 .AU = x.AU,
                                                 .AU_VERSION = x.AU_VERSION,
                                                 .VALUE = x.VALUE,
                                                 .AU_SEQ = x.AUSEQ
                                             }).ToList()
    End Function

    ''' <summary>
    ''' OriginalValue goes into VALUE and the current Value into VALUE_S, so the stub keeps both.
    ''' ID, ObjectVersion and Sequence are unwrapped through .Value.
    ''' </summary>
    Friend Function Map(aAttributes As List(Of AttributeDTO)) As List(Of PPSGAttributeStub)
        Return aAttributes.Select(Function(x) New PPSGAttributeStub() With
                                             {
                                                 .AU = x.ID.Value,
                                                 .AU_VERSION = x.ObjectVersion.Value,
                                                 .VALUE = x.OriginalValue,
                                                 .VALUE_S = x.Value,
                                                 .AU_SEQ = x.Sequence.Value,
                                                 .FORMAT = x.Format
                                             }).ToList()
    End Function

End Class
End Namespace
