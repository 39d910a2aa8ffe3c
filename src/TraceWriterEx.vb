''' <summary>
''' Appends timestamped lines to a text log in AppPath through a single shared instance. Before each
''' write, a log over 1 MB is copied to a .bak file, replacing any earlier backup, and then deleted,
''' so only one older file is kept. Each write locks on the instance, so concurrent callers take
''' turns. Errors raised while writing are shown in a message box and are not rethrown to the
''' caller.
''' </summary>
Public Class TraceWriterEx
    ''' <summary>
    ''' Built when the class is first used. Its constructor makes sure the AppPath folder exists.
    ''' </summary>
    Private Shared ReadOnly _myObj As New TraceWriterEx()
    Public AssemblyName As String = ""
    Private Sub New()

        SyncLock Me

            'Create Log File Name 
            AssemblyName = "ELDALIOConference"
            If Not IO.Directory.Exists(ELDALIOModule.AppPath) Then
                IO.Directory.CreateDirectory(ELDALIOModule.AppPath)
            End If

        End SyncLock
    End Sub

    Public Shared ReadOnly Property GetInstance() As TraceWriterEx
        Get
            Return _myObj
        End Get
    End Property

#Region "Main Function"
    ''' <summary>
    ''' Write To Error Log
    ''' </summary>
    ''' <param name="message">Enter  massage For Write</param>
    ''' <remarks></remarks>
    Public Sub WriteLine(ByVal message As String)
        SyncLock Me
            Dim sw As System.IO.StreamWriter = Nothing
            Try
                If IO.File.Exists(ELDALIOModule.AppPath & "\" & AssemblyName & ".txt") Then
                    Dim fl As New System.IO.FileInfo(ELDALIOModule.AppPath & "\" & AssemblyName & ".txt")
                    'If File Size is > 1 Mb
                    If fl.Length > (1024 * 1024) Then
                        fl.CopyTo(ELDALIOModule.AppPath & "\" & AssemblyName & ".bak", True)
                        fl.Delete()
                    End If
                    fl = Nothing
                End If
                ' AppendText creates the file if it is missing, so a new log starts after
                ' rotation.
                sw = IO.File.AppendText(ELDALIOModule.AppPath & "\" & AssemblyName & ".txt")

                ' Now is turned into text using the current culture's date and time format.
                sw.WriteLine("" & Now & " :- " & message)

            Catch ex As Exception
                MsgBox("Add Trace Error : " & ex.Message)
            Finally
                If sw IsNot Nothing Then
                    sw.Close()
                    sw.Dispose()
                End If
            End Try
        End SyncLock

    End Sub
    ''' <summary>
    ''' Write Error In Error Log
    ''' </summary>
    ''' <param name="_ex">Set Exception</param>
    ''' <param name="customErrMsg">(Optional) Set Custom Error Message</param>
    ''' <remarks></remarks>
    Public Sub WriteLine(ByVal _ex As Exception, Optional ByVal customErrMsg As String = "")
        SyncLock Me
            Dim sw As System.IO.StreamWriter = Nothing
            Try
                If IO.File.Exists(ELDALIOModule.AppPath & "\" & AssemblyName & ".txt") Then
                    Dim fl As New System.IO.FileInfo(ELDALIOModule.AppPath & "\" & AssemblyName & ".txt")
                    'If File Size is > 1 Mb
                    If fl.Length > (1024 * 1024) Then
                        fl.CopyTo(ELDALIOModule.AppPath & "\" & AssemblyName & ".bak", True)
                        fl.Delete()
                    End If
                    fl = Nothing
                End If
                sw = IO.File.AppendText(ELDALIOModule.AppPath & "\" & AssemblyName & ".txt")
                ' A non-blank custom message is written before the exception text. Only the
                ' exception's Message is logged, not its stack trace.
                If customErrMsg.Trim.Length > 0 Then
                    sw.WriteLine("" & Now & " : ( Error ) :- " & customErrMsg.Trim & "( Error Details) :- " & _ex.Message)
                Else
                    sw.WriteLine("" & Now & " : ( Error ) :- " & _ex.Message)

                End If
            Catch ex As Exception
                ' Failures, including a locked or unwritable log file, show a message box instead
                ' of propagating.
                MsgBox("Add Trace Error : " & ex.Message)
            Finally
                If Not (sw Is Nothing) Then
                    sw.Close()
                    sw.Dispose()
                End If
            End Try
        End SyncLock

    End Sub
#End Region

End Class
