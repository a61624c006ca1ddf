Namespace RAP
''' <summary>
''' Obtains the CAD application through its ProgId: the running one where the caller works in the
''' user's session, a new one where the caller quits it when done.
''' </summary>
Public Class AutoCADClass
    Const DefaultProgId As String = "ICAD.Application"

    Public Shared Sub GetCADApplication()
        g_ADTApplication = RunningOrNew(DefaultProgId)
    End Sub

    Public Shared Sub GetCADApplication14aug2022()
        g_ADTApplication2 = CreateObject(DefaultProgId)
    End Sub

    Public Shared Sub GetCADApplication25Jan2023()
        g_ADTApplication = RunningOrNew(DefaultProgId)
    End Sub

    Public Shared Sub GetCADApplication27Jan2023(ByVal progId As String)
        g_ADTApplication = CreateObject(progId)
    End Sub

    Private Shared Function RunningOrNew(ByVal progId As String) As Object
        Try
            Return GetObject(, progId)
        Catch ex As Exception
            Return CreateObject(progId)
        End Try
    End Function
End Class
End Namespace
