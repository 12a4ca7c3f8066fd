Option Strict On
Option Explicit On

Imports System.Web

Partial Class _masterpage
End Class
