' Stand-in for System.Management (WMI), which Mono does not implement: it answers only the
' Win32_Processor query that CoreComponents.SystemInfo makes, from this machine's /proc/cpuinfo.
Namespace System.Management

    Public Class ManagementException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class ManagementObject
        Private ReadOnly m_ProcessorId As String

        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                If propertyName <> "ProcessorId" Then Throw New ManagementException("Not found: " & propertyName)
                Return m_ProcessorId
            End Get
        End Property

        Friend Sub New(ByVal processorId As String)
            m_ProcessorId = processorId
        End Sub
    End Class

    Public Class ManagementObjectCollection
        Inherits List(Of ManagementObject)
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly m_Query As String

        Public Sub New(ByVal scope As String, ByVal queryString As String)
            m_Query = queryString
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            If Not m_Query.EndsWith(" FROM Win32_Processor", StringComparison.OrdinalIgnoreCase) Then Throw New ManagementException("Invalid class: " & m_Query)
            Dim result As New ManagementObjectCollection
            ' /proc/cpuinfo holds one block of "name : value" lines a processor, blocks parted by blank lines.
            For Each block As String In IO.File.ReadAllText("/proc/cpuinfo").Split(New String() {vbLf & vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim fields As New Dictionary(Of String, String)
                For Each line As String In block.Split(vbLf)
                    Dim colon As Integer = line.IndexOf(":"c)
                    If colon > 0 Then fields(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
                Next
                If fields.ContainsKey("vendor_id") Then
                    ' x86: the vendor's name as hex bytes, then family, model and stepping
                    Dim id As New Text.StringBuilder
                    For Each b As Byte In Text.Encoding.ASCII.GetBytes(fields("vendor_id"))
                        id.Append(b.ToString("X2"))
                    Next
                    For Each name As String In {"cpu family", "model", "stepping"}
                        id.Append(CInt(fields(name)).ToString("X2"))
                    Next
                    result.Add(New ManagementObject(id.ToString()))
                ElseIf fields.ContainsKey("CPU implementer") Then
                    ' Arm: implementer, variant, part and revision, laid out as in the MIDR register
                    Dim midr As Integer = Convert.ToInt32(fields("CPU implementer"), 16) << 24 Or
                        Convert.ToInt32(fields("CPU variant"), 16) << 20 Or
                        Convert.ToInt32(fields("CPU part"), 16) << 4 Or CInt(fields("CPU revision"))
                    result.Add(New ManagementObject(midr.ToString("X8")))
                End If
            Next
            Return result
        End Function
    End Class

End Namespace
