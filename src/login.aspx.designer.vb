Option Strict On
Option Explicit On


Partial Public Class _login
End Class
