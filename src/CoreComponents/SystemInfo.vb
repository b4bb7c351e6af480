Imports System
Imports System.Management

Namespace CoreComponents
Public Class SystemInfo

#Region "Private Members"

    Public m_strMachineID As String
    Private m_strCPUSerial As String

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Queries WMI for processors. With several processors the loop keeps the last ProcessorId. A
    ''' ManagementException leaves the serial as Nothing.
    ''' </summary>
    Public Sub New()

        Try
            'just do Processor
            Dim mbs As New ManagementObjectSearcher("root\CIMV2", "SELECT * FROM Win32_Processor")
            Dim mbsList As ManagementObjectCollection = mbs.Get()
            Dim mo As ManagementObject
            For Each mo In mbsList
                m_strCPUSerial = CType(mo.Item("ProcessorId"), String)
            Next
        Catch mex As ManagementException
        End Try
        ' Must follow the query because GetCoreMachineID reads CPUSerial. A Nothing serial makes
        ' EncryptString fail, and the machine ID becomes Nothing.
        m_strMachineID = GetCoreMachineID()
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The machine ID is the processor id run through EncryptString with a fixed key, so it changes
    ''' only if the processor id or the key changes.
    ''' </summary>
    Private Function GetCoreMachineID() As String
        Dim InfoCrypt As New SimpleCrypt
        Return InfoCrypt.EncryptString(CPUSerial, "LICENSE_CRYPT_KEY_PLACEHOLDER")
    End Function

#End Region

#Region "Public Properties"
    Public ReadOnly Property CoreMachineID()
        Get
            Return m_strMachineID
        End Get
    End Property
    Public ReadOnly Property CPUSerial()
        Get
            Return m_strCPUSerial
        End Get
    End Property
#End Region

End Class
End Namespace
