' Stand-in for the installer that dradeno.net hands out: says so in one line and exits with the code in the
' environment variable SETUP_EXIT_CODE (0 when unset).
Module Setup
    Function Main() As Integer
        Console.WriteLine("Installer stand-in: exits with SETUP_EXIT_CODE.")
        Dim code = Environment.GetEnvironmentVariable("SETUP_EXIT_CODE")
        Return If(String.IsNullOrEmpty(code), 0, Integer.Parse(code))
    End Function
End Module
