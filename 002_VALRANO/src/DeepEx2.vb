' Names kept from the program's former root namespace DeepEx2, which callers still qualify with it.
Namespace Global.DeepEx2

    ''' <summary>
    ''' Kinds of support as the calculator tells them apart. GroundAnchor and Strut have the codes of
    ''' MOD_Supports.Support.Type (0 tieback, 1 strut); rock bolts and random cables take codes that
    ''' no other support kind uses.
    ''' </summary>
    Public Enum supportType
        GroundAnchor = 0
        Strut = 1
        ROCKbolt = 8
        RandomCable = 9
    End Enum

    ''' <summary>
    ''' Where a rigid support (Support.Type 6) acts: Support.Position.
    ''' </summary>
    Public Enum rigidPosition
        floorTop = 0
        sPileMid = 1
        tangent = 2
    End Enum

End Namespace

Namespace Global.DeepEx2.TimeEvents

    ''' <summary>
    ''' Whether the object is active and enabled once the event has taken effect.
    ''' </summary>
    Public Class ConstructionEventState
        Public IsActive As Boolean
        Public IsEnabled As Boolean
    End Class

    ''' <summary>
    ''' One dated construction event of a project object, found by ObjectType and the object's Tag.
    ''' </summary>
    Public Class ConstructionTimeEvent
        Public State As New ConstructionEventState
        Public ObjectType As Integer
        Public ObjectReference As String
        Public Description As String
        Public TimeStamp As Date
        Public EventType As Integer
        Public Phase As Integer
    End Class

    ''' <summary>
    ''' The construction events of a project, in the order they were recorded.
    ''' </summary>
    Public Class TimeLine
        Public TimeEvents As New List(Of ConstructionTimeEvent)

        ''' <summary>
        ''' Events of the object with this reference whose time stamp lies from startDate to endDate,
        ''' both included, in timeline order.
        ''' </summary>
        Public Function GetEventsByObject(ByVal startDate As Date, ByVal endDate As Date, ByVal objectReference As String) As List(Of ConstructionTimeEvent)
            Dim found As New List(Of ConstructionTimeEvent)
            For Each e In TimeEvents
                If e.ObjectReference = objectReference AndAlso e.TimeStamp >= startDate AndAlso e.TimeStamp <= endDate Then found.Add(e)
            Next
            Return found
        End Function
    End Class

End Namespace
