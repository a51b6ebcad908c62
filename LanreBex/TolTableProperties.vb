''' <summary>The table settings of one command: the preferences, and the values of its dialog fields.</summary>
Public Class TolTableProperties
    Inherits TolTablePreferences0

    Public Property TablePreferences As TolTablePreferences

End Class
