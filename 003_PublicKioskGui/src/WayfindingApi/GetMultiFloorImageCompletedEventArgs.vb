' Carries the outcome of an asynchronous multi-floor image request to its completion handler,
' exposing the first returned value as a byte array once error and cancellation are checked.
Option Strict On
Option Explicit On


Imports System
Imports System.ComponentModel
Imports System.ServiceModel

Namespace WayfindingApi
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Partial Public Class GetMultiFloorImageCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Public Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Byte()
            Get
                ' Throws for a recorded error or cancellation, so a failed call never yields a
                ' value.
                Me.RaiseExceptionIfNecessary
                ' Only the first slot is read; a non-byte-array value there makes the cast throw.
                Return CType(Me.results(0),Byte())
            End Get
        End Property
    End Class
End Namespace
