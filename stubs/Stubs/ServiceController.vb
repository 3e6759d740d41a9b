' Stand-in for System.ServiceProcess.ServiceController, which throws NotImplementedException on
' Linux. It sits in the global namespace, so Visual Basic binds the page's ServiceController to it
' before the page's Imports. Each service's state is a file named after the service in the folder
' that the ServiceStateFolder setting names; a service with no file does not exist.
Public Class ServiceController

    Private ReadOnly _statePath As String
    Private ReadOnly _name As String

    Public Sub New(ByVal name As String)
        _name = name
        _statePath = Path.Combine(ConfigurationManager.AppSettings("ServiceStateFolder"), name)
    End Sub

    Public ReadOnly Property Status As ServiceControllerStatus
        Get
            CheckExists()
            Return [Enum].Parse(GetType(ServiceControllerStatus), File.ReadAllText(_statePath).Trim())
        End Get
    End Property

    Public ReadOnly Property CanStop As Boolean
        Get
            Return Status = ServiceControllerStatus.Running
        End Get
    End Property

    Public Sub Start()
        SetStatus(ServiceControllerStatus.Running)
    End Sub

    Public Sub [Stop]()
        SetStatus(ServiceControllerStatus.Stopped)
    End Sub

    Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus, ByVal timeout As TimeSpan)
        If Status <> desiredStatus Then
            Throw New System.TimeoutException("Time out has expired and the operation has not been completed.")
        End If
    End Sub

    Private Sub CheckExists()
        If Not File.Exists(_statePath) Then
            Throw New InvalidOperationException("Cannot open " & _name & " service on computer '.'.")
        End If
    End Sub

    Private Sub SetStatus(ByVal value As ServiceControllerStatus)
        CheckExists()
        File.WriteAllText(_statePath, value.ToString())
    End Sub

End Class
