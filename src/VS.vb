Imports EnvDTE80

''' <summary>
''' The Visual Studio instance that loaded the add-in, set by Connect.OnConnection.
''' </summary>
<CLSCompliant(False)> Public Class VS
    Public Shared Application As DTE2

    Public Shared ReadOnly Property Solution() As EnvDTE.Solution
        Get
            Return Application.Solution
        End Get
    End Property
End Class
