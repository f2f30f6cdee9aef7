Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.ServiceModel.Dispatcher
Imports System.Threading

''' <summary>
''' Gives an endpoint what WCF does for it on .NET and Mono's WCF does not. Every operation runs
''' through the synchronization context of the thread that made the behavior, as
''' UseSynchronizationContext does: Form1_Load opens the hosts on the UI thread, so the calls run
''' there and their listener events may touch the Monitor window. And a WebFaultException answers
''' with its status code and its detail, as WebHttpBehavior does.
''' </summary>
Public Class NetFrameworkDispatchBehavior
    Implements IEndpointBehavior

    Private ReadOnly _context As SynchronizationContext = SynchronizationContext.Current

    Public Sub ApplyDispatchBehavior(endpoint As ServiceEndpoint, endpointDispatcher As EndpointDispatcher) Implements IEndpointBehavior.ApplyDispatchBehavior
        endpointDispatcher.ChannelDispatcher.ErrorHandlers.Add(New WebFaultErrorHandler())
        If _context Is Nothing Then Exit Sub
        For Each operation In endpointDispatcher.DispatchRuntime.Operations
            operation.Invoker = New ContextInvoker(operation.Invoker, _context)
        Next
    End Sub

    Public Sub AddBindingParameters(endpoint As ServiceEndpoint, bindingParameters As BindingParameterCollection) Implements IEndpointBehavior.AddBindingParameters
    End Sub

    Public Sub ApplyClientBehavior(endpoint As ServiceEndpoint, clientRuntime As ClientRuntime) Implements IEndpointBehavior.ApplyClientBehavior
    End Sub

    Public Sub Validate(endpoint As ServiceEndpoint) Implements IEndpointBehavior.Validate
    End Sub

    Private Class ContextInvoker
        Implements IOperationInvoker

        Private ReadOnly _inner As IOperationInvoker
        Private ReadOnly _context As SynchronizationContext

        Public Sub New(inner As IOperationInvoker, context As SynchronizationContext)
            _inner = inner
            _context = context
        End Sub

        Public ReadOnly Property IsSynchronous As Boolean Implements IOperationInvoker.IsSynchronous
            Get
                Return True
            End Get
        End Property

        Public Function AllocateInputs() As Object() Implements IOperationInvoker.AllocateInputs
            Return _inner.AllocateInputs()
        End Function

        ''' <summary>
        ''' An exception of the operation, a WebFaultException among them, reaches WCF unchanged.
        ''' </summary>
        Public Function Invoke(instance As Object, inputs() As Object, ByRef outputs() As Object) As Object Implements IOperationInvoker.Invoke
            Dim result As Object = Nothing
            Dim results() As Object = Nothing
            Dim failure As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
            _context.Send(Sub(state)
                              Try
                                  result = _inner.Invoke(instance, inputs, results)
                              Catch ex As Exception
                                  failure = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                              End Try
                          End Sub, Nothing)
            If failure IsNot Nothing Then failure.Throw()
            outputs = results
            Return result
        End Function

        Public Function InvokeBegin(instance As Object, inputs() As Object, callback As AsyncCallback, state As Object) As IAsyncResult Implements IOperationInvoker.InvokeBegin
            Throw New NotSupportedException()
        End Function

        Public Function InvokeEnd(instance As Object, ByRef outputs() As Object, result As IAsyncResult) As Object Implements IOperationInvoker.InvokeEnd
            Throw New NotSupportedException()
        End Function
    End Class
End Class
