' Stands in for MoSignature.exe, the signing program that 020_VelmeTix (VelmeTix.exe) starts from
' its bin folder after the update: it only says that it was started, and from where.
Module Program
    Sub Main()
        Console.WriteLine("MoSignature.exe started from " & AppDomain.CurrentDomain.BaseDirectory)
    End Sub
End Module
