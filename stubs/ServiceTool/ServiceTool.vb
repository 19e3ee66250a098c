' Stand-in for the ID servicetool, the outside program that the bootloader fetches and starts.
' It only writes the arguments it was started with to ID_Servicetool.log in its working directory.
Module ServiceTool
    Sub Main(ByVal args As String())
        IO.File.WriteAllText("ID_Servicetool.log", String.Join(" ", args))
    End Sub
End Module
