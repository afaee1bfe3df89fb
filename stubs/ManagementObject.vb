' Stand-in for the framework's System.Management.ManagementObject, which throws
' NotImplementedException under Mono. It stands for the board (Win32_BaseBoard) only:
' its SerialNumber is this machine's id, read from /etc/machine-id.
Namespace Global.System.Management

    Public Class ManagementObject
        Implements IDisposable

        Public Sub New(ByVal path As String)
        End Sub

        Public ReadOnly Property Properties(ByVal name As String) As PropertyData
            Get
                If name = "SerialNumber" Then
                    Return New PropertyData(IO.File.ReadAllText("/etc/machine-id").Trim())
                End If
                Return New PropertyData(Nothing)
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PropertyData
        Public ReadOnly Value As Object

        Public Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

End Namespace
