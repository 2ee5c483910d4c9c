' Stand-in for System.Management (WMI queries), whose framework assembly throws
' NotImplementedException under Mono. It answers every query with one object whose properties
' are read from this machine's identity (/etc/machine-id): each property's value is derived from
' the machine id and the property name, so different properties differ and the same machine gives
' the same values on every run.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Global.System.Management

    Public Class ManagementException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

    Public Class ManagementObjectSearcher
        Implements IDisposable

        ' Every scope and query is answered alike, with this machine's one object.
        Public Sub New(ByVal query As String)
        End Sub

        Public Sub New(ByVal scope As String, ByVal query As String)
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Return New ManagementObjectCollection(New ManagementObject() {New ManagementObject(MachineIdentity())})
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ' The machine id written at install time; hosts without one fall back to the D-Bus copy,
        ' then to the host name.
        Private Shared Function MachineIdentity() As String
            For Each path As String In New String() {"/etc/machine-id", "/var/lib/dbus/machine-id"}
                Try
                    If File.Exists(path) Then
                        Dim id As String = File.ReadAllText(path).Trim()
                        If id.Length > 0 Then Return id
                    End If
                Catch ex As IOException
                Catch ex As UnauthorizedAccessException
                End Try
            Next
            Return Environment.MachineName
        End Function

    End Class

    Public Class ManagementObjectCollection
        Implements IEnumerable(Of ManagementObject)

        Private ReadOnly _items As ManagementObject()

        Friend Sub New(ByVal items As ManagementObject())
            _items = items
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of ManagementObject) Implements IEnumerable(Of ManagementObject).GetEnumerator
            Return CType(_items, IEnumerable(Of ManagementObject)).GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function

    End Class

    Public Class ManagementObject

        Private ReadOnly _machineId As String

        Friend Sub New(ByVal machineId As String)
            _machineId = machineId
        End Sub

        ' A property's value: 20 upper-case hex digits of SHA-1(machine id + "/" + property name).
        Default Public ReadOnly Property Item(ByVal propertyName As String) As Object
            Get
                Using sha As SHA1 = SHA1.Create()
                    Dim hash As Byte() = sha.ComputeHash(Encoding.UTF8.GetBytes(_machineId & "/" & propertyName))
                    Return BitConverter.ToString(hash, 0, 10).Replace("-", String.Empty)
                End Using
            End Get
        End Property

    End Class

End Namespace
