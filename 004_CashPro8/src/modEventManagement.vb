Module modEventManagement

    Private _cSystemCheckEvent As clsSystemCheckEvent = Nothing


    ''' <summary>
    ''' Schnittstelle  für die Klasse mit den Eventrequests
    ''' </summary>
    Public Function Event_Mangagement() As clsSystemCheckEvent
        ' The first call creates the instance and later calls return it, so raisers and
        ' subscribers share one object.
        If _cSystemCheckEvent Is Nothing Then

            _cSystemCheckEvent = New clsSystemCheckEvent
        End If
        Return _cSystemCheckEvent

    End Function
End Module
