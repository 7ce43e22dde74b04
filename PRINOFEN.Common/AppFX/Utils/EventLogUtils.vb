' Registers an event source under the given log, but only if no source with that name exists. If
' creation throws, the method tries to delete a source and a log under each of the two names and
' ignores every error, so the source may be left unregistered.
Imports System.IO.Compression
Imports System.Security.Cryptography.Pkcs
Imports System.Xml.Schema
Imports System.Xml.Serialization

Namespace AppFX.Utils
Public Class EventLogUtils

    Public Shared Sub CreaEventSourceSeNonEsiste(ByVal logSource As String, ByVal logName As String)

        If (Not System.Diagnostics.EventLog.SourceExists(logSource)) Then
            Try
                System.Diagnostics.EventLog.CreateEventSource(New System.Diagnostics.EventSourceCreationData(logSource, logName))
            Catch ex As Exception
                ' Each removal sits in its own Try, so one failure does not skip the rest.
                Try
                    System.Diagnostics.EventLog.DeleteEventSource(logSource)
                Catch ex2 As Exception
                End Try

                Try
                    System.Diagnostics.EventLog.DeleteEventSource(logName)
                Catch ex2 As Exception

                End Try

                Try
                    System.Diagnostics.EventLog.Delete(logName)
                Catch ex2 As Exception
                End Try

                Try
                    System.Diagnostics.EventLog.Delete(logSource)
                Catch ex2 As Exception
                End Try


            End Try
        End If

    End Sub

End Class
End Namespace
