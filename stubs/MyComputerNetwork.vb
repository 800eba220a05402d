' Stand-in for one member of Mono's Microsoft.VisualBasic: Network.UploadFile with showUI fails there (its progress
' dialog throws a NullReferenceException), so on Linux the program's My.Computer.Network uploads without that dialog.
Namespace My

    Partial Friend Class MyComputer
        Private ReadOnly netzwerk As New NetworkOhneDialog

        Public Shadows ReadOnly Property Network As NetworkOhneDialog
            Get
                Return netzwerk
            End Get
        End Property
    End Class

    Friend Class NetworkOhneDialog
        Inherits Global.Microsoft.VisualBasic.Devices.Network

        Public Overloads Sub UploadFile(ByVal sourceFileName As String, ByVal address As String, ByVal userName As String, ByVal password As String, ByVal showUI As Boolean, ByVal connectionTimeout As Integer)
            MyBase.UploadFile(sourceFileName, address, userName, password, False, connectionTimeout)
        End Sub
    End Class
End Namespace
