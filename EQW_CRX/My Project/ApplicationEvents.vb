Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Runs before the splash screen is created, since the splash shows SYSTEM_VER.
        ''' </summary>
        Protected Overrides Function OnInitialize(ByVal commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
            Call Set_StartUp()
            Return MyBase.OnInitialize(commandLineArgs)
        End Function
    End Class
End Namespace
