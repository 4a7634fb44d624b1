' Formatters that wrap the text written for a group or function on a component label. The base
' class fixes the order Prepend, callback, Append, where the callback writes the contents.
' Subclasses override only the two hooks to choose the surrounding punctuation: parentheses, a
' colon, or just a trailing space. DefaultGroupFormatter uses the parenthesis style.
Namespace Model

    Public MustInherit Class GroupAndFunctionFormatter
        Implements IGroupAndFunctionFormatter

        ''' <summary>
        ''' The callback must write the contents onto the same label, between the opening and
        ''' closing text.
        ''' </summary>
        Public Sub FormatGroupContents(aLabel As Belmebex.IComponentLabel, callback As Action) Implements Global.RnD.IGroupAndFunctionFormatter.FormatGroupContents
            Prepend(aLabel)
            callback.Invoke
            Append(aLabel)
        End Sub
        
        Protected Overridable Sub Prepend(aLabel As Belmebex.IComponentLabel) Implements IGroupAndFunctionFormatter.Prepend
        End Sub

        Protected Overridable Sub Append(aLabel As Belmebex.IComponentLabel) Implements IGroupAndFunctionFormatter.Append
        End Sub

    End Class

    Public Class DefaultGroupFormatter
        Inherits FunctionContentEnumeratorInPharanteses

    End Class

    Public Class FunctionContentEnumeratorInPharanteses
        Inherits GroupAndFunctionFormatter


        ''' <summary>
        ''' Gives the shape "(contents) ", with TrimEnd applied to the label before the closing
        ''' parenthesis.
        ''' </summary>
        Protected Overrides Sub Prepend(aLabel As Model.Belmebex.IComponentLabel)
            aLabel.Append("(")
        End Sub

        Protected Overrides Sub Append(aLabel As Model.Belmebex.IComponentLabel)
            aLabel.TrimEnd.Append(")").Append(" ")
        End Sub

    End Class

    Public Class FunctionContentEnumeratorAfterAColon
        Inherits GroupAndFunctionFormatter
        
        ''' <summary>
        ''' Gives "text: contents ", with TrimEnd applied before the colon and again before the
        ''' final space.
        ''' </summary>
        Protected Overrides Sub Prepend(aLabel As Model.Belmebex.IComponentLabel)
            aLabel.TrimEnd.Append(":").Append(" ")
        End Sub

        Protected Overrides Sub Append(aLabel As Model.Belmebex.IComponentLabel)
            aLabel.TrimEnd.Append(" ")
        End Sub

    End Class

    Public Class FunctionContentSimpleEnumerator
        Inherits GroupAndFunctionFormatter


        ''' <summary>
        ''' Adds nothing before the contents and only a trailing space after them.
        ''' </summary>
        Protected Overrides Sub Append(aLabel As Model.Belmebex.IComponentLabel)
            aLabel.TrimEnd.Append(" ")
        End Sub

    End Class

End Namespace
