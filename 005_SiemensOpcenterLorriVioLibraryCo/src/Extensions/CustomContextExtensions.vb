' Builds a text key describing the entity carried by a custom context, picking the key format from
' the first entity interface that the entity's runtime type implements. IsLike performs each
' interface test, and the branches are tried in a fixed order. Each key joins name=value pairs
' with "#" and ends with the entity's status.
Imports RnD.Model
Imports RnD.Model.Interfaces
Imports RnD.Model.BaseTypes

Namespace Extensions
Public Module CustomContextExtensions

    Public Function GetObjectKeyAsString(aContext As ICustomContext) As String
        Dim theKey As String = ""
        Dim typeOfEntity As Type = aContext.Entity.GetType()
        ' Branch order decides the format when a type implements several of these interfaces,
        ' because only the first match is used.
        If IsLike(Of IRequest)(typeOfEntity) Then
            Dim theRq = CType(aContext.Entity, IRequest)
            theKey = String.Format("rq={0}#status={1}", theRq.ID, theRq.Status)

        ElseIf IsLike(Of ISample)(typeOfEntity) Then
            Dim theSc = CType(aContext.Entity, ISample)
            theKey = String.Format("sc={0}#status={1}", theSc.ID, theSc.Status)

        ElseIf IsLike(Of IParameterGroup)(typeOfEntity) Then
            Dim thePg = CType(aContext.Entity, IParameterGroup)
            ' Example: sample "S1", group "G", group node 2 and status "AV" give
            ' "sc=S1#pg=G#pgnode=2#status=AV".
            theKey = String.Format("sc={0}#pg={1}#pgnode={2}#status={3}", thePg.Sample, thePg.ParameterGroup, thePg.ParameterGroupNode, thePg.Status)

        ElseIf IsLike(Of IParameter)(typeOfEntity) Then
            Dim thePa = CType(aContext.Entity, IParameter)
            theKey = String.Format("sc={0}#pg={1}#pgnode={2}#pa={3}#panode{4}#status={5}", thePa.Sample, thePa.ParameterGroup, thePa.ParameterGroupNode, thePa.Parameter, thePa.ParameterNode, thePa.Status)

        ElseIf IsLike(Of IMethod)(typeOfEntity) Then
            Dim theMe = CType(aContext.Entity, IMethod)
            theKey = String.Format("sc={0}#pg={1}#pgnode={2}#pa={3}#panode{4}#me={5}#menode={6}#status={7}", theMe.Sample, theMe.ParameterGroup, theMe.ParameterGroupNode, theMe.Parameter, theMe.ParameterNode, theMe.Method, theMe.MethodNode, theMe.Status)

        ElseIf IsLike(Of IWorksheet)(typeOfEntity) Then
            Dim theWs = CType(aContext.Entity, IWorksheet)
            theKey = String.Format("ws={0}#status={1}", theWs.ID, theWs.Status)

        ElseIf IsLike(Of IInfoCard)(typeOfEntity) Then
            Dim theIc = CType(aContext.Entity, IInfoCard)
            ' Info cards and info fields are keyed by their parent instance rather than by a
            ' sample.
            theKey = String.Format("ParentInstance={0}#InfoCard={1}#status={2}", theIc.ParentInstance, theIc.ID, theIc.Status)

        ElseIf IsLike(Of IInfoField)(typeOfEntity) Then
            Dim theIf = CType(aContext.Entity, IInfoField)
            theKey = String.Format("ParentInstance={0}#InfoCard={1}#InfoCardNumber={2}#ID={3}#InfoFieldNodeNumber={4}#status={5}", theIf.ParentInstance, theIf.InfoCard, theIf.InfoCardNodeNumber, theIf.ID, theIf.InfoFieldNodeNumber, theIf.Status)

        End If
        ' An entity matching none of the interfaces yields an empty string, so callers must accept
        ' an empty key.
        Return theKey
    End Function

    ''' <summary>
    ''' True when aType is T itself or derives from or implements T; swapping the two types in
    ''' IsAssignableFrom would reverse the test.
    ''' </summary>
    Public Function IsLike(Of T)(aType As Type) As Boolean
        Return GetType(T).IsAssignableFrom(aType)
    End Function

End Module
End Namespace
