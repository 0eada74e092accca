' Stand-in for Visual Studio: the EnvDTE objects are transparent proxies whose calls are answered
' by plain backing objects (StandIn) holding only the members the add-in calls.
Imports System.Reflection
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports Microsoft.VisualBasic.CompilerServices

''' <summary>
''' A backing object: Face is the EnvDTE interface its proxy stands for. Its proxy is made for its
''' own class, so that Visual Basic's late binder, which looks members up on GetType(), finds them
''' whatever interfaces the proxy was cast to before.
''' </summary>
Public MustInherit Class StandIn
    Inherits MarshalByRefObject
    Public Face As Type
    Private mProxy As Object

    Protected Sub New(ByVal FaceType As Type)
        Face = FaceType
    End Sub

    Public Function AsProxy() As Object
        If mProxy Is Nothing Then mProxy = New DteProxy(Me).GetTransparentProxy()
        Return mProxy
    End Function

    ''' <summary>The backing object behind a proxy, or the value itself.</summary>
    Public Shared Function Unwrap(ByVal Value As Object) As Object
        If Value IsNot Nothing AndAlso RemotingServices.IsTransparentProxy(Value) Then
            Return CType(RemotingServices.GetRealProxy(Value), DteProxy).Target
        End If
        Return Value
    End Function
End Class

''' <summary>
''' Casts to any interface; each call is made late-bound on the backing object, with "get_"
''' stripped, and its result turned into the type the interface declares.
''' </summary>
Public Class DteProxy
    Inherits RealProxy
    Implements IRemotingTypeInfo

    Public ReadOnly Target As StandIn

    Public Sub New(ByVal Backing As StandIn)
        MyBase.New(Backing.GetType())
        Target = Backing
    End Sub

    Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

    Public Function CanCastTo(ByVal fromType As Type, ByVal o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        If fromType.IsAssignableFrom(Target.Face) Then Return True
        Return fromType.IsInterface AndAlso (fromType.Namespace.StartsWith("EnvDTE") OrElse fromType.Namespace.StartsWith("VSLangProj"))
    End Function

    Public Overrides Function Invoke(ByVal msg As IMessage) As IMessage
        Dim CallMsg As IMethodCallMessage = CType(msg, IMethodCallMessage)
        Dim Method As MethodInfo = CType(CallMsg.MethodBase, MethodInfo)
        Dim Args() As Object = CallMsg.Args
        Try
            Dim Plain(Args.Length - 1) As Object
            For i As Integer = 0 To Args.Length - 1
                Plain(i) = StandIn.Unwrap(Args(i))
            Next
            Dim Result As Object = Nothing
            Dim Name As String = CallMsg.MethodName
            If Name = "FieldGetter" Then
                ' The late binder's read of a backing field: (type name, field name, ByRef value).
                Dim Field As FieldInfo = Target.GetType().GetField(CStr(Plain(1)))
                Args(2) = ToFace(Field.GetValue(Target), Field.FieldType)
            ElseIf Method.DeclaringType Is GetType(Object) Then
                Result = Method.Invoke(Target, Plain)
            ElseIf Name.StartsWith("set_") OrElse Name.StartsWith("let_") Then
                NewLateBinding.LateSet(Target, Nothing, Name.Substring(4), Plain, Nothing, Nothing)
            Else
                If Name.StartsWith("get_") Then Name = Name.Substring(4)
                If Method.ReturnType Is GetType(Void) Then
                    NewLateBinding.LateCall(Target, Nothing, Name, Plain, Nothing, Nothing, Nothing, True)
                Else
                    Result = NewLateBinding.LateGet(Target, Nothing, Name, Plain, Nothing, Nothing, Nothing)
                End If
            End If
            Return New ReturnMessage(ToFace(Result, Method.ReturnType), Args, Args.Length, CallMsg.LogicalCallContext, CallMsg)
        Catch ex As Exception
            Dim Inner As Exception = ex
            While TypeOf Inner Is TargetInvocationException AndAlso Inner.InnerException IsNot Nothing
                Inner = Inner.InnerException
            End While
            Return New ReturnMessage(Inner, CallMsg)
        End Try
    End Function

    ''' <summary>Backing objects become proxies, numbers become the declared enum or type.</summary>
    Public Shared Function ToFace(ByVal Value As Object, ByVal Declared As Type) As Object
        If Value Is Nothing Then Return Nothing
        If TypeOf Value Is StandIn Then Return CType(Value, StandIn).AsProxy()
        If TypeOf Value Is IEnumerator Then
            Dim Items As New List(Of Object)
            Dim Source As IEnumerator = CType(Value, IEnumerator)
            While Source.MoveNext()
                Items.Add(ToFace(Source.Current, GetType(Object)))
            End While
            Return Items.GetEnumerator()
        End If
        If Declared.IsEnum Then Return [Enum].ToObject(Declared, Value)
        If (Declared.IsPrimitive OrElse Declared Is GetType(String)) AndAlso Not Declared.IsInstanceOfType(Value) Then
            Return Convert.ChangeType(Value, Declared)
        End If
        Return Value
    End Function
End Class
