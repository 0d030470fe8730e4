''' <summary>
''' Pairs a text shown to the user with a separate value string; ToString returns Display, so
''' anything that renders the object as text shows Display while code reads Value. Both strings stay
''' Nothing unless set.
''' </summary>
Public Class ItemWithValue

    Private sDisplay As String
    Private sValue As String

    Public Sub New()
    End Sub

    Public Property Display() As String
        Get
            Return Me.sDisplay
        End Get
        Set(ByVal Value As String)
            Me.sDisplay = Value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return Me.sValue
        End Get
        Set(ByVal Value As String)
            Me.sValue = Value
        End Set
    End Property

    Public Sub New(ByVal sDisplay As String, ByVal sValue As String)
        Me.Display = sDisplay
        Me.Value = sValue
    End Sub

    Public Overrides Function ToString() As String
        Return Me.Display
    End Function

End Class
