' Stand-in for the browser engine behind Mono's WebBrowser control, which has none on Debian.
' Mono loads this assembly (mono-webkit) and creates Mono.WebKit.WebBrowser when
' MONO_BROWSER_ENGINE=webkit is set. It loads pages over HTTP, synchronously, as plain text.
' Visual Basic cannot declare IWebBrowser's CreateNewWindow event (its delegate returns a
' value), so the engine answers the interfaces through a remoting proxy: the members below
' are found by name, and every other member does nothing.
Imports System.IO
Imports System.Net
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Activation
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies

Namespace Mono.WebKit

    <EngineProxy>
    Public Class WebBrowser
        Inherits ContextBoundObject
    End Class

    Public Class Engine
        Private ReadOnly page As New Document()
        Private loadFinished As LoadFinishedEventHandler

        Public Function Load(handle As IntPtr, width As Integer, height As Integer) As Boolean
            Return True
        End Function

        Public Function get_Initialized() As Boolean
            Return True
        End Function

        Public Function get_Document() As Object
            Return New EngineProxy.Dispatcher(GetType(IDocument), page).GetTransparentProxy()
        End Function

        Public Function get_Navigation() As Object
            Return New EngineProxy.Dispatcher(GetType(INavigation), Me).GetTransparentProxy()
        End Function

        Public Sub add_LoadFinished(handler As LoadFinishedEventHandler)
            loadFinished = CType([Delegate].Combine(loadFinished, handler), LoadFinishedEventHandler)
        End Sub

        ' about:blank empties the document; an http address replaces it with the response body,
        ' also for an error status; when no server answers within 6 seconds it stays as it was.
        Public Sub Go(url As String)
            If url = "about:blank" Then
                page.Text = ""
            Else
                Dim request = WebRequest.Create(url)
                request.Timeout = 6000
                Dim response As WebResponse = Nothing
                Try
                    response = request.GetResponse()
                Catch ex As WebException When ex.Response IsNot Nothing
                    response = ex.Response
                Catch ex As System.Exception
                End Try
                If response IsNot Nothing Then
                    Using reader As New StreamReader(response.GetResponseStream())
                        page.Text = reader.ReadToEnd()
                    End Using
                    response.Close()
                End If
            End If
            page.Url = url
            loadFinished?.Invoke(Me, New LoadFinishedEventArgs(url))
        End Sub

        Public Sub Go(url As String, flags As LoadFlags)
            Go(url)
        End Sub

        Public Sub Reload()
            loadFinished?.Invoke(Me, New LoadFinishedEventArgs(page.Url))
        End Sub

        Public Sub Reload(option1 As ReloadOption)
            Reload()
        End Sub
    End Class

    ' The loaded page as text; it is its own document element.
    Public Class Document
        Friend Text As String = ""
        Friend Url As String = "about:blank"

        Public Sub Write(text As String)
            Me.Text += text
        End Sub

        Public Function get_DocumentElement() As Object
            Return New EngineProxy.Dispatcher(GetType(IElement), Me).GetTransparentProxy()
        End Function

        Public Function get_OuterHTML() As String
            Return Text
        End Function

        Public Function get_Url() As String
            Return Url
        End Function
    End Class

    ' Makes "New WebBrowser" hand out a proxy that answers for IWebBrowser through an Engine.
    <AttributeUsage(AttributeTargets.Class)>
    Public Class EngineProxy
        Inherits ProxyAttribute

        Public Overrides Function CreateInstance(serverType As Type) As MarshalByRefObject
            Return CType(New Dispatcher(serverType, Nothing).GetTransparentProxy(), MarshalByRefObject)
        End Function

        ' Calls the target's member of the same name and parameters; a missing one does nothing.
        Friend Class Dispatcher
            Inherits RealProxy
            Implements IRemotingTypeInfo

            Private target As Object

            Public Sub New(type As Type, target As Object)
                MyBase.New(type)
                Me.target = target
            End Sub

            Public Overrides Function Invoke(msg As IMessage) As IMessage
                Dim ctor = TryCast(msg, IConstructionCallMessage)
                If ctor IsNot Nothing Then
                    target = New Engine()
                    Return New Constructed()
                End If
                Dim callMsg = CType(msg, IMethodCallMessage)
                Dim types = callMsg.MethodBase.GetParameters().Select(Function(p) p.ParameterType).ToArray()
                Dim method = target.GetType().GetMethod(callMsg.MethodName, types)
                Dim result As Object = Nothing
                If method IsNot Nothing Then
                    result = method.Invoke(target, callMsg.Args)
                Else
                    Dim returnType = CType(callMsg.MethodBase, Reflection.MethodInfo).ReturnType
                    If returnType.IsValueType AndAlso returnType IsNot GetType(Void) Then result = Activator.CreateInstance(returnType)
                End If
                Return New ReturnMessage(result, Nothing, 0, callMsg.LogicalCallContext, callMsg)
            End Function

            Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

            Public Function CanCastTo(fromType As Type, o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
                Return True
            End Function
        End Class

        ' The answer to the constructor's call, which has nothing to return.
        Private Class Constructed
            Implements IConstructionReturnMessage

            Public ReadOnly Property Exception As System.Exception Implements IMethodReturnMessage.Exception
            Public ReadOnly Property OutArgCount As Integer Implements IMethodReturnMessage.OutArgCount
            Public ReadOnly Property OutArgs As Object() = {} Implements IMethodReturnMessage.OutArgs
            Public ReadOnly Property ReturnValue As Object Implements IMethodReturnMessage.ReturnValue
            Public Function GetOutArg(argNum As Integer) As Object Implements IMethodReturnMessage.GetOutArg : End Function
            Public Function GetOutArgName(index As Integer) As String Implements IMethodReturnMessage.GetOutArgName : End Function
            Public ReadOnly Property ArgCount As Integer Implements IMethodMessage.ArgCount
            Public ReadOnly Property Args As Object() = {} Implements IMethodMessage.Args
            Public ReadOnly Property HasVarArgs As Boolean Implements IMethodMessage.HasVarArgs
            Public ReadOnly Property LogicalCallContext As LogicalCallContext Implements IMethodMessage.LogicalCallContext
            Public ReadOnly Property MethodBase As Reflection.MethodBase Implements IMethodMessage.MethodBase
            Public ReadOnly Property MethodName As String Implements IMethodMessage.MethodName
            Public ReadOnly Property MethodSignature As Object Implements IMethodMessage.MethodSignature
            Public ReadOnly Property TypeName As String Implements IMethodMessage.TypeName
            Public ReadOnly Property Uri As String Implements IMethodMessage.Uri
            Public Function GetArg(argNum As Integer) As Object Implements IMethodMessage.GetArg : End Function
            Public Function GetArgName(index As Integer) As String Implements IMethodMessage.GetArgName : End Function
            Public ReadOnly Property Properties As IDictionary Implements IMessage.Properties
        End Class
    End Class
End Namespace
