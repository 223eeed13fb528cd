Module modEventManagement

    Private _obj As clsSystemCheckEvent = Nothing


    ''' <summary>
    ''' Schnittstelle  für die Klasse mit den Eventrequests
    ''' </summary>
    Public Function Event_Mangagement() As clsSystemCheckEvent
        ' The first call creates the instance and later calls return it, so raisers and
        ' subscribers share one object.
        If _obj Is Nothing Then

            _obj = New clsSystemCheckEvent
        End If
        Return _obj

    End Function
End Module
