Imports System.IO
Imports System.IO.Pipes
Imports System.Threading
Imports System.Windows

Namespace MicrosoftEx.Shell

    ''' <summary>
    ''' An application that a later start of the same program hands its command line to.
    ''' </summary>
    Public Interface ISingleInstanceApp
        Function SignalExternalCommandLineArgs(ByVal args As IList(Of String)) As Boolean
    End Interface

    ''' <summary>
    ''' Lets one instance of the program run per user. The first start owns a mutex named after the unique string and
    ''' listens on a pipe of the same name; a later start sends its command line down that pipe and is told to exit.
    ''' </summary>
    Public NotInheritable Class SingleInstance(Of TApplication As {Application, ISingleInstanceApp})

        Private Shared singleInstanceMutex As Mutex

        Public Shared Function InitializeAsFirstInstance(ByVal uniqueName As String) As Boolean
            Dim name As String = uniqueName & "_" & Environment.UserName
            Dim firstInstance As Boolean
            singleInstanceMutex = New Mutex(True, name, firstInstance)
            If firstInstance Then
                Dim listener As New Thread(AddressOf Listen) With {.IsBackground = True}
                listener.Start(name)
            Else
                SignalFirstInstance(name, Environment.GetCommandLineArgs())
            End If
            Return firstInstance
        End Function

        Public Shared Sub Cleanup()
            If Not IsNothing(singleInstanceMutex) Then
                singleInstanceMutex.ReleaseMutex()
                singleInstanceMutex.Close()
                singleInstanceMutex = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Each connection brings one command line, a line an argument; the application gets it on its dispatcher.
        ''' </summary>
        Private Shared Sub Listen(ByVal name As Object)
            While True
                Dim args As New List(Of String)
                Using pipe As New NamedPipeServerStream(CStr(name), PipeDirection.In)
                    pipe.WaitForConnection()
                    Using reader As New StreamReader(pipe)
                        While Not reader.EndOfStream
                            args.Add(reader.ReadLine())
                        End While
                    End Using
                End Using
                Dim app As TApplication = TryCast(Application.Current, TApplication)
                If Not IsNothing(app) Then
                    app.Dispatcher.BeginInvoke(New Func(Of IList(Of String), Boolean)(AddressOf app.SignalExternalCommandLineArgs), args)
                End If
            End While
        End Sub

        Private Shared Sub SignalFirstInstance(ByVal name As String, ByVal args As String())
            Try
                Using pipe As New NamedPipeClientStream(".", name, PipeDirection.Out)
                    pipe.Connect(3000)
                    Using writer As New StreamWriter(pipe)
                        For Each arg As String In args
                            writer.WriteLine(arg)
                        Next
                    End Using
                End Using
            Catch ex As TimeoutException
                ' The first instance is still starting or closing; this start just exits.
            End Try
        End Sub
    End Class
End Namespace
