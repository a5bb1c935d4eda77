''' <summary>
''' Holds a user's name and key with a set of permission flags for functional areas and for screens
''' Pantalla1 to Pantalla10. Every flag starts as False. Permisos holds 101 more flags, indices 0 to
''' 100. The class has no logic, so other code sets and reads these fields.
''' </summary>
Public Class ClsUser
    Public Nombre, key As String
    Public AdminUsers As Boolean = False
    Public Horarios As Boolean = False
    Public Alarmas As Boolean = False
    Public Escenas As Boolean = False
    Public Circuitos As Boolean = False
    Public Consignas As Boolean = False
    Public Condicionados As Boolean = False
    Public Funciones As Boolean = False
    Public Comandos As Boolean = False
    Public Credenciales As Boolean = False
    Public Pantalla1 As Boolean = False
    Public Pantalla2 As Boolean = False
    Public Pantalla3 As Boolean = False
    Public Pantalla4 As Boolean = False
    Public Pantalla5 As Boolean = False
    Public Pantalla6 As Boolean = False
    Public Pantalla7 As Boolean = False
    Public Pantalla8 As Boolean = False
    Public Pantalla9 As Boolean = False
    Public Pantalla10 As Boolean = False
    Public Permisos(100) As Boolean
End Class
