' Stand-in for System.Management: Mono's ManagementObjectSearcher.Get() throws NotImplementedException.
' It answers "Select * From Win32_Processor" with one processor whose ProcessorID is the
' environment variable PROCESSOR_ID where set, else the first 16 characters of /etc/machine-id.
Namespace System.Management

    Public Class ManagementObjectSearcher
        Implements IDisposable

        Private ReadOnly _query As String

        Public Sub New(ByVal queryString As String)
            _query = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim found As New ManagementObjectCollection
            ' Only this one query is answered; any other gives an empty collection, while WMI
            ' evaluates whatever query it is given.
            If String.Equals(_query.Trim(), "Select * From Win32_Processor", StringComparison.OrdinalIgnoreCase) Then
                Dim id As String = Environment.GetEnvironmentVariable("PROCESSOR_ID")
                If String.IsNullOrEmpty(id) Then
                    id = IO.File.ReadAllText("/etc/machine-id").Trim().ToUpperInvariant()
                    id = id.Substring(0, Math.Min(16, id.Length))
                End If
                Dim processor As New ManagementObject
                processor.Values("ProcessorID") = id
                found.Add(processor)
            End If
            Return found
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits Collections.Generic.List(Of ManagementObject)
    End Class

    Public Class ManagementObject
        Friend ReadOnly Values As New Collections.Generic.Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Return Values(propertyName)
            End Get
        End Property
    End Class

End Namespace
