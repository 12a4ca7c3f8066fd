Option Strict On
Option Explicit On


Imports ASPNETMAKER9TRAVEL_SYSTEM_CENTRALIZED
Namespace Global.ASP
Partial Public Class CurrencyDictionaryedit
End Class
End Namespace
