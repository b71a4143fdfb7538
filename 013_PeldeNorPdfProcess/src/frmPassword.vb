''' <summary>
''' Asks for the password of a protected PDF. The caller sets lblEnterPassword and reads tbPassword
''' when ShowDialog returns OK.
''' </summary>
Public Class frmPassword
End Class
